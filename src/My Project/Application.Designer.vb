Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.华龙电音基调查询器.Form1
        End Sub
    End Class
End Namespace

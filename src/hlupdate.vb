''' <summary>
''' Checks for a newer version. A request to show the form first downloads a version string from
''' updateurl, and the form appears only when that string parses as a version above the running one;
''' otherwise it closes unseen. Check sets newest before calling Show, so that second request passes
''' through SetVisibleCore to the base.
''' </summary>
Public Class hlupdate
    Public updateurl As String = "https://www.songkey.example/update.shtml?pcver=" + My.Application.Info.Version.ToString
    Dim newest As Version
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        ' Show only starts the check; the form is seen once a newer version is known.
        If value And newest Is Nothing Then
            Check()
        Else
            MyBase.SetVisibleCore(value)
        End If
    End Sub
    Private Async Sub Check()
        Dim answer As String = ""
        Try
            ' Any network or HTTP failure is swallowed and leaves answer empty, which then fails
            ' TryParse below, so the form closes.
            answer = Await New System.Net.WebClient().DownloadStringTaskAsync(updateurl)
        Catch ex As Exception
        End Try
        If Version.TryParse(answer.Trim, newest) AndAlso newest > My.Application.Info.Version Then
            Label1.Text = "发现新版本 v" & newest.ToString & "，当前版本 v" & My.Application.Info.Version.ToString
            Show()
        Else
            newest = Nothing
            Close()
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class

Imports CefSharp.WinForms

''' <summary>The jobs of ../shared/JOBS.md, each driven through Form1 as the program builds it.</summary>
Public Class JobsTests
    Implements IDisposable
    ReadOnly profile As String = Application.UserAppDataPath & "/brivatec.db"
    ReadOnly version As String = GetType(Form1).Assembly.GetName().Version.ToString()
    ReadOnly site As String = "https://www.songkey.example/"
    ReadOnly forms As New List(Of Form1)

    Public Sub New()
        IO.File.Delete(profile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In forms
            f.Dispose()
        Next
    End Sub

    ''' <summary>Makes and shows the main form, and waits for the start page.</summary>
    Function Start() As Form1
        Dim f As New Form1()
        forms.Add(f)
        f.Show()
        Pump()
        Return f
    End Function

    Shared Sub Pump()
        For i = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Shared Function Browser(f As Form1) As ChromiumWebBrowser
        Return CType(f.Panel1.Controls(0), ChromiumWebBrowser)
    End Function

    Shared Function Url(f As Form1) As String
        Return Browser(f).GetMainFrame().Url
    End Function

    Shared Function Cookies(f As Form1) As String
        Return Browser(f).EvaluateScriptAsync("document.cookie").Result.Result
    End Function

    ''' <summary>Calls one of Form1's private members.</summary>
    Shared Function Run(f As Form1, name As String, ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Function

    Shared Sub Tick(f As Form1)
        Run(f, "Timer1_Tick", f, EventArgs.Empty)
        Pump()
    End Sub

    Function Ini(key As String) As String
        Return forms(0).GetINI("config", key, "", profile)
    End Function

    <Fact>
    Sub StartShowsVersionAndStartPageAndKeepsTheSid()
        Dim f = Start()
        Assert.Equal("华龙电音基调查询器 v" & version, f.Text)
        Assert.Equal(site & "?pcver=" & version, Url(f))
        Assert.Contains("pcver=" & version, Cookies(f))
        Dim sid = Ini("sid")
        Assert.True(Guid.TryParse(sid, Nothing))
        f.Close()
        Assert.Equal(sid, Start().sid)
    End Sub
End Class

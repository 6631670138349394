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

    <Fact>
    Sub HomeAndFavoritesLoadOnceTheBrowserIsReady()
        Dim f = Start()
        f.cefok = False
        f.Button1.PerformClick()
        f.Button2.PerformClick()
        Pump()
        Assert.Equal(site & "?pcver=" & version, Url(f))
        f.cefok = True
        f.Button2.PerformClick()
        Pump()
        Assert.Equal(site & "favorites.shtml", Url(f))
        f.Button1.PerformClick()
        Pump()
        Assert.Equal(site, Url(f))
    End Sub

    <Fact>
    Sub FollowsThePlayersTitle()
        Dim player = Process.Start(New ProcessStartInfo("xterm", "-class kugou_ui -T ""周杰伦 - 晴天 - 酷狗音乐""") With {.UseShellExecute = False})
        Try
            Dim f = Start()
            f.ComboBox1.Text = "酷狗音乐"
            Dim expected = site & "index.shtml?kw=" & Uri.EscapeDataString(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("周杰伦 - 晴天"))) & "&base64=Y"
            For i = 1 To 50
                Tick(f)
                If Url(f) = expected Then Exit For
            Next
            Assert.Equal(expected, Url(f))
            f.Button1.PerformClick()
            Tick(f)
            Assert.Equal(site, Url(f))
            Assert.Equal("酷狗音乐", Ini("gc"))
        Finally
            player.Kill()
        End Try
    End Sub
End Class

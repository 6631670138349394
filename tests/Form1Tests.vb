Imports CefSharp.WinForms

''' <summary>What the program does, each driven through Form1 as the program builds it.</summary>
Public Class Form1Tests
    Implements IDisposable
    ''' <summary>
    ''' The INI profile that Form1 reads and writes: the sid, position, size, checkboxes, player
    ''' choice and cookies.
    ''' </summary>
    ReadOnly profile As String = Application.UserAppDataPath & "/brivatec.db"
    ''' <summary>
    ''' The assembly version, which the title, the start address and the pcver cookie all carry.
    ''' </summary>
    ReadOnly version As String = GetType(Form1).Assembly.GetName().Version.ToString()
    ReadOnly site As String = "https://www.songkey.example/"
    ''' <summary>
    ''' Every form a test creates, so that Dispose can close all of them after that test.
    ''' </summary>
    ReadOnly forms As New List(Of Form1)

    Public Sub New()
        ' Deleting the profile gives every test a first start with no saved settings; File.Delete
        ' does nothing when the file is absent.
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

    ''' <summary>
    ''' Runs the message loop for about 200 ms in 20 slices, so posted work such as FrameLoadEnd and
    ''' resumed Await code runs before the test checks results.
    ''' </summary>
    Shared Sub Pump()
        For i = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' The browser is the first control in Panel1.
    ''' </summary>
    Shared Function Browser(f As Form1) As ChromiumWebBrowser
        Return CType(f.Panel1.Controls(0), ChromiumWebBrowser)
    End Function

    Shared Function Url(f As Form1) As String
        Return Browser(f).GetMainFrame().Url
    End Function

    Shared Function Cookies(f As Form1) As String
        ' EvaluateScriptAsync throws until the handle exists, so this is called only on started
        ' forms; the outer Result waits for the task, and the inner one is the script's value.
        Return Browser(f).EvaluateScriptAsync("document.cookie").Result.Result
    End Function

    ''' <summary>Calls one of Form1's private members.</summary>
    Shared Function Run(f As Form1, name As String, ParamArray args() As Object) As Object
        ' The name must match exactly one private instance method, and args are passed in order to
        ' that handler.
        Return GetType(Form1).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Function

    Shared Sub Tick(f As Form1)
        ' Calls the timer handler directly, with the form as its sender, instead of waiting for
        ' the interval.
        Run(f, "Timer1_Tick", f, EventArgs.Empty)
        Pump()
    End Sub

    ''' <summary>The mouse at the screen's far corner, away from every window.</summary>
    Shared Sub Away()
        ' Right - 1 and Bottom - 1 are the last pixel inside the primary screen.
        Cursor.Position = New Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1)
        Pump()
    End Sub

    Shared Function Tray(f As Form1) As NotifyIcon
        ' Reads the private field _NotifyIcon1 by reflection, because the tray icon is not
        ' reachable from outside the form.
        Return GetType(Form1).GetField("_NotifyIcon1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
    End Function

    Function Ini(key As String) As String
        ' Reads through the first form, so a form must already have started; a missing key gives
        ' "".
        Return forms(0).GetINI("config", key, "", profile)
    End Function

    <Fact>
    Sub StartShowsVersionAndStartPageAndKeepsTheSid()
        Dim f = Start()
        Assert.Equal("华龙电音基调查询器 v" & version, f.Text)
        Assert.Equal(site & "?pcver=" & version, Url(f))
        Assert.Contains("pcver=" & version, Cookies(f))
        ' The sid is saved as a GUID on the first start, and the next start reads back the same
        ' value.
        Dim sid = Ini("sid")
        Assert.True(Guid.TryParse(sid, Nothing))
        f.Close()
        Assert.Equal(sid, Start().sid)
    End Sub

    <Fact>
    Sub HomeAndFavoritesLoadOnceTheBrowserIsReady()
        Dim f = Start()
        ' While cefok is False, both buttons leave the start page in place.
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
        ' LANG C.UTF-8 lets xterm set a Chinese window title; the window class and title together
        ' are what the form reads as the player's song.
        Dim xterm As New ProcessStartInfo("xterm", "-class kugou_ui -T ""周杰伦 - 晴天 - 酷狗音乐""") With {.UseShellExecute = False}
        xterm.EnvironmentVariables("LANG") = "C.UTF-8"
        Dim player = Process.Start(xterm)
        Try
            Dim f = Start()
            f.ComboBox1.Text = "酷狗音乐"
            ' Expected keyword: the title without its " - 酷狗音乐" suffix, as UTF-8 bytes, then
            ' Base64, then URL-escaped.
            Dim expected = site & "index.shtml?kw=" & Uri.EscapeDataString(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("周杰伦 - 晴天"))) & "&base64=Y"
            ' Up to 50 ticks, since the xterm window takes some time to appear.
            For i = 1 To 50
                Tick(f)
                If Url(f) = expected Then Exit For
            Next
            Assert.Equal(expected, Url(f))
            ' After Home, a tick with the same title unchanged keeps the site root instead of
            ' loading that song again.
            f.Button1.PerformClick()
            Tick(f)
            Assert.Equal(site, Url(f))
            ' The chosen player is saved and comes back at the next start.
            Assert.Equal("酷狗音乐", Start().ComboBox1.Text)
        Finally
            player.Kill()
        End Try
    End Sub

    <Fact>
    Sub TitleRulesOfThePlayersAndPauseOnACaptcha()
        Dim f = Start()
        Dim keyword = Function(title As String, type As String) As String
                          Run(f, "Go", title, type)
                          Pump()
                          ' Splitting on "=" and "&" turns "...index.shtml?kw=ABC&base64=Y" into
                          ' "...index.shtml?kw", "ABC", "base64", "Y", so index 1 is the keyword;
                          ' Base64 padding is escaped as %3D and so cannot split it.
                          Dim kw = Uri.UnescapeDataString(Url(f).Split("="c, "&"c)(1))
                          Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(kw))
                      End Function
        ' A title without " - " leaves the start page loaded.
        Run(f, "Go", "晴天", "txguifoundation")
        Pump()
        Assert.Equal(site & "?pcver=" & version, Url(f))
        ' The live marks, in full-width or ASCII brackets, are dropped, and "song - artist" is
        ' reversed to "artist - song".
        Assert.Equal("周杰伦 - 七里香", keyword("七里香（live） - 周杰伦", "orpheusbrowserhost"))
        Assert.Equal("周杰伦 - 稻香", keyword("稻香(live) - 周杰伦", "txguifoundation"))
        Assert.Equal("周杰伦 - 夜曲", keyword("夜曲-周杰伦 - 酷我音乐", "kwmusicmaindlg"))
        ' With auto-hide on, the form is hidden at the top edge while the mouse is away; the
        ' captcha page under QQ音乐 then makes a tick show it again and leaves ycs at 2.
        f.CheckBox2.Checked = True
        f.Location = New Point(100, 0)
        Away()
        f.ycck()
        f.ComboBox1.Text = "QQ音乐"
        Browser(f).Load(site & "tcaptcha.shtml")
        Tick(f)
        Assert.Equal(New Point(100, 0), f.Location)
        Assert.Equal(2, f.ycs)
    End Sub

    <Fact>
    Sub StaysOnTopAndKeepsItAtTheNextStart()
        Dim f = Start()
        ' Staying on top also removes the minimize box.
        f.CheckBox1.Checked = True
        Assert.True(f.TopMost)
        Assert.False(f.MinimizeBox)
        f.Close()
        Dim g = Start()
        Assert.True(g.CheckBox1.Checked)
        Assert.True(g.TopMost)
        ' While auto-hide is on, unchecking CheckBox1 keeps the form on top but still saves zd as
        ' False.
        g.CheckBox2.Checked = True
        g.CheckBox1.Checked = False
        Assert.True(g.TopMost)
        Assert.Equal("False", Ini("zd"))
    End Sub

    <Fact>
    Sub HidesAtTheRightEdgeAndComesBackUnderTheMouse()
        Dim f = Start()
        f.CheckBox2.Checked = True
        ' For example, with a screen width of 1920 and a width of 350, edge is 1570, and x = 1590
        ' overhangs by 20, which sets Metb to "R".
        Dim edge = f.m_coWidth - f.Width
        f.Location = New Point(edge + 20, 200)
        Pump()
        Assert.Equal("R", f.Metb)
        ' The mouse passes over the form and then leaves it; the tick then parks the form at
        ' m_coWidth - 10, leaving a 10-pixel strip that m_coWidth - 5 falls inside.
        Cursor.Position = New Point(edge + 100, 300)
        Pump()
        Cursor.Position = New Point(100, 300)
        Pump()
        Tick(f)
        Assert.Equal(New Point(f.m_coWidth - 10, 200), f.Location)
        Assert.False(f.Panel1.Visible)
        Cursor.Position = New Point(f.m_coWidth - 5, 300)
        Pump()
        Assert.Equal(New Point(edge, 200), f.Location)
        Assert.True(f.Panel1.Visible)
        ' The tray icon shows while auto-hide is on, and CheckBox2 is saved for the next start.
        Assert.True(Tray(f).Visible)
        Assert.True(Start().CheckBox2.Checked)
    End Sub

    <Fact>
    Sub SnapsToTheTopAndLeftEdgesAndHidesThere()
        Dim f = Start()
        f.CheckBox2.Checked = True
        Away()
        ' y = 3 snaps to 0; hiding leaves 10 pixels, at 10 - Height, and xsck brings the form back
        ' to 0.
        f.Location = New Point(100, 3)
        Assert.Equal(New Point(100, 0), f.Location)
        f.ycck()
        Assert.Equal(New Point(100, 10 - f.Height), f.Location)
        f.xsck()
        Assert.Equal(New Point(100, 0), f.Location)
        f.Location = New Point(300, 300)
        ' x = -20 snaps to the left edge in the same way.
        f.Location = New Point(-20, 300)
        Assert.Equal(New Point(0, 300), f.Location)
        f.ycck()
        Assert.Equal(New Point(10 - f.Width, 300), f.Location)
        f.xsck()
        Assert.Equal(New Point(0, 300), f.Location)
    End Sub

    <Fact>
    Sub TrayBringsTheWindowBackAndQuits()
        Dim f = Start()
        f.CheckBox2.Checked = True
        f.Location = New Point(100, 0)
        Away()
        f.ycck()
        ' Both the tray menu and a double-click restore the hidden form; the handler ignores the
        ' Nothing arguments.
        f.显示ToolStripMenuItem.PerformClick()
        Assert.Equal(New Point(100, 0), f.Location)
        f.ycck()
        Run(f, "NotifyIcon1_MouseDoubleClick", Nothing, Nothing)
        Assert.Equal(New Point(100, 0), f.Location)
        ' Quitting disposes the form and saves its position and its cookies first.
        f.退出ToolStripMenuItem1.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal("100", Ini("X"))
        Assert.Contains("pcver=", Ini("cookies"))
    End Sub

    <Fact>
    Sub KeepsTheMinimumSizeAndLayoutAndRestoresTheGeometry()
        Dim f = Start()
        ' CheckBox2 keeps 95 pixels to the form's right edge.
        Assert.Equal(f.Width - 95, f.CheckBox2.Left)
        f.Size = New Size(300, 300)
        ' 350 by 435 is the minimum size; at that size Button1 is hidden, and at 600 by 500 the
        ' buttons show again.
        Assert.Equal(New Size(350, 435), f.Size)
        Assert.False(f.Button1.Visible)
        f.Size = New Size(600, 500)
        Assert.True(f.Button2.Visible)
        f.Location = New Point(120, 130)
        ' An off-screen X = 5000, Y = -5 makes the next start place the form 50 pixels from the
        ' right and top edges.
        f.WriteINI("config", "X", "5000", profile)
        f.WriteINI("config", "Y", "-5", profile)
        Dim g = Start()
        Assert.Equal(New Point(g.m_coWidth - g.Width - 50, 50), g.Location)
        ' Closing f saves its bounds, which the next start restores.
        f.Close()
        Assert.Equal(New Rectangle(120, 130, 600, 500), Start().Bounds)
        ' Closed when its window exists but its browser is not yet initialized.
        Dim early As New Form1()
        forms.Add(early)
        ' Reading Handle creates the window without showing it, so the browser never initializes.
        Dim window = early.Handle
        early.Location = New Point(140, 150)
        early.Close()
        Assert.Equal("140", Ini("X"))
    End Sub

    <Fact>
    Sub LoginCookiesComeBackWhenTheyHoldAToken()
        Dim f = Start()
        ' A 300-character token value; the path attribute is dropped, and the saved text lists
        ' pcver first.
        Dim token = "token=" & New String("x"c, 300)
        Browser(f).GetMainFrame().ExecuteJavaScriptAsync("document.cookie='" & token & "; path=/'", "", 0)
        f.Close()
        Assert.Equal("pcver=" & version & "; " & token, Ini("cookies"))
        Dim g = Start()
        Assert.Contains(token, Cookies(g))
        ' A saved cookie string without "token=" is not restored.
        g.WriteINI("config", "cookies", "uid=7", profile)
        Assert.DoesNotContain("uid=7", Cookies(Start()))
    End Sub

    <Fact>
    Sub UpdateCheckShowsOnlyANewerVersion()
        Dim newer = Check(Serve("99.0"))
        Assert.Contains("发现新版本 v99.0", newer.Label1.Text)
        Assert.Null(Check(Serve(version)))
        ' Binding port 0 and stopping at once gives a free port with nothing listening, so the
        ' download fails and the form closes unseen.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        listener.Stop()
        Assert.Null(Check("http://127.0.0.1:" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port & "/"))
    End Sub

    ''' <summary>Shows an hlupdate asking url: it when it was seen, Nothing when it closed unseen.</summary>
    Function Check(url As String) As hlupdate
        ' Without a WinForms context, the Await in hlupdate would resume off the UI thread instead
        ' of inside Pump.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim h As New hlupdate With {.updateurl = url}
        Dim seen = False
        ' Keeps True once Visible has ever become True, even if the form hides again later.
        AddHandler h.VisibleChanged, Sub() seen = seen Or h.Visible
        h.Show()
        For i = 1 To 50
            If seen Or h.IsDisposed Then Exit For
            Pump()
        Next
        ' Exactly one outcome must occur within the 50 pumps.
        Assert.True(seen Xor h.IsDisposed)
        Return If(seen, h, Nothing)
    End Function

    ''' <summary>A listener on 127.0.0.1 that answers one request with answer.</summary>
    Shared Function Serve(answer As String) As String
        ' Port 0 lets the system pick a free port, which LocalEndpoint reports after Start.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Task.Run(Sub()
                     Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                         ' Reads the request once, at most 4096 bytes, and ignores it.
                         stream.Read(New Byte(4095) {}, 0, 4096)
                         ' Version strings are ASCII, so answer.Length also counts its bytes.
                         Dim reply = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & answer.Length & vbCrLf & vbCrLf & answer)
                         stream.Write(reply, 0, reply.Length)
                     End Using
                     ' The listener stops after one request, so each call serves a single check.
                     listener.Stop()
                 End Sub)
        Return "http://127.0.0.1:" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port & "/update.shtml"
    End Function
End Class

' Runs a CefSharp browser window that looks up the song playing in a chosen desktop music player
' and shows that song's page, and keeps its settings and cookies in an INI file between runs. A
' timer walks the taskbar's task-list child windows. Each visible window whose class matches the
' selected player passes its title to Go, which turns it into a "title - artist" keyword and loads
' a Base64 search URL. The same timer also drives an auto-hide feature: LocationChanged records
' which screen edge the form snapped to in Metb, ycck slides it off that edge, and xsck brings it
' back. The ycs field tells the timer whether hiding is armed.
Imports CefSharp
Imports CefSharp.WinForms
Partial Public Class Form1
    ' LPStr marks the strings that are only read: Mono copies a Declare's ByVal String back after
    ' the call, failing on Nothing and cutting UTF-8 such as "酷狗音乐" (a length in characters).
    Public Declare Ansi Function IsWindowVisible Lib "user32" (ByVal hwnd As IntPtr) As Int32
    Private Declare Ansi Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As Int32, ByVal hWnd2 As Int32, ByVal lpsz1 As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpsz2 As String) As IntPtr
    Private Declare Ansi Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Int32
    Private Delegate Function EnumChildProcCallback(ByVal hWnd As IntPtr, ByVal lParam As Int32) As Boolean
    Private Declare Ansi Function EnumChildWindows Lib "user32" (ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumChildProcCallback, ByVal lParam As Int32) As Int32
    Private Declare Ansi Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hWnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Int32) As Int32
    ''' <summary>
    ''' A Declare passes a ByVal String as a buffer that the API fills and copies back, which is how
    ''' EnumChildProc reads a window title into a string padded with spaces.
    ''' </summary>
    Private Declare Ansi Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As String, ByVal cch As Int32) As Int32
    Private Declare Ansi Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As IntPtr) As Int32
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Int32
    Public Function GetINI(ByVal Section As String, ByVal KeyName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim ValueBuffer As String
        ' This pads the buffer to 32767 spaces, room for the saved cookies, and that length is also
        ' passed to the API as the buffer size.
        ValueBuffer = LSet(ValueBuffer, 32767)
        ' The API writes the value followed by a null character into the padded buffer, and the
        ' next line keeps only the text before the first null.
        GetPrivateProfileString(Section, KeyName, lpDefault, ValueBuffer, Len(ValueBuffer), FileName)
        GetINI = Strings.Left(ValueBuffer, InStr(ValueBuffer, vbNullChar) - 1)
    End Function
    ''' <summary>
    ''' Writing creates the file and the section when they are missing; the API's nonzero-on-success
    ''' result is passed straight through.
    ''' </summary>
    Public Function WriteINI(ByVal Section As String, ByVal KeyName As String, ByVal Value As String, ByVal FileName As String) As Long
        WriteINI = WritePrivateProfileString(Section, KeyName, Value, FileName)
    End Function
    Private WithEvents browser As ChromiumWebBrowser
    ''' <summary>
    ''' The last keyword sent to Go, so a window title that stays the same across timer ticks
    ''' triggers only one page load.
    ''' </summary>
    Dim thisname As String
    Dim pcver As String = My.Application.Info.Version.ToString
    ''' <summary>
    ''' The file holds INI text despite its extension, because every read and write of it goes
    ''' through the profile-string APIs.
    ''' </summary>
    Public inipath As String = System.Windows.Forms.Application.UserAppDataPath + "\brivatec.db"
    Public sid As String
    ''' <summary>
    ''' This is the width summed over all screens, while the height comes only from the primary
    ''' monitor; both set the limits for clamping and edge snapping.
    ''' </summary>
    Public m_coWidth As Integer '屏幕宽度
    Public m_coHeight As Integer '屏幕高度
    Public m_Width As Integer
    Public m_Height As Integer
    Public LX As Integer
    Public LY As Integer
    ''' <summary>
    ''' Auto-hide state: 1 lets the timer call ycck, 0 means the form is hidden at an edge, and 2
    ''' means xsck has just shown it.
    ''' </summary>
    Public ycs As Integer = 0
    ''' <summary>
    ''' The edge the form snapped to: "T", "L" or "R", or empty when it is docked at no edge.
    ''' </summary>
    Public Metb As String
    ''' <summary>
    ''' Set once the browser reports it is initialized; the script calls, page loads and window
    ''' enumeration wait for it.
    ''' </summary>
    Public cefok As Boolean = False
    Public Sub New()
        InitializeComponent()
        Dim setting As CefSharp.CefSettings = New CefSharp.CefSettings
        setting.Locale = "zh-CN"
        setting.PersistSessionCookies = True
        setting.CachePath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Cache"
        ' CEF must be initialized with these settings before any ChromiumWebBrowser is created.
        ' The cache path is what lets session cookies persist.
        Cef.Initialize(setting, True, False)
        ' Create a browser component
        browser = New ChromiumWebBrowser("https://www.songkey.example/?pcver=" + pcver) With {.Dock = DockStyle.Fill}
        ' Add it to the form
        Panel1.Controls.Add(browser)
        AddHandler browser.IsBrowserInitializedChanged, AddressOf OnIsBrowserInitializedChanged
        AddHandler browser.FrameLoadEnd, AddressOf OnFrameLoadEnd
        ' The id is generated once and stored, so later runs read back the same value.
        sid = GetINI("config", "sid", "", inipath)
        If sid = "" Then
            sid = System.Guid.NewGuid().ToString()
            WriteINI("config", "sid", sid, inipath)
        End If
    End Sub
    Private Sub OnIsBrowserInitializedChanged(sender As Object, e As IsBrowserInitializedChangedEventArgs)
        If (e.IsBrowserInitialized) Then
            cefok = True
        End If
    End Sub
    Private Sub OnFrameLoadEnd(sender As Object, e As FrameLoadEndEventArgs)
        ' Only loads of the start URL, which carries pcver, restore the saved cookies. They are
        ' restored only if they include a token cookie.
        If InStr(e.Url, pcver) > 0 Then
            Dim cooks As String = GetINI("config", "cookies", "", inipath)
            If InStr(cooks, "token") > 0 Then
                ' The saved string has the document.cookie form "a=1; b=2". After a space is
                ' prefixed and the string is split on "; ", each piece is assigned to
                ' document.cookie on its own, which sets one cookie per assignment.
                browser.GetBrowser().GetFrame(browser.GetBrowser().GetFrameNames().Item(0)).ExecuteJavaScriptAsync("var cokstr='" & " " + cooks & "'.split('; ');for(var i=0;i<cokstr.length;i++){document.cookie=cokstr[i];}", "about:blank", 0)
            End If
        End If
        ' Every finished frame load sets the version cookie again, URL-encoded so the dots and
        ' digits pass unchanged.
        browser.GetBrowser().GetFrame(browser.GetBrowser().GetFrameNames().Item(0)).ExecuteJavaScriptAsync("document.cookie='pcver=" + UrlEncode(pcver) + "';", "about:blank", 0)
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "华龙电音基调查询器 v" & pcver
        Try
            '检测程序是否已经运行
            If UBound(System.Diagnostics.Process.GetProcessesByName _
        (System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0 Then
                If MessageBox.Show("对不起，不能重复打开", "提示") = DialogResult.OK Then
                    Application.Exit()
                    Me.Close()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try

        Dim hlu As New hlupdate()
        hlu.Show()
        Me.m_coHeight = System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Height
        Me.m_coWidth = 0
        For i As Integer = 0 To UBound(System.Windows.Forms.Screen.AllScreens)
            Me.m_coWidth += System.Windows.Forms.Screen.AllScreens(i).Bounds.Width
        Next
        Me.m_Width = Me.Width
        Me.m_Height = Me.Height
        Me.Metb = ""
        Me.Timer1.Enabled = True
        Dim temps As String
        '是否窗口最前
        temps = GetINI("config", "zd", "", inipath)
        If temps = "True" Then CheckBox1.Checked = True
        '是否自动靠边
        temps = GetINI("config", "tb", "", inipath)
        If temps = "True" Then CheckBox2.Checked = True
        '监听音乐
        temps = GetINI("config", "gc", "", inipath)
        If InStr(temps, "音乐") > 0 Then
            If ComboBox1.FindString(temps) > 0 Then ComboBox1.Text = temps
        End If
        '窗口坐标
        Dim formX As String = GetINI("config", "X", "", inipath)
        Dim formY As String = GetINI("config", "Y", "", inipath)
        ' The comparison with "" tests for a non-empty string. The position is clamped 50 pixels
        ' inside the screen; for example, a 1080-high screen and a 435-high form give a largest Y
        ' of 595.
        If formX > "" And formY > "" And IsNumeric(formX) And IsNumeric(formY) Then
            Me.LX = formX
            Me.LY = formY
            If Me.LY <= 0 Then Me.LY = 50
            If Me.LY > (Me.m_coHeight - Me.m_Height - 50) Then Me.LY = Me.m_coHeight - Me.m_Height - 50
            If Me.LX <= 0 Then Me.LX = 50
            If Me.LX > (Me.m_coWidth - Me.m_Width - 50) Then Me.LX = Me.m_coWidth - Me.m_Width - 50
            Me.Location = New Point(Me.LX, Me.LY)
        End If
        Dim formW As String = GetINI("config", "W", "", inipath)
        Dim formH As String = GetINI("config", "H", "", inipath)
        ' The saved size is applied after the position, and the Resize handler then enforces the
        ' minimum size.
        If formW > "" And formH > "" And IsNumeric(formW) And IsNumeric(formH) Then
            Me.m_Width = formW
            Me.m_Height = formH
            Me.Width = formW
            Me.Height = formH
        End If
        ' Under Mono the designer's font scaling resizes the form before its controls, which then
        ' stand scaled from the right edge: place them once more.
        Form1_Resize(Me, EventArgs.Empty)
    End Sub
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Save_cook()
        ' A minimized window keeps its normal size and position in RestoreBounds.
        Dim normal As Rectangle = If(WindowState = FormWindowState.Minimized, RestoreBounds, Bounds)
        WriteINI("config", "W", normal.Width.ToString, inipath)
        WriteINI("config", "H", normal.Height.ToString, inipath)
        WriteINI("config", "X", normal.X.ToString, inipath)
        WriteINI("config", "Y", normal.Y.ToString, inipath)
    End Sub
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' The form is at least 350 by 435. The panel fills the client area except the bottom 50
        ' pixels, and the toolbar controls are placed from the right edge.
        If Me.Width < 350 Then Me.Width = 350
        If Me.Height < 435 Then Me.Height = 435
        Me.m_Width = Me.Width
        Me.m_Height = Me.Height
        Panel1.Width = Me.ClientSize.Width
        Panel1.Height = Me.ClientSize.Height - 50
        Label1.Left = Me.Width - 330
        ComboBox1.Left = Me.Width - 268
        CheckBox1.Left = Me.Width - 165
        CheckBox2.Left = Me.Width - 95
        ' Below 460 pixels of width there is no room for the two buttons beside the combo box, so
        ' they are hidden.
        If Me.Width < 460 Then
            Button1.Visible = False
            Button2.Visible = False
        Else
            Button1.Visible = True
            Button2.Visible = True
        End If
    End Sub
    Private Sub Save_cook()
        ' Scripts throw until the browser is initialized, and the saved cookies are kept then.
        If cefok = False Then Exit Sub
        Dim cookieTask As Threading.Tasks.Task(Of CefSharp.JavascriptResponse) = browser.EvaluateScriptAsync("document.cookie")
        ' This blocks the closing form until the script returns. The JavascriptResponse's Result
        ' is the cookie string that OnFrameLoadEnd restores on the next start.
        cookieTask.Wait()
        WriteINI("config", "cookies", cookieTask.Result.Result, inipath)
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If cefok = True Then browser.Load("https://www.songkey.example/")
    End Sub
    Private Sub Dbug(ByVal s As String)
        TextBox1.Visible = True
        TextBox1.Text = TextBox1.Text + vbNewLine + vbNewLine + s
        TextBox1.SelectionStart = TextBox1.Text.Length
        TextBox1.ScrollToCaret()
    End Sub
    Private Sub Go(ByVal keyword As String, ByVal type As String)
        ' The " - " test runs on the raw title, before the spaces are removed on the next line, so
        ' titles without that separator are ignored.
        If InStr(keyword, " - ") = 0 Then Exit Sub
        keyword = Replace(keyword, " ", "")
        If type = "kugou_ui" Then
            keyword = Replace(keyword, Chr(0), "")
            ' After this line the keyword holds six copies of the title. Splitting on the player
            ' suffix then always has a piece 1, and for a title like "Song-Artist" followed by the
            ' suffix, that piece is "Song-Artist".
            keyword &= keyword & keyword & keyword & keyword & keyword
            If InStr(keyword, "-酷狗音乐") > 0 Then
                keyword = Split(keyword, "-酷狗音乐")(1)
            Else
                Exit Sub
            End If
            If InStr(keyword, "-") > 0 Then
                ' This splits at the last hyphen and keeps the order, so "Song-Artist" becomes
                ' "Song - Artist".
                keyword = keyword.Substring(0, keyword.LastIndexOf("-")) & " - " & keyword.Substring(keyword.LastIndexOf("-") + 1)
            End If
        Else
            If type = "kwmusicmaindlg" Then
                keyword &= keyword & keyword & keyword & keyword & keyword
                If InStr(keyword, "-酷我音乐") > 0 Then
                    keyword = Split(keyword, "-酷我音乐")(1)
                Else
                    Exit Sub
                End If
            End If
            If InStr(keyword, "-") > 0 Then
                ' This swaps the parts around the last hyphen, so a title "Artist-Song" becomes
                ' "Song - Artist".
                keyword = keyword.Substring(keyword.LastIndexOf("-") + 1) & " - " & keyword.Substring(0, keyword.LastIndexOf("-"))
            End If
        End If
        ' Text from the first ASCII or full-width parenthesis onward is cut, so "Song(Live) -
        ' Artist" becomes "Song".
        If InStr(keyword, "(") > 0 Then keyword = Split(keyword, "(")(0)
        If InStr(keyword, "（") > 0 Then keyword = Split(keyword, "（")(0)
        keyword = Replace(keyword, "?", "")
        keyword = keyword.Trim
        If thisname = keyword Then
            Exit Sub
        Else
            thisname = keyword
        End If
        ' Base64 of the UTF-8 bytes makes the keyword ASCII. It can still contain +, / and =,
        ' which UrlEncode turns into %2B, %2F and %3D.
        keyword = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(keyword))
        keyword = UrlEncode(keyword)
        browser.Load("https://www.songkey.example/index.shtml?kw=" & keyword & "&base64=Y")
    End Sub
    Function UrlEncode(ByVal str As String) As String
        Dim sb As New System.Text.StringBuilder '修正中文乱码
        For Each strChar As Char In str
            ' A character is escaped only when HttpUtility would expand it, and the hex is
            ' uppercased. Letters and digits pass through, and a space becomes "+", which is one
            ' character long and so is appended as is.
            If System.Web.HttpUtility.UrlEncode(strChar.ToString).Length > 1 Then
                sb.Append(System.Web.HttpUtility.UrlEncode(strChar.ToString).ToUpper)
            Else
                sb.Append(strChar) '当不是中文时，不进行编码，因为系统已经自动编码，再编码不正确
            End If
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' EnumChildWindows calls this once for each child window. Returning True continues the walk;
    ''' leaving early while cefok is False returns the default False, which stops it.
    ''' </summary>
    Private Function EnumChildProc(ByVal hWnd As IntPtr, ByVal lParam As Int32) As Boolean
        If cefok = False Then Exit Function
        Dim sb As New System.Text.StringBuilder(255)
        Call GetClassName(hWnd, sb, 256)
        Dim TxtBuf As String
        ' One extra character leaves room for the terminating null. The last character is removed
        ' again, and the title is lowercased along with the class name.
        TxtBuf = Space(GetWindowTextLength(hWnd) + 1)
        Call GetWindowText(hWnd, TxtBuf, TxtBuf.Length)
        TxtBuf = TxtBuf.Remove(TxtBuf.Length - 1).ToLower()
        If IsWindowVisible(hWnd) > 0 Then
            Select Case sb.ToString.ToLower
                Case "kugou_ui"
                    If ComboBox1.Text = "酷狗音乐" Then
                        If Len(TxtBuf) > 1 Then Go(TxtBuf, sb.ToString.ToLower)
                    End If
                Case "txguifoundation"
                    If ComboBox1.Text = "QQ音乐" Then
                        If Len(TxtBuf) > 1 Then Go(TxtBuf, sb.ToString.ToLower)
                    End If
                Case "orpheusbrowserhost"
                    If ComboBox1.Text = "网易云音乐" Then
                        If Len(TxtBuf) > 1 Then Go(TxtBuf, sb.ToString.ToLower)
                    End If
                Case "kwmusicmaindlg"
                    If ComboBox1.Text = "酷我音乐" Then
                        ' For this player the hyphen before the suffix gets spaces inserted, so
                        ' the title passes Go's " - " test.
                        If Len(TxtBuf) > 1 Then Go(Replace(TxtBuf, "-酷我音乐", " - 酷我音乐"), sb.ToString.ToLower)
                    End If
                Case Else
            End Select
        End If
        Return True
    End Function
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '监听音乐
        If InStr(ComboBox1.Text, "音乐") > 0 And cefok = True Then
            ' On the captcha or maintenance page, the form is shown if it is docked, and both
            ' monitoring and hiding are skipped for this tick.
            If InStr(browser.GetMainFrame.Url, "tcaptcha.shtml") > 0 Or InStr(browser.GetMainFrame.Url, "weihu.shtml") > 0 Then
                '维护中或检测到点击验证
                xsck()
                Exit Sub
            Else
                ' While monitoring runs, each tick re-arms auto-hide, overriding the 2 that xsck
                ' sets.
                ycs = 1
            End If
            ' This finds the taskbar window, then its task-list child, and enumerates that child's
            ' windows, whose titles include those of the running players.
            EnumChildWindows(FindWindowEx(FindWindow("Shell_TrayWnd", Nothing), 0, "MSTaskListWClass", Nothing), AddressOf EnumChildProc, 0)
        End If
        '移开隐藏菜单
        If ycs = 1 Then ycck()
    End Sub
    Sub ycck()
        If CheckBox2.Checked Then
        Else
            Exit Sub
        End If
        ' The mouse position is in client coordinates. Y down to -50 still counts as inside, which
        ' covers the title bar above the client area.
        Dim nowpoint As Point = Me.PointToClient(Control.MousePosition)
        If Me.Location.Y > 0 Then
            If Me.Location.X > 0 Then
                ' A form within the screen's width is docked at no side edge and stays put.
                ' Otherwise the X test chooses the right or the left edge.
                If Me.Location.X < (Me.m_coWidth - Me.m_Width) Then
                    '中间
                Else
                    If nowpoint.X < 0 Or nowpoint.Y > Me.m_Height Or nowpoint.Y < -50 Then
                        ' Only a 10-pixel strip stays on screen, with the content hidden and
                        ' near-zero opacity. Moving the mouse over that strip reaches
                        ' Form1_MouseMove, which calls xsck.
                        Me.Location = New Point(Me.m_coWidth - 10, Me.Location.Y)
                        Me.Panel1.Visible = False
                        Me.Opacity = 0.01
                        Me.ycs = 0
                        Me.TopMost = True
                    End If
                End If
            Else
                If nowpoint.X > Me.m_Width Or nowpoint.Y > Me.m_Height Or nowpoint.Y < -50 Then
                    ' With a width of 350, X becomes -340, which leaves 10 pixels visible at the
                    ' left edge.
                    Me.Location = New Point(10 - Me.m_Width, Me.Location.Y)
                    Me.Panel1.Visible = False
                    Me.Opacity = 0.01
                    Me.ycs = 0
                    Me.TopMost = True
                End If
            End If
        Else
            If nowpoint.X < 0 Or nowpoint.X > Me.m_Width Or nowpoint.Y > Me.m_Height Then
                ' With Y at 0 or less the form is treated as docked at the top, and it slides up
                ' until 10 pixels show.
                Me.Location = New Point(Me.Location.X, 10 - Me.m_Height)
                Me.Panel1.Visible = False
                Me.Opacity = 0.01
                Me.ycs = 0
                Me.TopMost = True
            End If
        End If
    End Sub
    Sub xsck()
        ' Showing applies only when LocationChanged has recorded an edge; the form is moved flush
        ' against that edge with its content restored.
        If Me.Metb > "" Then
            Me.ycs = 2
            Me.Opacity = 1
            Me.Panel1.Visible = True
            If Metb = "T" Then
                Me.Location = New Point(Me.Location.X, 0)
            ElseIf Metb = "L" Then
                Me.Location = New Point(0, Me.Location.Y)
            ElseIf Metb = "R" Then
                Me.Location = New Point(Me.m_coWidth - Me.m_Width, Me.Location.Y)
            End If
        End If
    End Sub
    Private Sub Form1_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Me.ycs = 1
    End Sub
    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseMove
        xsck()
    End Sub
    Private Sub Form1_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        If Not CheckBox2.Checked Then
            Me.Metb = ""
        End If
        If CheckBox2.Checked = True And Me.Metb = "" Then
            ' Snapping is checked in order top, left, right, and only while no edge is recorded.
            ' Setting Location here raises this handler again with the edge already clamped.
            If (Me.Location.Y < 5) Then
                Me.Location = New Point(Me.Location.X, 0)
                Me.Metb = "T"
            ElseIf Me.Location.X < 0 Then
                Me.Location = New Point(0, Me.Location.Y)
                Me.Metb = "L"
            ElseIf Me.Location.X > (Me.m_coWidth - Me.m_Width) Then
                Me.Location = New Point(Me.m_coWidth - Me.m_Width, Me.Location.Y)
                Me.Metb = "R"
            End If
        End If
        ' Once the form lies fully inside the screen, the recorded edge is cleared and TopMost
        ' returns to the "always on top" checkbox.
        If Me.Location.Y > 0 And Me.Location.X > 0 And Me.Location.X < (Me.m_coWidth - Me.m_Width) Then
            Me.Metb = ""
            Me.TopMost = CheckBox1.Checked
        End If
    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        WriteINI("config", "gc", ComboBox1.Text, inipath)
    End Sub
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If cefok = True Then browser.Load("https://www.songkey.example/favorites.shtml")
    End Sub
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' While auto-hide is on, ycck sets TopMost itself, so the checkbox is applied only when
        ' auto-hide is off. The minimize box is turned off while the form stays on top.
        If CheckBox2.Checked = False Then
            Me.TopMost = CheckBox1.Checked
            Me.MinimizeBox = Not CheckBox1.Checked
        End If
        WriteINI("config", "zd", CheckBox1.Checked.ToString, inipath)
    End Sub
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked Then
            ' Auto-hide needs a normal window, so maximize and minimize are turned off, and the
            ' tray icon is shown to bring the form back.
            Me.WindowState = FormWindowState.Normal
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            NotifyIcon1.Visible = True
        Else
            Me.MaximizeBox = True
            Me.MinimizeBox = Not CheckBox1.Checked
            NotifyIcon1.Visible = False
        End If
        WriteINI("config", "tb", CheckBox2.Checked.ToString, inipath)
    End Sub
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        ' The timer is paused while the form is shown so that a tick cannot hide it midway.
        ' Setting ycs to 1 then re-arms hiding.
        Me.Timer1.Enabled = False
        Call xsck()
        Me.Activate()
        Me.ycs = 1
        Me.Timer1.Enabled = True
    End Sub
    Private Sub 退出ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 退出ToolStripMenuItem1.Click
        ' Application.Exit closes the forms, which runs FormClosing and saves the cookies and
        ' window bounds.
        Application.Exit()
        Me.Close()
    End Sub
    Private Sub 显示ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles 显示ToolStripMenuItem.Click
        ' This is the same sequence as a double-click on the tray icon: pause the timer, show the
        ' form, then re-arm hiding.
        Me.Timer1.Enabled = False
        Call xsck()
        Me.Activate()

        Me.ycs = 1
        Me.Timer1.Enabled = True
    End Sub
End Class

' Stand-in for CefSharp, the embedded Chromium browser, which no registry here serves and which
' would not run under Mono. It fetches and renders no page: it draws its main frame's address as
' text. Scripts run in Jint, with a document whose cookie behaves as a browser's.
Namespace CefSharp
    Public Class CefSettings
        Public Property Locale As String
        Public Property PersistSessionCookies As Boolean
        Public Property CachePath As String
    End Class

    Public Class Cef
        Public Shared Function Initialize(settings As CefSettings, performDependencyCheck As Boolean, browserProcessHandler As Object) As Boolean
            Return True
        End Function
    End Class

    Public Class IsBrowserInitializedChangedEventArgs
        Inherits EventArgs
        Public Property IsBrowserInitialized As Boolean
    End Class

    Public Class FrameLoadEndEventArgs
        Inherits EventArgs
        Public Property Url As String
    End Class

    Public Class JavascriptResponse
        Public Property Result As Object
    End Class

    ''' <summary>The page's document: only its cookie, kept as long as the browser.</summary>
    Public Class Document
        Private ReadOnly jar As New List(Of KeyValuePair(Of String, String))

        Public Property cookie As String
            Get
                Return String.Join("; ", jar.Select(Function(c) c.Key & "=" & c.Value))
            End Get
            Set(value As String)
                ' "name=value; attributes": the attributes are not kept.
                Dim pair As String = value.Split(";"c)(0)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq < 0 Then Return
                Dim name As String = pair.Substring(0, eq).Trim()
                jar.RemoveAll(Function(c) c.Key = name)
                jar.Add(New KeyValuePair(Of String, String)(name, pair.Substring(eq + 1).Trim()))
            End Set
        End Property
    End Class

    Public Class Frame
        Public Property Url As String
        Friend ReadOnly Engine As New Jint.Engine()

        Public Sub New(document As Document)
            Engine.SetValue("document", document)
        End Sub

        Public Sub ExecuteJavaScriptAsync(code As String, scriptUrl As String, startLine As Integer)
            Evaluate(code)
        End Sub

        ''' <summary>Runs the script; an error goes to the console, as a browser's does.</summary>
        Friend Function Evaluate(code As String) As Object
            Try
                Return Engine.Evaluate(code).ToObject()
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                Return Nothing
            End Try
        End Function
    End Class

    Public Class Browser
        Friend ReadOnly MainFrame As New Frame(New Document())

        Public Function GetFrameNames() As List(Of String)
            Return New List(Of String) From {""}
        End Function

        Public Function GetFrame(name As String) As Frame
            Return MainFrame
        End Function
    End Class
End Namespace

Namespace CefSharp.WinForms
    Public Class ChromiumWebBrowser
        Inherits Control
        Private ReadOnly address As String
        Private ReadOnly browser As New Browser()

        Public Event IsBrowserInitializedChanged As EventHandler(Of IsBrowserInitializedChangedEventArgs)
        Public Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs)

        Public Sub New(address As String)
            Me.address = address
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            RaiseEvent IsBrowserInitializedChanged(Me, New IsBrowserInitializedChangedEventArgs With {.IsBrowserInitialized = True})
            Load(address)
        End Sub

        ''' <summary>Sets the address; FrameLoadEnd follows once the caller has returned.</summary>
        Public Sub Load(url As String)
            browser.MainFrame.Url = url
            Invalidate()
            BeginInvoke(Sub() RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs With {.Url = url}))
        End Sub

        Public Function GetBrowser() As Browser
            Return browser
        End Function

        Public Function GetMainFrame() As Frame
            Return browser.MainFrame
        End Function

        ''' <summary>Throws until the browser is initialized, as CefSharp does.</summary>
        Public Function EvaluateScriptAsync(script As String) As Task(Of JavascriptResponse)
            If Not IsHandleCreated Then Throw New Exception("The browser has not been initialized.")
            Return Task.FromResult(New JavascriptResponse With {.Result = browser.MainFrame.Evaluate(script)})
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, browser.MainFrame.Url, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix)
        End Sub
    End Class
End Namespace

Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI.HtmlControls

''' <summary>The ASP.NET runtime hosted in this process (shared/HOST.md); Run answers "status, headers, blank line, body", with no white space between tags.</summary>
Public Class Host
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The hosted application is started on the first Run and then reused by every later call in
    ''' this process.
    ''' </summary>
    Private Shared _current As Host

    Public Shared Function Run(ByVal page As String, Optional ByVal query As String = "", Optional ByVal headers As String = "", Optional ByVal body As String = Nothing) As String
        ' The lock makes sure concurrent tests start the runtime only once. Serve itself runs
        ' outside the lock.
        SyncLock GetType(Host)
            If _current Is Nothing Then _current = Start()
        End SyncLock
        Return _current.Serve(page, query, headers, body)
    End Function

    Private Shared Function Start() As Host
        ' Each test process gets its own application folder. Its bin receives every DLL beside the
        ' test assembly, so the hosted domain can load both the tests and the code they call.
        Dim appDir As String = Path.Combine(Path.GetTempPath(), "mywebtools-tests-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Path.Combine(appDir, "bin"))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "web", "Web.config"), Path.Combine(appDir, "Web.config"), True)
        For Each dll As String In Directory.GetFiles(AppContext.BaseDirectory, "*.dll")
            File.Copy(dll, Path.Combine(appDir, "bin", Path.GetFileName(dll)), True)
        Next
        ' CreateApplicationHost creates a new AppDomain for the folder and returns a proxy to a
        ' Host built there, which is why Host inherits MarshalByRefObject.
        Return CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", appDir), Host)
    End Function

    Public Function Serve(ByVal page As String, ByVal query As String, ByVal headers As String, ByVal body As String) As String
        Using writer As New StringWriter
            Dim request As New Request(page, query, writer, headers, body)
            HttpRuntime.ProcessRequest(request)
            ' The request may finish on another thread, so this waits up to 30 seconds for
            ' EndOfRequest to set Done before reading the status and body.
            request.Done.WaitOne(30000)
            ' White space between tags is removed, so tests can match markup such as </td><td>
            ' whatever the page's layout.
            Return request.Status & vbLf & request.ResponseHeaders.ToString() & vbLf & Text.RegularExpressions.Regex.Replace(writer.ToString(), ">\s+<", "><")
        End Using
    End Function

    ''' <summary>
    ''' Returning Nothing gives the remoting proxy an unlimited lease, so the cached host is not
    ''' disconnected between tests that run far apart.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Private Class Request
        Inherits SimpleWorkerRequest
        Public ReadOnly Done As New Threading.ManualResetEvent(False)
        Public ReadOnly ResponseHeaders As New Text.StringBuilder
        Public Status As Integer
        Private ReadOnly _headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _body As Byte()

        Public Sub New(ByVal page As String, ByVal query As String, ByVal writer As TextWriter, ByVal headers As String, ByVal body As String)
            MyBase.New(page, query, writer)
            ' Header text is split at line feeds, and each line at its first colon only, so a
            ' value may itself hold colons, as an IPv6 Remote-Addr does.
            For Each line As String In headers.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                _headers(line.Substring(0, line.IndexOf(":"))) = line.Substring(line.IndexOf(":") + 1).Trim()
            Next
            ' A body turns the request into a form POST, and its length and content type are set
            ' to match.
            If body IsNot Nothing Then
                _body = Text.Encoding.UTF8.GetBytes(body)
                _headers("Content-Type") = "application/x-www-form-urlencoded"
                _headers("Content-Length") = CStr(_body.Length)
            End If
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return If(_body Is Nothing, "GET", "POST")
        End Function
        ''' <summary>
        ''' Known headers such as Cookie and User-Agent are looked up by their standard name in the
        ''' case-insensitive dictionary.
        ''' </summary>
        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            Dim value As String = Nothing
            _headers.TryGetValue(GetKnownRequestHeaderName(index), value)
            Return value
        End Function
        Public Overrides Function GetUnknownRequestHeaders() As String()()
            ' Every header that is not a known one, such as X-Forwarded-For or Remote-Addr, is
            ' passed on as an unknown header.
            Return _headers.Where(Function(h) GetKnownRequestHeaderIndex(h.Key) < 0).Select(Function(h) New String() {h.Key, h.Value}).ToArray()
        End Function
        Public Overrides Function GetRemoteAddress() As String
            ' A Remote-Addr header replaces the client address, so tests can act as other IPv4 or
            ' IPv6 clients.
            Return If(_headers.ContainsKey("Remote-Addr"), _headers("Remote-Addr"), MyBase.GetRemoteAddress())
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _body
        End Function
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
        Public Overrides Function GetTotalEntityBodyLength() As Integer
            Return If(_body Is Nothing, 0, _body.Length)
        End Function
        Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
            Status = statusCode
        End Sub
        Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
            ResponseHeaders.Append(GetKnownResponseHeaderName(index) & ": " & value & vbLf)
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
            ResponseHeaders.Append(name & ": " & value & vbLf)
        End Sub
        Public Overrides Sub EndOfRequest()
            MyBase.EndOfRequest()
            ' Done is set only after the base class has finished, so Serve reads the complete
            ' response.
            Done.Set()
        End Sub
    End Class
End Class

''' <summary>Every .aspx of the test site: a page with a form whose Load runs the public Shared Sub of the test assembly named like the file.</summary>
Public Class TestPage
    Inherits Page
    Implements SessionState.IRequiresSessionState
    Public ReadOnly Form1 As New HtmlForm With {.ID = "form1"}

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        ' Adding the form in OnInit puts it in the control tree before Load, where the test
        ' methods add their controls to it.
        Controls.Add(Form1)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim name As String = Path.GetFileNameWithoutExtension(Request.CurrentExecutionFilePath)
        ' Looks across every type in the assembly for a public method named after the page file
        ' and takes the first match, so page method names must be unique across test classes.
        Dim method = GetType(TestPage).Assembly.GetTypes().Select(Function(t) t.GetMethod(name)).First(Function(m) m IsNot Nothing)
        ' Invoked with no target, so the method must be Shared and take the page as its only
        ' argument.
        method.Invoke(Nothing, {Me})
    End Sub

    ''' <summary>Writes the values to the response as [a|b|c], for the test to find.</summary>
    Public Sub Out(ByVal ParamArray values As Object())
        Response.Write("[" & String.Join("|", values) & "]")
    End Sub

    ''' <summary>Adds a control to the form and gives it back.</summary>
    Public Function Add(Of T As Control)(ByVal ctrl As T) As T
        Form1.Controls.Add(ctrl)
        Return ctrl
    End Function
End Class

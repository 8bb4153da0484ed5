' The example site's host: serves this folder (the web application) on 127.0.0.1:<port> with
' System.Web.Hosting.ApplicationHost and System.Net.HttpListener, in place of xsp4 (which stops at
' start on Debian's Mono 6.8). Usage: mono bin/LANDAVEL.Apps.Example.exe <port> [site folder]
' A line "stop" (or the end of standard input) shuts the application down, so Application_End runs.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

Public Module Program

    ''' <summary>
    ''' Returns 2 when no port is given. Otherwise it never returns: the accept loop below runs
    ''' forever, and the process ends only through Environment.Exit in the stopper thread. A
    ''' non-numeric port makes Integer.Parse throw.
    ''' </summary>
    Public Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: LANDAVEL.Apps.Example.exe <port> [site folder]")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        ' With no site folder given, the site is the folder above the one holding the executable.
        ' For example, with the executable at site/bin/X.exe, the two GetDirectoryName calls give
        ' site.
        Dim site = If(args.Length > 1, args(1), Path.GetDirectoryName(Path.GetDirectoryName(GetType(Program).Assembly.Location)))
        ' CreateApplicationHost starts an application domain rooted at the site folder and returns
        ' a proxy to a SiteHost living there. Every later call on host crosses from this domain
        ' into the site's.
        Dim host = CType(ApplicationHost.CreateApplicationHost(GetType(SiteHost), "/", Path.GetFullPath(site)), SiteHost)

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & port & "/ serving " & Path.GetFullPath(site))

        Dim stopper As New Thread(Sub()
                                      Dim line As String
                                      Do
                                          line = Console.In.ReadLine()
                                      Loop Until line Is Nothing OrElse line.Trim() = "stop"
                                      host.Shutdown()
                                      ' Wait for the application domain to unload (Application_End runs first).
                                      For i = 1 To 100
                                          Try
                                              ' Once the site domain has unloaded, a call through
                                              ' the proxy throws, which ends the wait. If it never
                                              ' throws, the loop gives up after 100 × 100 ms,
                                              ' about ten seconds.
                                              host.Ping()
                                              Thread.Sleep(100)
                                          Catch ex As Exception
                                              Exit For
                                          End Try
                                      Next
                                      Console.WriteLine("Stopped")
                                      Console.Out.Flush()
                                      ' Exiting the process also ends the accept loop, which is
                                      ' blocked in GetContext.
                                      Environment.Exit(0)
                                  End Sub)
        stopper.IsBackground = True
        stopper.Start()

        Do
            ' Each request goes to the thread pool, so requests run concurrently and the loop
            ' returns to GetContext at once.
            Dim ctx = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Serve(host, ctx))
        Loop
    End Function

    ''' <summary>
    ''' Only strings and byte arrays are passed into the site domain, and a SiteAnswer comes back.
    ''' The listener response is then rebuilt from that answer.
    ''' </summary>
    Private Sub Serve(host As SiteHost, ctx As HttpListenerContext)
        Try
            Dim req = ctx.Request
            Dim body As Byte()
            Using ms As New MemoryStream()
                ' The whole request body is read into memory before the site sees any of it.
                req.InputStream.CopyTo(ms)
                body = ms.ToArray()
            End Using
            Dim headers As New List(Of String)
            For Each name As String In req.Headers.AllKeys
                headers.Add(name)
                headers.Add(req.Headers(name))
            Next
            ' The path is unescaped first, so "/a%20b.aspx" arrives as "/a b.aspx". The query
            ' keeps its escaping and loses only its leading "?".
            Dim answer = host.Process(req.HttpMethod, Uri.UnescapeDataString(req.Url.AbsolutePath), req.Url.Query.TrimStart("?"c), headers.ToArray(), body)

            Dim resp = ctx.Response
            resp.StatusCode = answer.Status
            resp.StatusDescription = answer.StatusDescription
            ' Walks the answer's name and value pairs. With 4 entries, i takes 0 and 2; an
            ' unpaired last entry would be skipped.
            For i = 0 To answer.Headers.Length - 2 Step 2
                Dim name = answer.Headers(i), value = answer.Headers(i + 1)
                ' These two are dropped because the length is set below from the buffered body,
                ' which is sent in one piece.
                If name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase) Then Continue For
                If name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase) Then
                    resp.ContentType = value
                Else
                    resp.Headers.Add(name, value)
                End If
            Next
            resp.ContentLength64 = answer.Body.Length
            resp.OutputStream.Write(answer.Body, 0, answer.Body.Length)
            resp.Close()
        Catch ex As Exception
            Console.Error.WriteLine("Host: " & ex.ToString())
            Try
                ctx.Response.StatusCode = 500
                ctx.Response.Close()
            Catch
            End Try
        End Try
    End Sub

End Module

''' <summary>What the site sent back for one request.</summary>
<Serializable>
Public Class SiteAnswer
    ''' <summary>
    ''' These defaults stand when the site never calls SendStatus. The class is Serializable so it
    ''' can be copied by value out of the site domain.
    ''' </summary>
    Public Status As Integer = 200
    Public StatusDescription As String = "OK"
    ''' <summary>
    ''' Alternating name and value entries, in the order the site sent them.
    ''' </summary>
    Public Headers As String() = New String() {}
    Public Body As Byte() = New Byte() {}
End Class

''' <summary>Lives in the site's application domain and runs each request through HttpRuntime.</summary>
Public Class SiteHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returning Nothing gives the proxy an unlimited lease, so the SiteHost is not dropped while
    ''' the host sits idle between requests.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing. It is called only to learn whether the site domain still answers.
    ''' </summary>
    Public Sub Ping()
    End Sub

    Public Sub Shutdown()
        HttpRuntime.UnloadAppDomain()
    End Sub

    Public Function Process(verb As String, path As String, query As String, headers As String(), body As Byte()) As SiteAnswer
        ' The leading slash is removed here and added back in the constructor when _path is built.
        Dim wr As New ListenerWorkerRequest(verb, path.TrimStart("/"c), query, headers, body)
        HttpRuntime.ProcessRequest(wr)
        ' HttpRuntime.ProcessRequest can return before the request has finished. Waiting on Done,
        ' which EndOfRequest sets, ensures the status, headers and body are complete before they
        ' are copied out.
        wr.Done.WaitOne()
        Return wr.Answer()
    End Function

End Class

''' <summary>One request handed over from the listener, with its body read in advance.</summary>
Public Class ListenerWorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _verb As String
    Private ReadOnly _path As String
    Private ReadOnly _filePath As String
    ''' <summary>
    ''' This stays empty unless the path continues after a segment that contains a dot.
    ''' </summary>
    Private ReadOnly _pathInfo As String = String.Empty
    ''' <summary>
    ''' Case-insensitive, so a header sent as "content-type" is found under "Content-Type". A
    ''' repeated name keeps its last value.
    ''' </summary>
    Private ReadOnly _headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _body As Byte()
    Private _status As Integer = 200
    Private _statusDescription As String = "OK"
    Private ReadOnly _responseHeaders As New List(Of String)
    Private ReadOnly _output As New MemoryStream()
    Public ReadOnly Done As New ManualResetEvent(False)

    Public Sub New(verb As String, page As String, query As String, headers As String(), body As Byte())
        MyBase.New(page, query, New StringWriter())
        _verb = verb
        _body = body
        _path = "/" & page
        _filePath = _path
        ' "/x/Service.asmx/Method": the file is "/x/Service.asmx", the path info "/Method".
        Dim m = System.Text.RegularExpressions.Regex.Match(_path, "^(.*?/[^/]*\.[^/]+)(/.*)$")
        If m.Success Then
            _filePath = m.Groups(1).Value
            _pathInfo = m.Groups(2).Value
        End If
        For i = 0 To headers.Length - 2 Step 2
            _headers(headers(i)) = headers(i + 1)
        Next
    End Sub

    Public Function Answer() As SiteAnswer
        Return New SiteAnswer With {.Status = _status, .StatusDescription = _statusDescription, .Headers = _responseHeaders.ToArray(), .Body = _output.ToArray()}
    End Function

    Public Overrides Function GetUriPath() As String
        Return _path
    End Function

    Public Overrides Function GetFilePath() As String
        Return _filePath
    End Function

    Public Overrides Function GetPathInfo() As String
        Return _pathInfo
    End Function

    Public Overrides Function GetFilePathTranslated() As String
        ' Maps under the application's physical folder, e.g. "/App_Data/x.xml" becomes
        ' <site>/App_Data/x.xml with the platform's separator.
        Return Path.Combine(HttpRuntime.AppDomainAppPath, _filePath.TrimStart("/"c).Replace("/"c, Path.DirectorySeparatorChar))
    End Function

    Public Overrides Function GetHttpVerbName() As String
        Return _verb
    End Function

    Public Overrides Function GetKnownRequestHeader(index As Integer) As String
        Dim value As String = Nothing
        ' The known-header index is turned into its name and looked up. An absent header gives
        ' Nothing.
        _headers.TryGetValue(GetKnownRequestHeaderName(index), value)
        Return value
    End Function

    Public Overrides Function GetUnknownRequestHeader(name As String) As String
        Dim value As String = Nothing
        _headers.TryGetValue(name, value)
        Return value
    End Function

    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Dim list As New List(Of String())
        For Each kv In _headers
            ' Known headers are left out because the runtime reads them through
            ' GetKnownRequestHeader.
            If GetKnownRequestHeaderIndex(kv.Key) < 0 Then list.Add(New String() {kv.Key, kv.Value})
        Next
        Return list.ToArray()
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _body
    End Function

    Public Overrides Function GetPreloadedEntityBodyLength() As Integer
        Return _body.Length
    End Function

    ''' <summary>
    ''' The body is fully preloaded, so ReadEntityBody returning 0 just means there is nothing more
    ''' to read.
    ''' </summary>
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Function GetTotalEntityBodyLength() As Integer
        Return _body.Length
    End Function

    Public Overrides Function ReadEntityBody(buffer As Byte(), size As Integer) As Integer
        Return 0
    End Function

    Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
        _status = statusCode
        _statusDescription = statusDescription
    End Sub

    Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
        ' Stored as the same alternating pairs that Serve walks, keeping their order and any
        ' duplicates.
        _responseHeaders.Add(GetKnownResponseHeaderName(index))
        _responseHeaders.Add(value)
    End Sub

    Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
        _responseHeaders.Add(name)
        _responseHeaders.Add(value)
    End Sub

    Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
        _output.Write(data, 0, length)
    End Sub

    Public Overrides Sub SendResponseFromFile(filename As String, offset As Long, length As Long)
        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
            fs.Seek(offset, SeekOrigin.Begin)
            ' A negative length means up to the end of the file. For example, with a 1000-byte
            ' file and offset 200, the buffer holds 800 bytes.
            Dim buffer(CInt(If(length < 0, fs.Length - offset, length)) - 1) As Byte
            Dim read = fs.Read(buffer, 0, buffer.Length)
            _output.Write(buffer, 0, read)
        End Using
    End Sub

    Public Overrides Sub EndOfRequest()
        ' Releases SiteHost.Process, which is blocked on Done.
        Done.Set()
    End Sub

End Class

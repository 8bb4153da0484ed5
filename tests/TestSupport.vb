' Shared by the test classes: the configuration fix for Mono and the example site with its host.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

' On Mono, the first use of System.Web (HttpRuntime) swaps ConfigurationManager over to the web configuration,
' which outside a web site is machine.config only: the test assembly's connection strings and appSettings vanish.
' Keep() runs that swap once, then puts the test assembly's own configuration back.
Friend Module TestAppConfig
    Private _done As Boolean
    Public Sub Keep()
        SyncLock GetType(TestAppConfig)
            If _done Then Return
            Dim appPath = System.Web.HttpRuntime.AppDomainAppPath
            Dim clientSystem = Activator.CreateInstance(GetType(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)
            GetType(ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {clientSystem})
            _done = True
        End SyncLock
    End Sub
End Module

''' <summary>The example site (example/), started with its host program on a free loopback port.</summary>
Public NotInheritable Class ExampleSite
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _output As New StringBuilder()
    Private ReadOnly _temp As String
    Public ReadOnly BaseUrl As String

    Public Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "example", "LANDAVEL.Apps.Example.vbproj"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = "http://127.0.0.1:" & port & "/"
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "example", "bin", "LANDAVEL.Apps.Example.exe") & """ " & port) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Each host compiles the site's markup in its own temporary folder (Mono's ASP.NET keys it by site, and
        ' removes it when the application ends).
        _temp = Path.Combine(Path.GetTempPath(), "landavel-site-" & port)
        Directory.CreateDirectory(_temp)
        info.EnvironmentVariables("TMPDIR") = _temp
        Dim started As New ManualResetEventSlim()
        _process = New Process With {.StartInfo = info}
        AddHandler _process.OutputDataReceived, Sub(s, e)
                                                    SyncLock _output : _output.AppendLine(e.Data) : End SyncLock
                                                    If e.Data IsNot Nothing AndAlso e.Data.StartsWith("Listening") Then started.Set()
                                                End Sub
        AddHandler _process.ErrorDataReceived, Sub(s, e)
                                                   SyncLock _output : _output.AppendLine(e.Data) : End SyncLock
                                               End Sub
        _process.Start()
        _process.BeginOutputReadLine()
        _process.BeginErrorReadLine()
        If Not started.Wait(60000) Then Throw New Exception("The example site did not start: " & Output)
    End Sub

    Public ReadOnly Property Output As String
        Get
            SyncLock _output
                Return _output.ToString()
            End SyncLock
        End Get
    End Property

    Private Function Request(method As String, path As String, contentType As String, body As String, soapAction As String) As HttpWebResponse
        Dim req = CType(WebRequest.Create(BaseUrl & path), HttpWebRequest)
        req.Method = method
        req.Timeout = 300000
        If soapAction IsNot Nothing Then req.Headers.Add("SOAPAction", soapAction)
        If body IsNot Nothing Then
            req.ContentType = contentType
            Dim bytes = Encoding.UTF8.GetBytes(body)
            Using s = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Try
            Return CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Return CType(ex.Response, HttpWebResponse)
        End Try
    End Function

    ''' <summary>Sends a request; returns the status code and the body (also for error statuses).</summary>
    Public Function Send(method As String, path As String, Optional contentType As String = Nothing, Optional body As String = Nothing, Optional soapAction As String = Nothing) As Tuple(Of Integer, String, WebHeaderCollection)
        Using resp = Request(method, path, contentType, body, soapAction)
            Using reader As New StreamReader(resp.GetResponseStream())
                Return Tuple.Create(CInt(resp.StatusCode), reader.ReadToEnd(), resp.Headers)
            End Using
        End Using
    End Function

    ''' <summary>POSTs a JSON body to the drawing handler Drawing.axd?query; returns the status, the content type and the bytes.</summary>
    Public Function PostDrawing(query As String, body As String) As Tuple(Of Integer, String, Byte())
        Using resp = Request("POST", "Drawing.axd?" & query, "application/json", If(body, String.Empty), Nothing)
            Dim ms As New MemoryStream()
            resp.GetResponseStream().CopyTo(ms)
            Return Tuple.Create(CInt(resp.StatusCode), resp.ContentType, ms.ToArray())
        End Using
    End Function

    ''' <summary>Asks the host to shut the application down (Application_End runs) and waits for it to exit.</summary>
    Public Sub [Stop]()
        If _process.HasExited Then Return
        _process.StandardInput.WriteLine("stop")
        _process.StandardInput.Flush()
        If Not _process.WaitForExit(30000) Then _process.Kill()
        _process.WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            [Stop]()
        Catch
        End Try
        _process.Dispose()
        Try
            Directory.Delete(_temp, True)
        Catch
        End Try
    End Sub

End Class

Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports LANDAVEL.Apps.Common
Imports LANDAVEL.Apps.Common.IO
Imports LANDAVEL.Apps.Common.Messaging
Imports LANDAVEL.Apps.Common.Resources
Imports LANDAVEL.Apps.Common.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Auditing
Imports Telerik.Web.UI

''' <summary>A minimal SMTP server on 127.0.0.1 that offers STARTTLS (with a certificate made by openssl) and
''' keeps the DATA of each message; a recipient containing "refused" gets 550.</summary>
Public NotInheritable Class TlsSmtpServer
    Implements IDisposable

    ''' <summary>
    ''' Bound to the loopback address only. It starts accepting in the constructor and is stopped in
    ''' Dispose, which is what ends AcceptLoop.
    ''' </summary>
    Private ReadOnly _listener As TcpListener
    ''' <summary>
    ''' Loaded once from the PFX made in the constructor and presented on every STARTTLS handshake.
    ''' </summary>
    Private ReadOnly _certificate As X509Certificate2
    ''' <summary>
    ''' A fresh temporary folder per instance holds key.pem, cert.pem and cert.pfx. Dispose deletes
    ''' it with its contents, private key included.
    ''' </summary>
    Private ReadOnly _dir As String
    ''' <summary>
    ''' Holds the DATA text of each accepted message, in the order the DATA commands finished.
    ''' Thread-pool threads add to it under SyncLock on the list itself, so readers take the same
    ''' lock.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' The certificate is made and loaded before the listener starts, so a client that connects and
    ''' sends STARTTLS at once finds it ready.
    ''' </summary>
    Public Sub New(port As Integer)
        ' The "N" format gives 32 hex digits with no hyphens, so servers created side by side
        ' never share a folder.
        _dir = Path.Combine(Path.GetTempPath(), "landavel-smtp-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_dir)
        RunOpenSsl("req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=127.0.0.1 -keyout key.pem -out cert.pem", _dir)
        ' The export password "smtp" must match the one passed to X509Certificate2 below.
        ' Otherwise loading the PFX fails.
        RunOpenSsl("pkcs12 -export -in cert.pem -inkey key.pem -out cert.pfx -passout pass:smtp -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1", _dir)
        _certificate = New X509Certificate2(Path.Combine(_dir, "cert.pfx"), "smtp")
        _listener = New TcpListener(IPAddress.Loopback, port)
        _listener.Start()
        ' As a background thread it does not keep the process alive after the tests end.
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>
    ''' Runs openssl from the PATH in the given folder. Standard error is read to the end before
    ''' WaitForExit, so the child cannot stall on a full pipe. The exit code is not looked at, so a
    ''' failed run only shows up when cert.pfx is loaded.
    ''' </summary>
    Private Shared Sub RunOpenSsl(args As String, dir As String)
        Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardError = True})
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Each accepted client is handed to the thread pool, so several SMTP conversations can run at
    ''' once. When Stop is called, AcceptTcpClient throws, and the empty Catch turns that into the
    ''' normal end of the loop.
    ''' </summary>
    Private Sub AcceptLoop()
        Try
            Do
                Dim client = _listener.AcceptTcpClient()
                ThreadPool.QueueUserWorkItem(Sub() Serve(client))
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The last exception raised by any conversation is kept here. It is stored rather than left
    ''' unhandled, because an unhandled exception on a thread-pool thread ends the process.
    ''' </summary>
    Public LastError As Exception

    Private Sub Serve(client As TcpClient)
        Try
            Converse(client)
        Catch ex As Exception
            LastError = ex
        End Try
    End Sub

    ''' <summary>
    ''' A line-based SMTP dialogue. AutoFlush with a CRLF NewLine sends each reply as soon as it is
    ''' written.
    ''' </summary>
    Private Sub Converse(client As TcpClient)
        Using client
            ' Typed as Stream so that it can be swapped for the SslStream after STARTTLS.
            Dim stream As Stream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
            ' Decides the EHLO reply. Before TLS, it is a two-line reply (a "250-" continuation
            ' and a final "250 STARTTLS"). After TLS, it is a single 250 line, so the client does
            ' not try to upgrade twice.
            Dim secure = False
            writer.WriteLine("220 127.0.0.1 ESMTP test server")
            Do
                Dim line = reader.ReadLine()
                If line Is Nothing Then Exit Do
                ' The first space-separated token, upper-cased. For example, "MAIL FROM:<x>" gives
                ' "MAIL", which falls to Case Else.
                Dim verb = line.Split(" "c)(0).ToUpperInvariant()
                Select Case verb
                    Case "EHLO", "HELO"
                        writer.WriteLine(If(secure, "250 127.0.0.1", "250-127.0.0.1" & vbCrLf & "250 STARTTLS"))
                    Case "STARTTLS"
                        ' The 220 reply must go out on the plain stream before the handshake,
                        ' because the client starts TLS only after reading it.
                        writer.WriteLine("220 Ready to start TLS")
                        ' With leaveInnerStreamOpen False, closing the SslStream also closes the
                        ' network stream.
                        Dim ssl As New SslStream(stream, False)
                        ' No client certificate is asked for, TLS 1.0 to 1.2 are allowed, and
                        ' revocation is not checked.
                        ssl.AuthenticateAsServer(_certificate, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, False)
                        stream = ssl
                        ' The old reader and writer work on the raw bytes under TLS. New ones over
                        ' the SslStream are needed so later commands are decrypted and replies
                        ' encrypted.
                        reader = New StreamReader(stream, Encoding.ASCII)
                        writer = New StreamWriter(stream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                        secure = True
                    Case "RCPT"
                        ' Refusal is keyed on "refused" anywhere in the RCPT line. For example,
                        ' RCPT TO:<refused@…> gets 550, which makes the sender throw in the mail
                        ' test.
                        writer.WriteLine(If(line.Contains("refused"), "550 Mailbox unavailable", "250 OK"))
                    Case "DATA"
                        ' After 354, lines are gathered until a line holding only "." or the end
                        ' of the stream.
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                        Dim data As New StringBuilder()
                        Do
                            Dim l = reader.ReadLine()
                            If l Is Nothing OrElse l = "." Then Exit Do
                            ' Headers and body are kept together, so the tests can search for
                            ' "Subject: …" in the stored text.
                            data.AppendLine(l)
                        Loop
                        ' Two connections can finish DATA at the same time while a test reads the
                        ' list, hence the lock.
                        SyncLock Messages
                            Messages.Add(data.ToString())
                        End SyncLock
                        writer.WriteLine("250 Queued")
                    Case "QUIT"
                        ' After 221 the loop ends, and the Using block closes the client.
                        writer.WriteLine("221 Bye")
                        Exit Do
                    Case Else
                        ' Every other verb, such as MAIL, RSET or NOOP, is accepted with 250 OK
                        ' and not checked.
                        writer.WriteLine("250 OK")
                End Select
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Stopping the listener ends AcceptLoop. Conversations still running are not waited for before
    ''' the folder is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
        Directory.Delete(_dir, True)
    End Sub

End Class

''' <summary>
''' As an xUnit class fixture, one ExampleSite is created for all tests in this class and disposed
''' after the last one.
''' </summary>
Public Class WebTests
    Implements IClassFixture(Of ExampleSite)

    Private ReadOnly _site As ExampleSite

    Public Sub New(site As ExampleSite)
        TestAppConfig.Keep()
        _site = site
    End Sub

    Private Shared Function QueryScalar(sql As String, ParamArray values() As Object) As Object
        Dim db = CommonDB.GetDatabase(CommonDB.Databases.Common)
        Dim cmd = db.GetSqlStringCommand(sql)
        For i = 0 To values.Length - 1
            db.AddInParameter(cmd, "@p" & i, DbType.String, values(i))
        Next
        Return db.ExecuteScalar(cmd)
    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences from the length lost when they are removed. For example,
    ''' "abab" with "ab" gives (4 − 0) \ 2 = 2. The part must be non-empty, because its length is
    ''' the divisor.
    ''' </summary>
    Private Shared Function Count(text As String, part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub BasePage_RendersSharedManagers_AndLoadsEachUserControlOnce()
        ' uc is loaded through the master, again through the page, then again after "other" was
        ' loaded into another placeholder: the page keeps one instance of each.
        Dim r = _site.Send("GET", "Default.aspx?uc=~/Controls/Probe.ascx&other=~/Controls/Other.ascx")
        ' Passing the body as the message shows the page when the status is not 200.
        Assert.True(r.Item1 = 200, r.Item2)
        ' The shared window manager is rendered once, and the page script finds it by its client
        ' id.
        Assert.Contains("windowManager = $find('ctl00_Singleton')", r.Item2)
        Assert.Contains("getValidTelerikFrame(top).radalert('Loaded ControlsProbe',200,100);", r.Item2)
        ' Exactly one marker of each control proves that the repeated loads reuse one instance.
        Assert.Equal(1, Count(r.Item2, "class=""probe-control"""))
        Assert.Equal(1, Count(r.Item2, "class=""other-control"""))
    End Sub

    <Fact>
    Public Sub LookupService_SoapAndJson_ReturnRowsFromLookupProcedure()
        ' A SOAP 1.1 request for GetLookupData2. The userId is typed xsd:string.
        Dim soap = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                   "<GetLookupData2 xmlns=""http://tempuri.org/""><connectToDatabase>Common</connectToDatabase><lookupStoredProcName>p_lookupCountries</lookupStoredProcName><searchString>Uni</searchString><userId xsi:type=""xsd:string"">7</userId></GetLookupData2></soap:Body></soap:Envelope>"
        ' The SOAPAction header value is sent with its quotes, as SOAP 1.1 expects.
        Dim r = _site.Send("POST", "Webservices/LANDAVELLookupService.asmx", "text/xml; charset=utf-8", soap, """http://tempuri.org/GetLookupData2""")
        Assert.Equal(200, r.Item1)
        ' The search string "Uni" narrows the procedure's rows to these countries.
        Assert.Contains("<Value>GB</Value><Text>United Kingdom</Text>", r.Item2)
        Assert.Contains("<Value>US</Value><Text>United States</Text>", r.Item2)

        ' The keys are the context properties the service reads. DataValueField and DataTextField
        ' name the result columns used for each item.
        Dim context As New JObject From {{"ConnectToDatabase", "Common"}, {"LookupStoredProcName", "p_lookupCountries"}, {"SearchString", "Uni"}, {"UserId", "7"},
            {"AdditionalParameters", ""}, {"EnableAllOption", "true"}, {"AllOptionText", "All"}, {"DataValueField", "Value"}, {"DataTextField", "Text"}}
        ' The script service wraps its result in a "d" property, which is why the items are read
        ' from d.Items.
        Dim json = _site.Send("POST", "Webservices/LANDAVELLookupService.asmx/GetLookupForTelerikCombobox", "application/json; charset=utf-8", New JObject From {{"context", context}}.ToString())
        Assert.Equal(200, json.Item1)
        Dim items = JObject.Parse(json.Item2)("d")("Items")
        ' With EnableAllOption on, the "All" item comes first and has an empty value.
        Assert.Equal({"All", "United Kingdom", "United States"}, items.Select(Function(i) CStr(i("Text"))).ToArray())
        Assert.Equal({"", "GB", "US"}, items.Select(Function(i) CStr(i("Value"))).ToArray())

        ' An empty result with the All option off gives the disabled "No results found" item.
        context("SearchString") = "Atlantis" : context("EnableAllOption") = "false"
        json = _site.Send("POST", "Webservices/LANDAVELLookupService.asmx/GetLookupForTelerikCombobox", "application/json; charset=utf-8", New JObject From {{"context", context}}.ToString())
        ' Single also asserts that no other item was returned.
        Dim only = JObject.Parse(json.Item2)("d")("Items").Single()
        Assert.Equal("No results found", CStr(only("Text")))
        Assert.False(CBool(only("Enabled")))

        ' Without DataTextField the service fails. The script service then answers 500 with a JSON
        ' body naming the exception type.
        context.Remove("DataTextField")
        json = _site.Send("POST", "Webservices/LANDAVELLookupService.asmx/GetLookupForTelerikCombobox", "application/json; charset=utf-8", New JObject From {{"context", context}}.ToString())
        Assert.Equal(500, json.Item1)
        Assert.Equal("System.Collections.Generic.KeyNotFoundException", CStr(JObject.Parse(json.Item2)("ExceptionType")))
    End Sub

    <Fact>
    Public Sub App_TempItemsAsJson_AndMemberActivityLogged()
        Dim app As New App("web-tests", "Web tests")
        ' Guid.Empty asks the store to create a new item. The JSON reply carries Status and the
        ' new id in "Object".
        Dim saved = JObject.Parse(app.UpdateTempItemValue(Guid.Empty, "{""step"":1}", "wizard", "tester"))
        Assert.Equal("Ok", CStr(saved("Status")))
        Dim id = CType(saved("Object"), Guid)
        Assert.Equal("{""step"":1}", app.GetTempItemValue(id))
        Assert.Equal("Ok", CStr(JObject.Parse(app.DeleteTempItemValue(id, "tester"))("Status")))
        ' A deleted item reads back as an empty string rather than an error.
        Assert.Equal("", app.GetTempItemValue(id))

        ' A scope too long for the store: the store gives back an empty GUID (code B), which is logged.
        Dim failed = JObject.Parse(app.UpdateTempItemValue(Guid.Empty, "x", New String("s"c, 300), "tester"))
        Assert.Equal("Error", CStr(failed("Status")))
        Assert.Equal("B", CStr(failed("ErrorCode")))
        Assert.Equal("Empty GUID", CStr(failed("ErrorMessage")))
        ' The newest error row with code B for this user, where the location column holds the
        ' method name.
        Assert.Equal("App.UpdateTempItemValue", CStr(QueryScalar("SELECT location FROM ErrorLog WHERE username = @p0 AND errorcode = 'B' ORDER BY errorid DESC LIMIT 1", "tester")))

        ' The example page logs each visit through the application object (AppConfigurationResource).
        Dim reference = Guid.NewGuid().ToString()
        ' A new GUID as the reference makes the logged row unique to this run.
        Assert.Equal(200, _site.Send("GET", "Default.aspx?member=M-WEBTESTS&ref=" & reference).Item1)
        Dim logged As Object = Nothing
        ' The activity row may appear only after the response, so the query is polled up to 100
        ' times at 100 ms, about ten seconds.
        For i = 1 To 100
            logged = QueryScalar("SELECT activitycode FROM MemberActivity WHERE user_id = 'M-WEBTESTS' AND referenceid = @p0", reference)
            If logged IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Equal("ViewConnectionType", CStr(logged))
    End Sub

    <Fact>
    Public Sub GlobalAsax_RunsAppExtension_AtStartErrorAndEnd()
        ' A separate site rather than the fixture, because it is stopped to raise Application_End
        ' and its output is then read.
        Using site As New ExampleSite()
            Assert.Equal(200, site.Send("GET", "Default.aspx").Item1)
            Assert.Equal(404, site.Send("GET", "Missing.aspx").Item1)
            ' Stopping first ensures the end event has been written before Output is read.
            site.Stop()
            Dim output = site.Output
            ' AppExtension.Application_Start does not call its base, as its summary says.
            Assert.DoesNotContain("ApplicationExtension.Application_Start", output)
            Assert.Contains("ApplicationExtension.Application_Error: The file '/Missing.aspx' does not exist.", output)
            Assert.Contains("ApplicationExtension.Application_End", output)
        End Using
    End Sub

    <Fact>
    Public Sub Caches_FillFromDatabaseOnce_ThenServeFromCache()
        ' Each factory call makes a new resource object. Assert.Same on two separate objects
        ' therefore shows the cache is shared through the resource Id.
        Dim resources As New List(Of Func(Of Shenker.Library.Web.App.CacheStorageResource)) From {
            Function() New ConfigurationSettingsResource(), Function() New CountryListResource(), Function() New StateProvinceListResource(),
            Function() New MaterialListResource(), Function() New PipeListResource(), Function() New CustomerListResource("web-tests")}
        For Each make In resources
            ' Removing the entry first makes the first Retrieve fill from the database.
            System.Runtime.Caching.MemoryCache.Default.Remove(make().Id)
            Dim first = make().Retrieve()
            Assert.NotNull(first)
            Assert.Same(first, make().Retrieve())
        Next
        Assert.False(String.IsNullOrEmpty(AppHelper.GetConfigurationSettings().TripleDesKey))
        Assert.Equal("United States", AppHelper.GetCountry("US").Name)
        ' The code lookup is case-sensitive: "us" gives a country whose Name is Nothing.
        Assert.Null(AppHelper.GetCountry("us").Name)
        Assert.Equal("Texas", AppHelper.GetStateProvince("TX").Name)
        Assert.True(CType(New MaterialListResource().Retrieve(), ICollection).Count > 0)
        Assert.True(CType(New PipeListResource().Retrieve(), ICollection).Count > 0)
        Dim customers = CType(New CustomerListResource("web-tests").Retrieve(), DataSet)
        Assert.True(customers.Tables("Customer").Rows.Count > 0)
    End Sub

    <Fact>
    Public Sub Mail_DeliversThroughLocalTlsServer_RefusedSendLoggedAndRethrown()
        ' The callback is process-wide, so it is saved here and restored in Finally. Otherwise any
        ' certificate would be accepted in later tests.
        Dim saved = ServicePointManager.ServerCertificateValidationCallback
        ServicePointManager.ServerCertificateValidationCallback = Function(s, c, ch, e) True
        Try
            ' The server listens on the port from the smtpPort app setting, and the sender is
            ' given only the host.
            Using server As New TlsSmtpServer(CInt(ConfigurationManager.AppSettings("smtpPort")))
                Dim result = MessageCenter.SendMessage(New MailMessage("app@sample-co.example", "user@sample-co.example", "Order received", "Thanks"), "127.0.0.1")
                Assert.Equal(IActionResultItem.ActionStatus.Success, result.Status)

                Dim notification As New AppMailNotification("n1", "127.0.0.1") With {.From = "app@sample-co.example", .Subject = "Account approved", .Body = "Welcome"}
                notification.To.Add("user@sample-co.example")
                ' A disabled notification returns Nothing and sends nothing, which the count of
                ' two messages below confirms.
                Assert.Null(notification.Handle())
                notification.Enabled = True
                Assert.Equal(IActionResultItem.ActionStatus.Success, notification.Handle().Status)
                ' Server threads write to Messages, so it is read under the same lock.
                SyncLock server.Messages
                    Assert.Equal(2, server.Messages.Count)
                    Assert.Contains("Subject: Order received", server.Messages(0))
                    Assert.Contains("Subject: Account approved", server.Messages(1))
                End SyncLock

                ' The 550 for the refused recipient makes SendMessage log and rethrow.
                ' Assert.Throws needs exactly Exception, not a subclass.
                Dim ex = Assert.Throws(Of Exception)(Sub() MessageCenter.SendMessage(New MailMessage("app@sample-co.example", "refused@sample-co.example", "Bounce", "x"), "127.0.0.1"))
                ' The log row is found by the thrown exception's message.
                Dim data = CStr(QueryScalar("SELECT errordata FROM ErrorLog WHERE location = 'SendMessage' AND username = 'system' AND message = @p0 ORDER BY errorid DESC LIMIT 1", ex.Message))
                Assert.Contains("Called From: ", data)
            End Using
        Finally
            ServicePointManager.ServerCertificateValidationCallback = saved
        End Try
    End Sub

    <Fact>
    Public Sub Files_StoreCopyMoveDeleteDownload_AndZip()
        Dim root = Path.Combine(Path.GetTempPath(), "landavel-files-" & Guid.NewGuid().ToString("N"))
        Dim a As New LANDAVELFile("1", "a.txt", root & "/in/") With {.BinaryContent = Encoding.UTF8.GetBytes("alpha")}
        ' FriendlyName becomes the entry name in the zip created below.
        a.CustomAttributes("FriendlyName") = "first.txt"
        Assert.Equal(IActionResultItem.ActionStatus.Success, AppHelper.StoreFileOnDisk(root & "/in", a).Status)
        ' A second store of the same file is refused rather than overwritten, with a single
        ' "already exists" entry.
        Assert.Contains("already exists", AppHelper.StoreFileOnDisk(root & "/in", a).Entries.Single().Message)
        Dim b As New LANDAVELFile("2", "b.txt", root & "/in/")
        Using ms As New MemoryStream(Encoding.UTF8.GetBytes("beta"))
            Assert.Equal(IActionResultItem.ActionStatus.Success, AppHelper.StoreFileOnDisk(root & "/in", "b.txt", ms).Status)
        End Using

        ' A successful copy has no entries. Copying again with overwrite False is an Error.
        Assert.Empty(AppHelper.CopyFileOnDisk(root & "/in/a.txt", root & "/copy/a.txt", False).Entries)
        Assert.Equal(IActionResultItem.ActionStatus.Error, AppHelper.CopyFileOnDisk(root & "/in/a.txt", root & "/copy/a.txt", False).Status)
        ' Moving removes the source, as the File.Exists check shows.
        Assert.Empty(AppHelper.MoveFileOnDisk(root & "/copy/a.txt", root & "/moved/a.txt").Entries)
        Assert.True(AppHelper.DirectoryAndFileExist(root & "/moved", "a.txt"))
        Assert.False(File.Exists(root & "/copy/a.txt"))
        Assert.Equal(IActionResultItem.ActionStatus.Success, AppHelper.DeleteFileFromDisk(root & "/moved/a.txt").Status)
        ' Deleting a file that is gone yields a single "FileNotFound" entry.
        Assert.Equal("FileNotFound", AppHelper.DeleteFileFromDisk(root & "/moved/a.txt").Entries.Single().Message)

        Dim result As New ActionResult()
        Using zipped = AppHelper.CreateZipFile(New List(Of LANDAVELFile) From {a, b}, result)
            ' The returned stream is rewound so ZipArchive reads from the start.
            zipped.Position = 0
            Using archive As New ZipArchive(zipped, ZipArchiveMode.Read)
                ' Entries keep the list order: a under its friendly name, then b.
                Assert.Equal({"first.txt", "b.txt"}, archive.Entries.Select(Function(e) e.FullName).ToArray())
                Using reader As New StreamReader(archive.GetEntry("first.txt").Open())
                    Assert.Equal("alpha", reader.ReadToEnd())
                End Using
            End Using
        End Using

        ' The handler sends App_Data's Menu.xml as an attachment. Item3 holds the response
        ' headers.
        Dim download = _site.Send("GET", "Download.axd?name=Menu.xml")
        Assert.Equal(200, download.Item1)
        Assert.Equal("attachment;filename=Menu.xml", download.Item3("Content-Disposition"))
        Assert.StartsWith("<?xml", download.Item2)
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub Encryption_RoundTripsWithDatabaseKey_KeyCheckAndHashes()
        ' The Ø checks that characters outside ASCII survive the round trip.
        Dim text = "Serial 4711 / Ø"
        ' Encrypt and Decrypt change the variable passed in, using the key from the database
        ' configuration.
        AppHelper.Encrypt(text)
        Assert.NotEqual("Serial 4711 / Ø", text)
        AppHelper.Decrypt(text)
        Assert.Equal("Serial 4711 / Ø", text)

        ' Each hash is returned as the Base64 of the digest.
        Assert.Equal("ungWv48Bz+pBQUDeXa4iI7ADYaOWF3qctBD/YfIAFa0=", Cryptography.GetHashString("abc", Cryptography.HashingAlgorithms.SHA256))
        Assert.Equal("kAFQmDzST7DWlj99KOF/cg==", Cryptography.GetHashString("abc", Cryptography.HashingAlgorithms.MD5))
        ' An unsupported algorithm throws a plain Exception.
        Assert.Throws(Of Exception)(Function() Cryptography.GetHashString("abc", Cryptography.HashingAlgorithms.Unknown))
        ' The same key and IV strings are given for both directions.
        Dim secret = Cryptography.GetSymmetricEncryptionString("plain text", Cryptography.SymmetricEncryptionAlgorithms.Rijndael, "0123456789abcdef", "fedcba9876543210")
        Assert.Equal("plain text", Cryptography.GetSymmetricDecryptionString(secret, Cryptography.SymmetricEncryptionAlgorithms.Rijndael, "0123456789abcdef", "fedcba9876543210"))
        ' Input that is not Base64 yields the "DECRYPTION ERROR" marker instead of an exception.
        Assert.Equal("DECRYPTION ERROR", Cryptography.GetSymmetricDecryptionString("not base64!", Cryptography.SymmetricEncryptionAlgorithms.Rijndael, "0123456789abcdef", "fedcba9876543210"))
    End Sub

    <Fact>
    Public Sub TelerikUtil_TreeNamesSelectionsAndMenuFromXml()
        Dim tree As New RadTreeView()
        Dim folder As New RadTreeNode With {.Text = "Folder", .Value = "f"}
        tree.Nodes.Add(folder)
        folder.Nodes.Add(New RadTreeNode With {.Text = "New Folder", .Value = "n1"})
        folder.Nodes.Add(New RadTreeNode With {.Text = "New Folder (2)", .Value = "n2"})
        ' With "New Folder" and "New Folder (2)" already present, the next free name is "(3)".
        Assert.Equal("New Folder (3)", TelerikUtil.GetNewNodeName(folder, "Folder"))
        ' A name already used by a child is rejected. The length checks below show that 50
        ' characters is the most allowed.
        Assert.False(TelerikUtil.NodeNameValidated(folder, "New Folder"))
        Assert.False(TelerikUtil.NodeNameValidated(folder, New String("x"c, 51)))
        Assert.True(TelerikUtil.NodeNameValidated(folder, New String("x"c, 50)))
        ' Selecting a node also expands its ancestors.
        TelerikUtil.SelectNode(tree, "n2")
        Assert.True(folder.Expanded)
        Assert.Equal({"n2"}, TelerikUtil.GetSelectedNodeValues(tree).ToArray())
        ' The ancestors of n2 are only its parent folder.
        Assert.Equal({"f"}, TelerikUtil.GetAncestors(tree.FindNodeByValue("n2"), New List(Of RadTreeNode)).Select(Function(n) n.Value))

        Dim combo As New RadComboBox()
        For Each v In {"0", "10", "20"}
            combo.Items.Add(New RadComboBoxItem With {.Text = v, .Value = v})
        Next
        TelerikUtil.SelectComboBoxValue(combo, "20")
        Assert.Equal("20", TelerikUtil.GetSelectedValue(combo, "0", "none"))
        TelerikUtil.SelectComboBoxValue(combo, "99")
        ' After selecting a value no item has, the fallback "none" is returned instead of "20".
        Assert.Equal("none", TelerikUtil.GetSelectedValue(combo, "0", "none"))
        Assert.False(TelerikUtil.HasValue(combo, "0"))
        ' A value in no item selects the first one.
        Dim dropDown As New RadDropDownList()
        For Each v In {"a", "b"}
            dropDown.Items.Add(New DropDownListItem With {.Text = v, .Value = v})
        Next
        TelerikUtil.SelectDropdownListValue(dropDown, "zz")
        Assert.Equal(0, dropDown.SelectedIndex)

        Dim list As New RadListBox()
        For Each v In {"a", "b", "c"}
            list.Items.Add(New RadListBoxItem With {.Text = v, .Value = v})
        Next
        ' Matching values are selected and "zz" is ignored. Selected values come back in item
        ' order, not request order.
        TelerikUtil.SelectListBoxValues(list, New List(Of String) From {"c", "a", "zz"})
        Assert.Equal({"a", "c"}, TelerikUtil.GetSelectedValues(list).ToArray())
        ' GetValues returns all values except the one given.
        Assert.Equal({"b", "c"}, TelerikUtil.GetValues(list, "a").ToArray())

        ' A tool bar with a drop-down: only buttons are qualified, the drop-down's own included.
        Dim bar As New RadToolBar()
        Dim sizes As New RadToolBarDropDown With {.Text = "Size"}
        sizes.Buttons.Add(New RadToolBarButton With {.Value = "20"})
        bar.Items.Add(New RadToolBarButton With {.Value = "5"})
        bar.Items.Add(sizes)
        ' GetAllItems lists the button 5, the drop-down, then its button 20. Against a maximum of
        ' 10, only 20 is disabled. Against a minimum of 10, only 5 is.
        TelerikUtil.QualifyNumericButtonValueAgainstMax(bar, 10)
        Assert.Equal({True, True, False}, bar.GetAllItems.Select(Function(i) i.Enabled))
        TelerikUtil.QualifyNumericButtonValueAgainstMin(bar, 10)
        Assert.Equal({False, True, True}, bar.GetAllItems.Select(Function(i) i.Enabled))

        ' The example page fills its RadMenu from App_Data/Menu.xml through LoadMenuItems.
        Dim page = _site.Send("GET", "Default.aspx").Item2
        ' The Home item carries its image, and Engineering renders its children as a nested list.
        Assert.Contains("<li><img src=""common/images/templates/heads/6M.png"" alt="""" />Home</li><li>Engineering<ul>", page)
        ' A separator item in the XML renders as an hr element between Thermowells and Sensors.
        Assert.Contains("<li>Thermowells</li><li><hr /></li><li>Sensors</li>", page)
    End Sub

End Class

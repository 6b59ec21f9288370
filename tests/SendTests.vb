Imports System.IO
Imports System.Messaging
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Core.Adaptors.Transport.Send
Imports BRIRERA.Core.Adaptors.Transport.RequestHandlerProxy

''' <summary>
''' Starts the stand-in server on the DestinationServerURL of the test .config.
''' </summary>
Public Class ServerFixture
    Implements IDisposable
    ''' <summary>
    ''' Url is read once from the app settings when the fixture is built. It is passed to the server
    ''' process as its argument and is also the base of every HTTP and SOAP address the tests send
    ''' to, so both sides agree only while that one setting holds a listening address.
    ''' </summary>
    Public ReadOnly Url As String = Configuration.ConfigurationManager.AppSettings("DestinationServerURL")
    Private ReadOnly m_oServer As Process

    Public Sub New()
        ' The server executable is found by going three folders up from the test output folder, so
        ' this path holds only while the tests run from their build folder beside the stubs tree.
        Dim sExe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../stubs/Server/bin/Debug/BRIRERAServer.exe"))
        ' Standard output is redirected so that the next line can read from it, and redirection is
        ' allowed only when UseShellExecute is False.
        m_oServer = Process.Start(New ProcessStartInfo("mono", """" & sExe & """ " & Url) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' This blocks until the server writes its first output line, which is taken as the sign
        ' that it is listening. No test starts before then, and if the process never writes, the
        ' constructor waits until the stream closes.
        m_oServer.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Killing the process ends the server once the fixture is disposed after the last test of
        ' the class.
        m_oServer.Kill()
    End Sub
End Class

''' <summary>
''' Through IClassFixture, one ServerFixture is built for the whole class and handed to every
''' constructor, so a single server process serves all of these tests.
''' </summary>
Public Class SendTests
    Implements IClassFixture(Of ServerFixture)
    Private ReadOnly m_sUrl As String

    Public Sub New(ByVal oServer As ServerFixture)
        ' Host.Start runs before each test so that the core library resolves its root path against
        ' the test output folder.
        Host.Start()
        m_sUrl = oServer.Url
    End Sub

    ''' <summary>
    ''' Each call builds an envelope addressed back to APP:tests, with a fresh MessageID, a fixed
    ''' InternalMessageID, one custom parameter and one inline CIMRetrieveLogsRQ document. The tests
    ''' check these values in replies, or whether a send kept or dropped them. ToAddressType is set
    ''' only for a non-empty sType; otherwise the envelope keeps its default.
    ''' </summary>
    Private Shared Function Request(ByVal sToAddress As String, Optional ByVal sType As String = "") As Envelope
        Dim oEnv As New Envelope
        oEnv.ToAddress = sToAddress
        If sType <> "" Then oEnv.ToAddressType = sType
        oEnv.FromAddress = "APP:tests"
        oEnv.MessageID = Guid.NewGuid.ToString
        oEnv.InternalMessageID = "internal-1"
        oEnv.SetCustomParam("Flag", "on")
        oEnv.AddDocument(New InlineDocument(New Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ With {.Host = {"h1"}}))
        Return oEnv
    End Function

    Private Shared Function NewQueue() As String
        ' The GUID in "N" form (32 hex digits, no dashes) gives each call its own queue, so tests
        ' never read each other's messages.
        Dim sPath As String = ".\private$\brirera_" & Guid.NewGuid.ToString("N")
        MessageQueue.Create(sPath)
        Return sPath
    End Function

    <Fact>
    Public Sub SenderPostsOverHttpAndTimesTheCall()
        Dim oContext As BaseContext = ContextManager.getContextManager().GetExistingContext()
        ' The execution time is cleared first, so the NotNull check further down proves that this
        ' send set it.
        oContext.m_sExecutionTime = Nothing
        Dim oEnv As Envelope = Request(m_sUrl)
        ' The reply is expected to come back addressed to the sender, carrying the request's
        ' MessageID and its document type.
        Dim oRes As IEnvelope = New Sender().ProcessMsgSync(oEnv)
        Assert.Equal("APP:tests", oRes.ToAddress)
        Assert.Equal(oEnv.MessageID, oRes.MessageID)
        Assert.Equal("CIMRetrieveLogsRQ", oRes.MessageType)
        Assert.NotNull(oContext.m_sExecutionTime)

        Dim sXMLrs As String = ""
        ' This overload takes raw envelope XML and hands the reply back through sXMLrs by
        ' reference. The reply must hold exactly one document.
        Call New Sender().ProcessMsgSync(oEnv.XML, sXMLrs)
        Assert.Equal(1L, New Envelope(sXMLrs).DocumentCount)

        ' Port 18099 on loopback is expected to have no listener, so the post fails and the
        ' WebException reaches the caller.
        Assert.ThrowsAny(Of Net.WebException)(Function() New Sender("http://127.0.0.1:18099/", "HTTP").ProcessMsgSync(Request("")))
    End Sub

    <Fact>
    Public Sub SenderCallsSoapWithAttachments()
        Dim sFile As String = Path.GetTempFileName()
        ' Three known bytes are written so that the received copy can be compared byte for byte.
        IO.File.WriteAllBytes(sFile, New Byte() {7, 8, 9})
        Dim oEnv As Envelope = Request(m_sUrl & "BRIRERASoapXmlDocTransport.asmx", "SOAP")
        oEnv.AddAttachment("data.bin", sFile, 0, "binary")
        Dim oRes As IEnvelope = New Sender().ProcessMsgSync(oEnv)
        Assert.Equal(1L, oRes.DocumentCount)
        Dim sReceived As String = oRes.GetAttachment(0).filename
        ' Received attachments are stored under a "received" folder of the test output folder, and
        ' the path ends with the original name.
        Assert.StartsWith(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "received"), sReceived)
        Assert.EndsWith("data.bin", sReceived)
        Assert.Equal(New Byte() {7, 8, 9}, IO.File.ReadAllBytes(sReceived))

        ' This asynchronous send goes to a working endpoint, and the test only requires that it
        ' does not throw.
        Call New Sender().ProcessMsgAsync(Request(m_sUrl & "BRIRERASoapXmlDocTransport.asmx", "SOAP"))

        ' A call that fails after the send has returned is published when it completes.
        Using oTrace As New TraceCapture
            ' The send takes a context for its pool thread; it is removed so no other test finds it.
            Threading.Tasks.Task.Run(Sub()
                                         ' The failing send starts on a pool thread, and its
                                         ' WebException appears only after ProcessMsgAsync has
                                         ' returned.
                                         Call New Sender().ProcessMsgAsync(Request("http://127.0.0.1:18099/BRIRERASoapXmlDocTransport.asmx", "SOAP"))
                                         ContextManager.getContextManager().RemoveContext(Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                     End Sub).Wait()
            ' The captured trace is polled every 100 ms for up to 20 seconds, because the failure
            ' is published at some later moment. The loop stops as soon as the text appears, and
            ' the assert after it turns a timeout into a test failure.
            Dim dtEnd As Date = Now.AddSeconds(20)
            Do Until oTrace.Text.ToString.Contains("Exception published: System.Net.WebException") OrElse Now > dtEnd
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("Exception published: System.Net.WebException", oTrace.Text.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub SoapRefusesAnAttachmentPathLeavingTheReceiveFolder()
        Dim sFile As String = Path.GetTempFileName()
        Dim oEnv As Envelope = Request(m_sUrl & "BRIRERASoapXmlDocTransport.asmx", "SOAP")
        ' The name climbs four folders with "../", so resolved against the receive folder it
        ' points outside it. The server must refuse it with the quoted message instead of writing
        ' the file.
        oEnv.AddAttachment("../../../../escape.bin", sFile, 0, "binary")
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New Sender().ProcessMsgSync(oEnv))
        Assert.Contains("must lie within the attachments receive folder", ex.Message)
    End Sub

    ' The queue jobs run in a domain of their own: unloading it ends the RabbitMQ connection threads.
    ' This one is configured for the MSMQ transport.
    <Fact>
    Public Sub QueueSenderAcksAQueuedEnvelopeAndNacksAMissingQueue()
        Dim sConfig As String = File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        ' The sConfig argument replaces the whole .config, here this domain's own text with the
        ' HTTP transport switched to MSMQ. The job returns True only if it runs to its end, and a
        ' failed assert inside the other domain comes back as an exception from this call.
        Assert.True(Host.RunWithAppSettings("", AddressOf QueueSenderJob, sConfig.Replace("""Transport"" value=""HTTP""", """Transport"" value=""MSMQ""")))
    End Sub

    ''' <summary>
    ''' This must be Public Shared because Runner finds it by type name and method name and invokes
    ''' it with no instance and no arguments.
    ''' </summary>
    Public Shared Function QueueSenderJob() As Boolean
        Dim sQueue As String = NewQueue()
        Dim oEnv As Envelope = Request("MSMQ:" & sQueue)
        ' A queued send replies with a Handshake document, not a server reply. A Succeeded ack
        ' plus the message found in the queue shows that the envelope was written.
        Dim oAck = CType(New Sender().ProcessMsgSync(oEnv).GetDocumentAsObject(GetType(Handshake.Handshake)), Handshake.Handshake)
        Assert.Equal(Handshake.Value.Succeeded, oAck.Ack.Details.Value)
        ' GetNextMsgFromQueue removes the message, so the queue is empty again before the next
        ' send.
        Assert.Contains(oEnv.MessageID, New Messaging().GetNextMsgFromQueue(sQueue))

        ' A queue path has no type of its own, so the configured transport carries it.
        Dim oUntyped As Envelope = Request(sQueue)
        oAck = CType(New Sender().ProcessMsgSync(oUntyped).GetDocumentAsObject(GetType(Handshake.Handshake)), Handshake.Handshake)
        Assert.Equal(Handshake.Value.Succeeded, oAck.Ack.Details.Value)
        Assert.Contains(oUntyped.MessageID, New Messaging().GetNextMsgFromQueue(sQueue))

        ' A queue that no test creates gives a Failed nack whose description says that the queue
        ' does not exist, rather than throwing.
        Dim oNack = CType(New Sender().ProcessMsgSync(Request("MSMQ:.\private$\brirera_missing")).GetDocumentAsObject(GetType(Handshake.Handshake)), Handshake.Handshake)
        Assert.Equal(Handshake.Value.Failed, oNack.Nack.Details.Value)
        Assert.Contains("does not exist", oNack.Nack.Details.Description)

        ' OverrideQPathName sends to sQueue whatever the envelope's ToAddress says, and the HTTP
        ' address still appears in the queued message text.
        Dim oSender As New MSMQSender With {.OverrideQPathName = sQueue}
        oSender.ProcessMsgSync(Request("HTTP:elsewhere"))
        Assert.Contains("elsewhere", New Messaging().GetNextMsgFromQueue(sQueue))
        Return True
    End Function

    <Fact>
    Public Sub MessagingAddsPeeksAndTakesMessages()
        ' This job runs in its own domain for the same reason as the queue sender job.
        Assert.True(Host.RunWithAppSettings("", AddressOf MessagingJob))
    End Sub

    Public Shared Function MessagingJob() As Boolean
        Dim sQueue As String = NewQueue()
        Dim oMessaging As New Messaging
        ' The object returned by AddMsgToQueue is closed at once, while the LeaveOpen variant
        ' keeps its queue open for later calls.
        oMessaging.AddMsgToQueue(sQueue, "first").Close()
        oMessaging.AddMsgToQueueQLeaveOpen(sQueue, "second")
        ' Although another path is given, the test expects "third" to land in sQueue, the queue
        ' left open by the previous call.
        oMessaging.AddMsgToQueueQLeaveOpen(".\private$\ignored", "third")
        ' Peek leaves the message in place, so the Get after it still returns "first", and
        ' messages come out in the order they were added.
        Assert.Contains("first", oMessaging.PeekNextMsgFromQueue(sQueue))
        Assert.Equal("first", oMessaging.GetNextMsgFromQueue(sQueue))
        Assert.Equal("second", oMessaging.GetNextMsgFromQueue(sQueue))
        Assert.Equal("third", oMessaging.GetNextMsgFromQueue(sQueue))

        ' For a missing queue, peek and get both return Nothing, while adding to it throws.
        Assert.Null(oMessaging.PeekNextMsgFromQueue(".\private$\brirera_missing"))
        Assert.Null(oMessaging.GetNextMsgFromQueue(".\private$\brirera_missing"))
        Assert.ThrowsAny(Of Exception)(Function() oMessaging.AddMsgToQueue(".\private$\brirera_missing", "x"))
        Return True
    End Function

    <Fact>
    Public Sub SenderRoutesByOverridesConstructorAndSettings()
        Dim oEnv As Envelope = Request("MSMQ:.\private$\brirera_missing")
        ' The address names MSMQ and a missing queue, but these BRIRERACore custom parameters
        ' override the transport and the URL, so the message goes over HTTP to the server.
        oEnv.SetCustomParam("BRIRERACore", "OverrideTransportType", "HTTP")
        oEnv.SetCustomParam("BRIRERACore", "OverrideDestinationServerURL", m_sUrl)
        Assert.Equal("CIMRetrieveLogsRQ", New Sender().ProcessMsgSync(oEnv).MessageType)
        ' After the send, the Flag custom parameter reads empty while InternalMessageID is kept.
        Assert.Equal("", oEnv.GetCustomParam("Flag"))
        Assert.Equal("internal-1", oEnv.InternalMessageID)

        Dim oByConstructor As Envelope = Request("MSMQ:.\private$\brirera_missing")
        ' Constructor arguments override the envelope's MSMQ address in the same way.
        Assert.Equal("CIMRetrieveLogsRQ", New Sender(m_sUrl, "HTTP").ProcessMsgSync(oByConstructor).MessageType)

        Dim oBySettings As Envelope = Request("")
        Assert.Equal("CIMRetrieveLogsRQ", New Sender().ProcessMsgSync(oBySettings).MessageType)
        ' An empty ToAddress falls back to the configured destination, which is written back into
        ' the envelope.
        Assert.Equal(m_sUrl, oBySettings.ToAddress)

        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New Sender("x", "PIGEON").ProcessMsgSync(Request("")))
        ' An unknown transport type fails with this exact message.
        Assert.Equal("No send transport adaptor available for PIGEON", ex.Message)
    End Sub

    <Fact>
    Public Sub ProxySettingsAreApplied()
        ' The proxy keys are added only to the child domain's appSettings, so the other tests keep
        ' running without a proxy.
        Assert.True(Host.RunWithAppSettings("<add key=""BRIRERA.ProxyServer.Enabled"" value=""1"" /><add key=""BRIRERA.ProxyServer.IPAddress"" value=""proxy.test"" /><add key=""BRIRERA.ProxyServer.Port"" value=""3128"" /><add key=""BRIRERA.ProxyServer.Username"" value=""u"" /><add key=""BRIRERA.ProxyServer.Password"" value=""p"" />", AddressOf ProxyIsSet))
    End Sub

    Public Shared Function ProxyIsSet() As Boolean
        Dim oProxy As Net.IWebProxy = Nothing
        ' oProxy starts as Nothing and is filled by the call, so the parameter is passed by
        ' reference.
        Call New ProxyAwareSender().SetProxyServerSettings(oProxy)
        Dim oWebProxy = CType(oProxy, Net.WebProxy)
        Return oWebProxy.Address.ToString = "http://proxy.test:3128/" AndAlso CType(oWebProxy.Credentials, Net.NetworkCredential).UserName = "u" AndAlso oWebProxy.BypassProxyOnLocal
    End Function
End Class

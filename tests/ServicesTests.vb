Imports System.IO
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Services.Client
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope

''' <summary>
''' Every test starts with Host.Start. getContextManager hands out one shared manager, so any
''' context created here lasts for the life of the domain unless it is removed.
''' </summary>
Public Class ServicesTests
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub ConfigurationSectionIsReadAndWrittenBack()
        ' The BRIRERA.Core.Services section is read through the Configuration Management block,
        ' and the client context manager named there is the type that getContextManager builds.
        Dim oCfg = CType(Microsoft.ApplicationBlocks.ConfigurationManagement.ConfigurationManager.Read("BRIRERA.Core.Services"), CustomConfigurationData)
        Assert.Equal("BRIRERA.Core.Services.Client.ClientContextManager", oCfg.ContextManager.ClientContextManagerObjectImplementation.ObjectName)
        ' Serialize turns the data back into XML whose root is named after the class and which
        ' keeps the assembly path.
        Dim oNode As Xml.XmlNode = New CustomSectionHandler().Serialize(oCfg)
        Assert.Equal("CustomConfigurationData", oNode.Name)
        Assert.Contains("<AssemblyPath>BRIRERA.Core.Services.Client.dll</AssemblyPath>", oNode.OuterXml)
    End Sub

    <Fact>
    Public Sub MissingSectionIsReported()
        ' The whole config is replaced by one with only an empty appSettings, so the services
        ' section is missing. The error raised inside the child domain arrives as the inner
        ' exception of what the call throws.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Host.RunWithAppSettings("", AddressOf CreateContextManager, "<configuration><appSettings /></configuration>"))
        Assert.Equal("no config on provider.", ex.InnerException.Message)
    End Sub

    ''' <summary>
    ''' This must be Public Shared so that Runner can invoke it by name with no instance.
    ''' </summary>
    Public Shared Function CreateContextManager() As Boolean
        Return ContextManager.getContextManager() IsNot Nothing
    End Function

    <Fact>
    Public Sub ConfiguredClientContextManagerKeepsContexts()
        Dim oManager = CType(ContextManager.getContextManager(), ClientContextManager)
        ' Repeated calls return the same manager instance.
        Assert.Same(oManager, ContextManager.getContextManager())

        ' GetContext creates a ClientContext whose message ID is the given key. Afterwards,
        ' GetExistingContext with no key, with or without True, returns that same context on this
        ' thread.
        Dim oContext As BaseContext = oManager.GetContext("m-ctx")
        Assert.IsType(Of ClientContext)(oContext)
        Assert.Equal("m-ctx", oContext.m_sMessageID)
        Assert.Same(oContext, oManager.GetExistingContext())
        Assert.Same(oContext, oManager.GetExistingContext(True))

        Dim oOther As New ClientContext
        ' SetContext stores a context under an explicit key.
        oManager.SetContext("k1", oOther)
        Assert.Same(oOther, oManager.GetExistingContext("k1"))
        oManager.RemoveContext("k1")
        ' After the removal, asking for the key does not return Nothing; it builds a new context
        ' whose message ID is the key.
        Dim oNew As BaseContext = oManager.GetExistingContext("k1")
        Assert.NotSame(oOther, oNew)
        Assert.Equal("k1", oNew.m_sMessageID)
        ' The final removal leaves the shared manager with no leftover context for later tests.
        oManager.RemoveContext("k1")
    End Sub

    <Fact>
    Public Sub RequestContextCarriesTheEnvelopeMessageID()
        Dim oManager = CType(ContextManager.getContextManager(), ClientContextManager)
        Dim oEnv As New Envelope
        oEnv.MessageID = "req-1"
        ' The envelope, XML string and stream overloads each take the context's message ID from
        ' the envelope's MessageID.
        Assert.Equal("req-1", oManager.GetContextForRequest(oEnv).m_sMessageID)
        oEnv.MessageID = "req-2"
        Assert.Equal("req-2", oManager.GetContextForRequest(oEnv.ToXML()).m_sMessageID)
        oEnv.MessageID = "req-3"
        Assert.Equal("req-3", oManager.GetContextForRequest(oEnv.ToStream()).m_sMessageID)
    End Sub

    <Fact>
    Public Sub LoggerWritesThroughTheClientLogManager()
        Using oTrace As New TraceCapture
            Logger.LogMsg(LogDefs.eLogLevel.eLOG_INFO, "hello log")
            Logger.StartMethod()
            Logger.EndMethod()
            Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "bad thing", "", "<x/>")
            Dim sLog As String = oTrace.Text.ToString
            Assert.Contains("<LogText>hello log</LogText>", sLog)
            Assert.Contains("<LogText>StartMethod</LogText>", sLog)
            Assert.Contains("<LogText>EndMethod</LogText>", sLog)
            ' Newlines are turned into spaces so that ".*" can span lines. LogError writes its XML
            ' and then a method line naming LogError.
            Assert.Matches("<LogText>bad thing</LogText>.*<LogXml><x/>Method: .*LogError", sLog.Replace(vbCrLf, " ").Replace(vbLf, " "))
            ' LogError only logs, and it does not publish an exception.
            Assert.DoesNotContain("Exception published", sLog)
        End Using
        ' The global mask is taken from the BRIRERA.ClientLogLevel setting.
        Assert.Equal(CLng(Configuration.ConfigurationManager.AppSettings("BRIRERA.ClientLogLevel")), LogManager.sm_lGlobalLogMask)
        ' The first six characters of MONO_EVENTLOG_TYPE are a type prefix, and the rest is the
        ' folder in which logged events must have left files.
        Assert.NotEmpty(Directory.GetFiles(Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE").Substring(6), "*", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub LogMaskFiltersLevels()
        ' The mask is static and shared by every test, so it is saved here and restored in
        ' Finally.
        Dim lMask As Long = LogManager.sm_lGlobalLogMask
        Logger.ShouldLog(LogDefs.eLogLevel.eLOG_INFO)
        ' The levels are bit flags, so ERROR Or WARNING lets warnings through and blocks info.
        LogManager.sm_lGlobalLogMask = LogDefs.eLogLevel.eLOG_ERROR Or LogDefs.eLogLevel.eLOG_WARNING
        Try
            Using oTrace As New TraceCapture
                Assert.False(Logger.ShouldLog(LogDefs.eLogLevel.eLOG_INFO))
                Assert.True(Logger.ShouldLog(LogDefs.eLogLevel.eLOG_WARNING))
                Logger.LogMsg(LogDefs.eLogLevel.eLOG_INFO, "filtered out")
                Logger.LogMsg(LogDefs.eLogLevel.eLOG_WARNING, "let through")
                Assert.DoesNotContain("filtered out", oTrace.Text.ToString)
                Assert.Contains("let through", oTrace.Text.ToString)
            End Using
            ' A mask of zero blocks every level, even FATAL.
            LogManager.sm_lGlobalLogMask = 0
            Assert.False(Logger.ShouldLog(LogDefs.eLogLevel.eLOG_FATAL))
        Finally
            LogManager.sm_lGlobalLogMask = lMask
        End Try
    End Sub

    <Fact>
    Public Sub StackTraceNamesTheCallers()
        ' GetStackTrace(False) names each frame as Class::Method, and the test's own frame must
        ' appear.
        Assert.Contains("ServicesTests::StackTraceNamesTheCallers", Logger.GetStackTrace(False))
    End Sub

    <Fact>
    Public Sub ClassFactoryCreatesByNameFileAndBaseFolder()
        ' Three forms are tested: a name alone, a name with a full file path, and a file name with
        ' True, which is resolved against the base folder.
        Assert.IsType(Of Text.StringBuilder)(BRIRERAClassFactory.CreateObjectByStringName("System.Text.StringBuilder"))
        Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIRERA.Core.Util.dll")
        Assert.Equal("BRIRERA.Core.Util.Timer", BRIRERAClassFactory.CreateObjectByStringName("BRIRERA.Core.Util.Timer", sFile).GetType.FullName)
        Assert.Equal("BRIRERA.Core.Util.Timer", BRIRERAClassFactory.CreateObjectByStringName("BRIRERA.Core.Util.Timer", "BRIRERA.Core.Util.dll", True).GetType.FullName)
    End Sub

    <Fact>
    Public Sub ClassFactoryPublishesAndRethrowsAnUnknownName()
        Using oTrace As New TraceCapture
            ' An unknown name is first published to the trace and then rethrown to the caller.
            Assert.ThrowsAny(Of Exception)(Function() BRIRERAClassFactory.CreateObjectByStringName("No.Such.Type"))
            Assert.Contains("Exception published", oTrace.Text.ToString)
        End Using
    End Sub
End Class

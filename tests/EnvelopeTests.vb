Imports System.IO
Imports System.Xml
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Core.XMLSchemaClasses.ErrorXML

Public Class EnvelopeTests
    ''' <summary>
    ''' Each Theory runs once for each provider named by these constants and expects Envelope to
    ''' give the same public results whichever provider backs it.
    ''' </summary>
    Public Const BRIRERAType As String = "BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.BRIRERAEnvelopeProvider"
    Public Const SYTATIAType As String = "BRIRERA.Core.XMLSchemaClasses.SYTATIAEnvelope.SYTATIAEnvelope"

    ''' <summary>
    ''' xUnit creates one instance per test, so Host.Start runs before each test.
    ''' </summary>
    Public Sub New()
        Host.Start()
    End Sub

    ''' <summary>
    ''' Adds one error entry when bError is set and otherwise one warning entry; the status tests
    ''' rely on this to get eErrors or eWarnings. oEntry is built in both cases but is added only
    ''' for an error.
    ''' </summary>
    Public Shared Function ErrorDocument(ByVal bError As Boolean) As InlineDocument
        Dim oError As New BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML
        Dim oEntry As New ErrorEntry With {.Code = "E1", .Description = "went wrong", .Source = "test"}
        If bError Then oError.ErrorEntry.Add(oEntry) Else oError.WarningEntry.Add(New WarningEntry With {.Code = "W1"})
        Return New InlineDocument(oError)
    End Function

    ''' <summary>
    ''' Fills everything the read-back tests check: two custom params (one with a sub key), three
    ''' documents (a typed request, raw XML and a handshake) and one attachment at index 0. Tests
    ''' elsewhere count on exactly three documents and on the request's type name as MessageType.
    ''' </summary>
    Private Shared Function BuildEnvelope(ByVal sType As String) As Envelope
        Dim oEnv As New Envelope(sType, 0)
        oEnv.ToAddress = "HTTP:http://server/in"
        oEnv.FromAddress = "APP:client"
        oEnv.MessageID = "m-1"
        oEnv.InternalMessageID = "i-1"
        oEnv.Context = "ctx"
        oEnv.SetCustomParam("Flag", "on")
        oEnv.SetCustomParam("Billing", "Code", "42")
        Dim oRQ As New Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ With {.MessageID = "m-1", .Host = {"h1", "h2"}}
        oEnv.AddDocument(New InlineDocument(oRQ))
        oEnv.AddDocument(New InlineDocument("<note xmlns=""urn:test""><text>hi</text></note>"))
        oEnv.AddDocument(New InlineDocument(New Handshake.Handshake With {.Ack = New Handshake.Ack}))
        oEnv.AddAttachment("report", "/tmp/report.bin", 0, "binary")
        Return oEnv
    End Function

    <Theory, InlineData(BRIRERAType), InlineData(SYTATIAType)>
    Public Sub BuiltEnvelopeReadsBackFromStringDocumentAndStream(ByVal sType As String)
        Dim oEnv As Envelope = BuildEnvelope(sType)
        Dim oFromStream As New Envelope
        ' FromStream fills an existing envelope, so an empty one is made first. The loop then
        ' expects string, XmlDocument and stream reads of the same XML to give identical fields.
        oFromStream.FromStream(oEnv.ToStream())
        For Each oRead As Envelope In {New Envelope(oEnv.ToXML()), New Envelope(oEnv.ToXMLDocument()), oFromStream}
            Assert.Equal(sType, oRead.GetInternalEnvelope.GetType.FullName)
            Assert.Equal("m-1", oRead.MessageID)
            Assert.Equal("i-1", oRead.InternalMessageID)
            Assert.Equal("HTTP:http://server/in", oRead.ToAddress)
            Assert.Equal("HTTP", oRead.ToAddressType)
            Assert.Equal("APP:client", oRead.FromAddress)
            Assert.Equal("on", oRead.GetCustomParam("Flag"))
            Assert.Equal("42", oRead.GetCustomParam("Billing", "Code"))
            Assert.Equal(3L, oRead.DocumentCount)
            Assert.Equal("CIMRetrieveLogsRQ", oRead.MessageType)
            Assert.Equal("/tmp/report.bin", oRead.GetAttachment(0).filename)
            Assert.True(oRead.AttachmentsExist)
        Next
        ' Context is only expected to contain "ctx", not to equal it.
        Assert.Contains("ctx", New Envelope(oEnv.ToXML()).Context)
        oEnv.ToAddress = "inbox"
        oEnv.FromAddress = "outbox"
        Assert.Equal("", oEnv.ToAddressType)
        Assert.Equal("", oEnv.FromAddressType)
        Assert.Equal(oEnv.ToXML(), oEnv.ToString())
        ' Pretty formatting is expected to indent nested elements by two spaces after a line feed.
        Assert.Contains(vbLf & "  ", oEnv.PrettyFormatXML(oEnv.ToXML()))
    End Sub

    <Theory, InlineData(BRIRERAType), InlineData(SYTATIAType)>
    Public Sub DocumentsAreFoundByIndexNameAndType(ByVal sType As String)
        ' The envelope is read back from XML and a second note is added, giving four documents: 0
        ' request, 1 note "hi", 2 handshake, 3 note "second".
        Dim oEnv As New Envelope(BuildEnvelope(sType).ToXML())
        oEnv.AddDocument(New InlineDocument("<note xmlns=""urn:test""><text>second</text></note>"))
        Assert.Equal("note", oEnv.GetDocument(1).GetAsXMLDocument.DocumentElement.LocalName)
        ' The index given with a name counts only documents of that name: "note" 0 is "hi" and
        ' "note" 1 is "second". Passing -1 as a third argument is expected to give the same
        ' result.
        Assert.Contains("second", oEnv.GetDocument("note", 1).GetAsString)
        Assert.Contains("second", oEnv.GetDocument("note", 1, -1).GetAsString)
        Assert.Contains(">hi<", oEnv.GetDocument("note").GetAsString)
        Dim oAck = CType(oEnv.GetDocumentAsObject(GetType(Handshake.Handshake)), Handshake.Handshake)
        ' The Ack set through the Ack property in BuildEnvelope reads back through the __Ack
        ' member.
        Assert.NotNull(oAck.__Ack)
        Dim oRQ = CType(oEnv.GetDocumentAsObject(GetType(Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ), 0), Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ)
        Assert.Equal({"h1", "h2"}, oRQ.Host)
        Dim oDocs As IList(Of IInlineDocument) = oEnv.GetDocuments()
        Assert.Equal(4, oDocs.Count)
        Assert.Contains("second", oDocs(3).GetAsString)
    End Sub

    <Theory, InlineData(BRIRERAType), InlineData(SYTATIAType)>
    Public Sub StatusComesFromErrorXMLDocuments(ByVal sType As String)
        Dim oEnv As Envelope = BuildEnvelope(sType)
        ' With no ErrorXML document, the status is success. A warning-only ErrorXML document makes
        ' IsWarning true and leaves IsError false.
        Assert.Equal(eEnvelopeStatus.eSuccess, oEnv.GetMsgStatus)
        oEnv.AddDocument(ErrorDocument(False))
        Assert.True(oEnv.IsWarning)
        Assert.False(oEnv.IsError)
        Dim oErr As Envelope = BuildEnvelope(sType)
        oErr.AddDocument(ErrorDocument(True))
        Dim sXML As String = oErr.ToXML
        Assert.Equal(eEnvelopeStatus.eErrors, New Envelope(sXML).GetMsgStatus)
        ' IsError(xml) and GetMsgStatus(xml) judge the XML they are given, not the envelope they
        ' are called on. The warning-only oEnv reports an error for oErr's XML, and the erroring
        ' oErr reports warnings for oEnv's XML.
        Assert.True(oEnv.IsError(sXML))
        Assert.Equal(eEnvelopeStatus.eWarnings, oErr.GetMsgStatus(oEnv.ToXML))
    End Sub

    <Theory, InlineData(BRIRERAType), InlineData(SYTATIAType)>
    Public Sub ResponseSwapsAddressesAndDropsDocuments(ByVal sType As String)
        Dim oEnv As Envelope = BuildEnvelope(sType)
        ' CreateResponse is expected to swap To and From, keep MessageID, and carry no documents
        ' or attachments, even after a round trip through XML.
        Dim oRes As IEnvelope = oEnv.CreateResponse()
        Assert.Equal("APP:client", oRes.ToAddress)
        Assert.Equal("HTTP:http://server/in", oRes.FromAddress)
        Assert.Equal("m-1", oRes.MessageID)
        Assert.Equal(0L, oRes.DocumentCount)
        Assert.Equal(0L, New Envelope(oRes.XML).DocumentCount)
        Assert.False(oRes.AttachmentsExist)

        ' The clone keeps all three documents, and swapping the clone's addresses must leave the
        ' original's ToAddress unchanged.
        Dim oClone = CType(oEnv.Clone, Envelope)
        Assert.Equal(3L, oClone.DocumentCount)
        oClone.SwapToAndFromAddresses()
        Assert.Equal("APP:client", oClone.ToAddress)
        Assert.Equal("HTTP:http://server/in", oEnv.ToAddress)
    End Sub

    <Theory, InlineData(BRIRERAType), InlineData(SYTATIAType)>
    Public Sub CustomParamsAreReplacedAndCleared(ByVal sType As String)
        Dim oEnv As Envelope = BuildEnvelope(sType)
        ' Setting an existing custom param again replaces its value; the read-back sees "off" and
        ' "43", not the values from BuildEnvelope.
        oEnv.SetCustomParam("Flag", "off")
        oEnv.SetCustomParam("Billing", "Code", "43")
        oEnv.ToAddressType = "FTP"
        oEnv.FromAddressType = "FILE"
        Dim oRead As New Envelope(oEnv.ToXML())
        Assert.Equal("off", oRead.GetCustomParam("Flag"))
        Assert.Equal("43", oRead.GetCustomParam("Billing", "Code"))
        ' The address types set directly above swap along with the addresses.
        oRead.SwapToAndFromAddresses()
        Assert.Equal("FILE", oRead.ToAddressType)
        Assert.Equal("FTP", oRead.FromAddressType)
        ' After clearing, a missing param reads as an empty string and its name no longer appears
        ' anywhere in the XML.
        oRead.ClearCustomParams()
        Assert.Equal("", oRead.GetCustomParam("Flag"))
        Assert.DoesNotContain("Flag", oRead.ToXML())
    End Sub

    <Fact>
    Public Sub DocumentSectionIsCopiedIntoTheTarget()
        Dim oEnv As New Envelope(SYTATIAType, 0)
        Dim oTarget As Object = New Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ
        ' CopyDocumentSection is expected to return True and to copy the source's Host values into
        ' the separate target object.
        Assert.True(oEnv.CopyDocumentSection(New Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ With {.Host = {"h1"}}, GetType(Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ), oTarget, GetType(Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ)))
        Assert.Equal({"h1"}, CType(oTarget, Management.CIMRetrieveLogsRQ.CIMRetrieveLogsRQ).Host)
    End Sub

    <Fact>
    Public Sub IndexedCollectionsReplaceTheirItems()
        ' Each collection is held as Object, so Add, Count and the indexer are late-bound calls
        ' that need no shared interface. The item type is read from the Item property by
        ' reflection, so one loop covers all five collections.
        For Each oList As Object In {New Management.CIMRetrieveLogsRS.LogEntryCol, New ErrorEntryCol, New WarningEntryCol, New documentCol, New SYTATIAEnvelope.documentCol}
            Dim tItem As Type = oList.GetType.GetProperty("Item").PropertyType
            Dim oNew As Object = Activator.CreateInstance(tItem)
            oList.Add(Activator.CreateInstance(tItem))
            oList.Add(Activator.CreateInstance(tItem))
            ' Assigning through the indexer must replace the item at that index, so two items stay
            ' two.
            oList(0) = oNew
            Assert.Equal(2, oList.Count)
            Assert.Same(oNew, oList(0))
        Next
    End Sub

    <Fact>
    Public Sub MissingDocumentIsReportedByType()
        Dim oEnv As New Envelope(BRIRERAType, 0)
        ' An envelope with no documents throws when asked for an absent type, and the message ends
        ' with "details:" followed by the type's full name.
        Dim ex = Assert.Throws(Of Exception)(Function() oEnv.GetDocumentAsObject(GetType(Handshake.Handshake)))
        Assert.EndsWith("details:" & GetType(Handshake.Handshake).FullName, ex.Message)
    End Sub

    <Fact>
    Public Sub UnreadableXmlIsRejected()
        ' A root element that no registered provider recognises is rejected in the constructor
        ' with this message.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New Envelope("<other xmlns=""urn:x""/>"))
        Assert.StartsWith("None of the registered Envelopes Handlers can read this envelope", ex.Message)
    End Sub

    <Fact>
    Public Sub DocumentAddedAtAnIndexIsCounted()
        Dim oEnv As Envelope = BuildEnvelope(BRIRERAType)
        Assert.Equal(1L, oEnv.AddDocument(New InlineDocument("<first xmlns=""urn:test""/>"), 1))
        Assert.Equal(4L, oEnv.DocumentCount)
        Assert.Equal("first", oEnv.GetDocument(1).GetAsXMLDocument.DocumentElement.LocalName)
        Assert.Equal("note", oEnv.GetDocument(2).GetAsXMLDocument.DocumentElement.LocalName)
    End Sub

    <Fact>
    Public Sub XsdRejectsAnEnvelopeWithoutBody()
        Dim sXML As String = "<BRIRERAEnvelope xmlns=""urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3""><header /></BRIRERAEnvelope>"
        ' An envelope with a header but no body fails schema validation on read, while a full
        ' built envelope validates against the provider XSD in the output directory.
        Assert.Throws(Of BRIRERA.Core.Util.ESBXSDException)(Function() New Envelope(sXML))
        Dim sXSD As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIRERAEnvelopeProvider.xsd")
        Assert.True(New XMLUtil().ValidateXMLAgainstXSD(sXSD, BuildEnvelope(BRIRERAType).ToXML))
        ' With IgnoreInputSchemaValidationErrors set to "1", validating the body-less XML is
        ' expected to return True; ValidateWithoutBody is the callback run under that setting.
        Assert.True(Host.RunWithAppSettings("<add key=""BRIRERA.e4Envelope.IgnoreInputSchemaValidationErrors"" value=""1"" />", AddressOf ValidateWithoutBody))
    End Sub

    Public Shared Function ValidateWithoutBody() As Boolean
        Dim sXSD As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIRERAEnvelopeProvider.xsd")
        Return New XMLUtil().ValidateXMLAgainstXSD(sXSD, "<BRIRERAEnvelope xmlns=""urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3""><header /></BRIRERAEnvelope>")
    End Function

    <Fact>
    Public Sub XMLUtilSerializesAndFormats()
        Dim oUtil As New XMLUtil
        ' A Serialize and DeSerialize round trip keeps Code. GetXMLAsString includes an XML
        ' declaration, and PrettyFormatXML breaks lines with Environment.NewLine and indents by
        ' two spaces.
        Dim sXML As String = oUtil.Serialize(New ErrorEntry With {.Code = "E9"})
        Assert.Equal("E9", CType(oUtil.DeSerialize(sXML, GetType(ErrorEntry)), ErrorEntry).Code)
        Dim oDoc As New XmlDocument
        oDoc.LoadXml("<a><b>x</b></a>")
        Assert.EndsWith("?><a><b>x</b></a>", oUtil.GetXMLAsString(oDoc))
        Assert.EndsWith("<a>" & Environment.NewLine & "  <b>x</b>" & Environment.NewLine & "</a>", oUtil.PrettyFormatXML("<a><b>x</b></a>"))
    End Sub

    <Fact>
    Public Sub InlineDocumentTakesEveryForm()
        Dim sXML As String = "<n xmlns=""urn:t"">v</n>"
        Dim oDoc As New XmlDocument
        oDoc.LoadXml(sXML)
        ' Five input forms (document, element, node, string and stream) must each give the same
        ' declared XML string. The stream form is checked only by its ending, and ToString must
        ' equal GetAsString.
        Dim oForms As New List(Of InlineDocument) From {
            New InlineDocument(oDoc), New InlineDocument(oDoc.DocumentElement), New InlineDocument(CType(oDoc.DocumentElement, XmlNode)),
            New InlineDocument(sXML), New InlineDocument(New MemoryStream(Text.Encoding.UTF8.GetBytes(sXML)))}
        For Each oInline As InlineDocument In oForms
            Assert.EndsWith("?>" & sXML, oInline.GetAsString)
            Assert.EndsWith(sXML, New StreamReader(oInline.GetAsStream).ReadToEnd)
            Assert.Equal(oInline.GetAsString, oInline.ToString)
        Next
        ' The object form is serialized on the way in and deserialized back to an ErrorEntry by
        ' GetAsObject.
        Dim oEntry = CType(New InlineDocument(New ErrorEntry With {.Code = "C"}).GetAsObject(GetType(ErrorEntry)), ErrorEntry)
        Assert.Equal("C", oEntry.Code)

        ' Copies are taken when asked for, and a later load never writes into the caller's document.
        Dim oCopy As New InlineDocument(oDoc, True)
        oCopy.GetAsXMLDocument(True).DocumentElement.InnerText = "changed"
        oDoc.DocumentElement.InnerText = "w"
        ' Neither the edit through GetAsXMLDocument(True) nor the change to oDoc reaches oCopy:
        ' its string still ends with the original v text.
        Assert.EndsWith(sXML, oCopy.GetAsString)
        Call New InlineDocument(oDoc).SetDocument(oCopy.GetAsXMLDocument.DocumentElement)
        Call New InlineDocument(oDoc).SetDocument(New MemoryStream(Text.Encoding.UTF8.GetBytes(sXML)))
        ' oDoc still reads "w" after both SetDocument calls through wrappers of it, one given
        ' another document's element and one given a stream.
        Assert.Equal("w", oDoc.DocumentElement.InnerText)
    End Sub
End Class

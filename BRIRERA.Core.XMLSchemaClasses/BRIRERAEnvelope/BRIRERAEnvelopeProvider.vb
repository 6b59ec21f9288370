' Wraps an envelope made of a header (service, delivery addresses, system details, manifest and
' custom parameters) and a body of XML documents, and maps the EnvelopeBase properties onto those
' header fields. The whole object is turned into XML by ToXML and rebuilt by FromXML, which adds
' each body element as a document and then takes the header from a second deserialization of the
' same text. The counter m_lNumDocs, the body list documentBody and the manifest document list are
' kept in step by AddDocumentInternal and checked against each other by GetDocumentInternal, so
' all three must change together. Clone and CreateResponse copy an envelope by a ToXML and FromXML
' round trip. GetMsgStatus looks for manifest entries named ErrorXML to work out the error state.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports BRIRERA.Core.Util
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Environment
Imports BRIRERA.Utilities.XMLUtil
Imports BRIRERA.Core.XMLUtil.XMLUtil
Imports BRIRERA.Core.Interfaces.Logging.LogDefs
Imports BRIRERA.Core.Interfaces.Envelope
Imports System.Configuration
Imports BRIRERA.Core
Imports Wintellect.PowerCollections

Imports Microsoft.ApplicationBlocks.ExceptionManagement


Namespace BRIRERAEnvelope

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlRootAttribute("BRIRERAEnvelope", [Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False),  _
     System.Xml.Serialization.XmlTypeAttribute("BRIRERAEnvelope", [Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3")>  _
    Partial Public Class BRIRERAEnvelopeProvider
        Inherits EnvelopeBase

        ''' <summary>
        ''' The shared name set here is returned by GetEnvelopeType when no XML is given, and
        ''' CreateResponse uses it as the default envelope type of the response.
        ''' </summary>
        Shared Sub New()
            m_csEnvelopeName = "BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.BRIRERAEnvelopeProvider"
        End Sub

        ''' <summary>
        ''' A new envelope starts with no documents and an empty body, and its header is given this
        ''' instance as its parent.
        ''' </summary>
        Public Sub New()
            m_lNumDocs = 0
            Me.body = New body()
            Me.header = New header(Me)
        End Sub

        ''' <summary>
        ''' The name is read from the root element of the first body document and trimmed. With no
        ''' documents it gives an empty string instead of calling GetDocument, which would fail on
        ''' index 0.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides ReadOnly Property XMLSchemaName() As String
            Get
                '' Check to ensure at least one document is present
                If m_lNumDocs <= 0 Then
                    Return ""
                Else
                    '' Only get document 0 if the count is greater that 0

                    '''' Here we have to de serialise the message so we can NOT use a referenced document.
                    '''' if we do then it changes the content in the actual envelope

                    Return Me.GetDocument(0, False).GetAsXMLDocument(False).DocumentElement.Name.Trim
                End If
            End Get
        End Property

        ''' <summary>
        ''' Maps onto header.service.name, and the setter trims the value.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property TransactionName() As String
            Get
                Return Me.header.service.name
            End Get
            Set(ByVal Value As String)
                Me.header.service.name = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property Context() As String
            Get
                ' The parts are joined with no separator except the two periods, and the result is
                ' then passed through TrimStr with a period. Example: SystemType "AB",
                ' SystemVersion "2", service context "ctx", TransactionName "Pay" and service
                ' version "1" give "AB2.ctx.Pay1" before TrimStr.
                Return (Trim(SystemType) & Trim(SystemVersion) & "." & Trim(header.service.context) & "." & Trim(TransactionName) & Trim(header.service.version)).TrimStr(".")
            End Get
            Set(ByVal Value As String)
                ' Only the service context part is stored, so reading Context afterwards gives the
                ' full joined string and not the value that was set.
                Me.header.service.context = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' A missing delivery or to node reads as an empty string. The setter creates those nodes
        ''' on demand, so setting an address also adds the nodes that hold it.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property ToAddress() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.to Is Nothing Then
                    Return ""
                Else
                    Return Me.header.delivery.to.address
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery()
                End If
                If Me.header.delivery.to Is Nothing Then
                    Me.header.delivery.to = New [to]()
                End If
                Me.header.delivery.to.address = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property ToAddressType() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.to Is Nothing Then
                    Return ""
                Else
                    ' In Visual Basic, comparing Nothing with "" gives True, so an addressType
                    ' that was never set also falls back to the prefix of the address.
                    If Me.header.delivery.to.addressType = "" Then
                        ' InStr returns 0 when there is no colon, and also when the address is
                        ' Nothing, so both cases give an empty type.
                        If InStr(Me.header.delivery.to.address, ":") = 0 Then
                            Return ""
                        Else
                            ' The address type defaults to the text before the first colon of the
                            ' address. Example: "mq:QUEUE1" gives "mq"; an address without a colon
                            ' has no type.
                            Return Me.header.delivery.to.address.Substring(0, Me.header.delivery.to.address.IndexOf(":"))
                        End If
                    Else
                        Return Me.header.delivery.to.addressType
                    End If
                End If
            End Get
            Set(ByVal Value As String)

                ' The setter builds any missing delivery and to nodes before storing the trimmed
                ' type. After that, the explicit type wins over the prefix of the address.
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery()
                End If
                If Me.header.delivery.to Is Nothing Then
                    Me.header.delivery.to = New [to]()
                End If
                Me.header.delivery.to.addressType = Trim(Value)

            End Set
        End Property

        ''' <summary>
        ''' Same pattern as ToAddress, but for the from node of the delivery section.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property FromAddress() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.from Is Nothing Then
                    Return ""
                Else
                    Return Me.header.delivery.from.address
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery
                End If
                If Me.header.delivery.from Is Nothing Then
                    Me.header.delivery.from = New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.from
                End If
                Me.header.delivery.from.address = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property FromAddressType() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.from Is Nothing Then
                    Return ""
                Else
                    ' An empty or unset addressType falls back to the text before the first colon.
                    ' For example, "tcp:host1" gives "tcp".
                    If Me.header.delivery.from.addressType = "" Then
                        If InStr(Me.header.delivery.from.address, ":") = 0 Then
                            Return ""
                        Else
                            Return Me.header.delivery.from.address.Substring(0, Me.header.delivery.from.address.IndexOf(":"))
                        End If
                    Else
                        Return Me.header.delivery.from.addressType
                    End If
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery
                End If
                If Me.header.delivery.from Is Nothing Then
                    Me.header.delivery.from = New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.from
                End If
                Me.header.delivery.from.addressType = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' The sender's message identifier, created on demand under delivery.message.
        ''' InternalMessageID uses the receiver identifier of the same node instead.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property MessageID() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.message Is Nothing Then
                    Return ""
                Else
                    Return Me.header.delivery.message.senderMessageID
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery()
                End If
                If Me.header.delivery.message Is Nothing Then
                    Me.header.delivery.message = New message()
                End If
                Me.header.delivery.message.senderMessageID = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' Environment and the three System properties below all read and write the first entry of
        ''' header.systems. Whichever setter runs first adds that single CSystem entry, and the
        ''' others then fill in its fields.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property Environment() As String
            Get
                If Me.header.systems.Count = 0 Then
                    Return ""
                Else
                    Return Me.header.systems.Item(0).environment
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.systems.Count = 0 Then
                    Me.header.systems.Add(New CSystem)
                End If
                Me.header.systems.Item(0).environment = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property SystemName() As String
            Get
                If Me.header.systems.Count = 0 Then
                    Return ""
                Else
                    Return Me.header.systems.Item(0).systemID
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.systems.Count = 0 Then
                    Me.header.systems.Add(New CSystem)
                End If
                Me.header.systems.Item(0).systemID = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property SystemType() As String
            Get
                If Me.header.systems.Count = 0 Then
                    Return ""
                Else
                    Return Me.header.systems.Item(0).systemType
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.systems.Count = 0 Then
                    Me.header.systems.Add(New CSystem)
                End If
                Me.header.systems.Item(0).systemType = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property SystemVersion() As String
            Get
                If Me.header.systems.Count = 0 Then
                    Return ""
                Else
                    Return Me.header.systems.Item(0).systemVersion
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.systems.Count = 0 Then
                    Me.header.systems.Add(New CSystem)
                End If
                Me.header.systems.Item(0).systemVersion = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other setters, this one stores the value without trimming it.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property CallSynchronizationType() As String
            Get
                If Me.header.delivery Is Nothing Then
                    Return ""
                End If
                If Me.header.delivery.callSynchronizationType Is Nothing Then
                    Return ""
                Else
                    Return Me.header.delivery.callSynchronizationType
                End If
            End Get
            Set(ByVal Value As String)
                If Me.header.delivery Is Nothing Then
                    Me.header.delivery = New delivery()
                End If
                Me.header.delivery.callSynchronizationType = Value
            End Set
        End Property

        ''' <summary>
        ''' A new XMLUtil is made for each call, and serialization is handed to it.
        ''' </summary>
        Public Overrides Function Serialize(ByVal oObjectToSerialize As Object) As String

            Dim util As New XMLUtil

            Return util.Serialize(oObjectToSerialize)

        End Function

        ''' <summary>
        ''' The caller supplies the target type, and XMLUtil builds an object of that type from the
        ''' string.
        ''' </summary>
        Public Overrides Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As System.Type) As Object

            Dim util As New XMLUtil

            Return util.DeSerialize(sXMLStringToDeSerialize, tType)

        End Function

        ''' <summary>
        ''' Overrides the EnvelopeBase ToXML() function, then performs the validation against the BRIRERAEnvelopeProvider.xsd when it is enabled in the configuration
        ''' </summary>
        Public Overrides Function ToXML() As String

            ' The whole provider is serialized, so the header and the body documents end up in a
            ' single string.
            Dim sXMLMessage As String = Me.Serialize(Me)


            Dim sErrorMessage As String
            ' A failed validation is only logged, and the XML is still returned. Validation runs
            ' only when the ValidationOnSerialize setting asks for it.
            If Not Me.ValidateXMLAgainstXSD(sXMLMessage, "ValidationOnSerialize", sErrorMessage) Then
                'the XML did not validate against the format
                Logger.LogError(eLogLevel.eLOG_ERROR, sErrorMessage, "", "")
            End If

            Return sXMLMessage
        End Function

        ''' <summary>
        ''' String conversion gives the full envelope XML, so every call serializes the object and
        ''' may also run validation.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.ToXML
        End Function

        Public Overrides Function ToXMLDocument() As System.Xml.XmlDocument
            '' This implementation should be virtual in each implemented class
            Dim oXmlDocument As New XmlDocument
            ' Built by parsing the ToXML string, so the XmlDocument returned is separate from this
            ' envelope's own documents.
            oXmlDocument.LoadXml(Me.ToXML)
            Return oXmlDocument

        End Function

        Public Overrides Sub FromXMLDocument(ByVal oXML As System.Xml.XmlDocument)

            ' The document's outer XML goes through the same parsing path as a string envelope.
            Me.FromXML(oXML.OuterXml)

        End Sub

        Public Overrides Sub FromXML(ByVal sXMLEnv As String)

            ' An empty string is refused with an exception, and because "" equals Nothing in
            ' Visual Basic, Nothing is refused too.
            If sXMLEnv = "" Then
                Throw New Exception("Received an empty string instead of an envelope.")
            End If

            '' Validate the message Against the appropriate XSD before processing it.
            Dim sErrorMessage As String

            ' Failed validation is logged and parsing goes on, so an envelope that breaks the
            ' schema can still be loaded.
            If Not Me.ValidateXMLAgainstXSD(sXMLEnv, "ValidationOnDeserialize", sErrorMessage) Then
                'the XML did not validate against the format
                Logger.LogError(eLogLevel.eLOG_ERROR, sErrorMessage, "", "")
            End If

            ''' Here we need to create an XML Namespace manager in order to retrieve documents and attachments from the body of the envelope

            '' In order to correctly construct documents and attachments, we will always
            '' deserialise into a namespace managed XmlDocument. This will be applied to 
            '' any documents we retrieve
            Dim oDoc As XMLDocument = New XMLDocument
            ' With no resolver, loading does not fetch external resources such as DTDs named in
            ' the text.
            oDoc.XmlResolver = Nothing
            oDoc.LoadXml(sXMLEnv)
            Dim xmlNS As XmlNamespaceManager = New XmlNamespaceManager(oDoc.NameTable)
            ' XPath matches namespaced elements only through a prefix, so the brirera prefix is
            ' bound here to the envelope namespace used by the root element.
            xmlNS.AddNamespace("brirera", "urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3")
            ''' Now we retrieve the body object as a specific document type

            '' retrieve node list from document that are linked via the brirera.documents prefix
            '' this returns the parent node for the associated XmlDocument
            Dim nodeList As XmlNodeList = oDoc.SelectNodes("/brirera:BRIRERAEnvelope/brirera:body/brirera:documentBody/node()", xmlNS)
            Dim node As XmlNode

            For Each node In nodeList
                '' the node is an xmlElement contained within its own namespace, so
                '' we can deserialise it into an Inline documemnt and get the correct name and namespace
                '' associated with it. 
                Me.AddDocument(New InlineDocument(node, False), False)


            Next

            ' A second full deserialization is needed only to get a typed header. Its body is not
            ' used, because the documents were already taken from the node list above.
            Dim oEnv As BRIRERAEnvelopeProvider = CType(Me.DeSerialize(sXMLEnv, GetType(BRIRERAEnvelopeProvider)), BRIRERAEnvelopeProvider)
            ' Replacing the header throws away the manifest entries that AddDocument just built
            ' and uses the manifest from the XML instead. That manifest must have one entry per
            ' documentBody child, or GetDocumentInternal will later throw on the count check.
            Me.header = oEnv.header

            ' The header objects were built for the temporary oEnv, so their parent links are
            ' pointed back at this instance. The manifest document list is linked only when it
            ' exists.
            Me.header.m_oParent = Me
            Me.header.manifest.m_oParent = Me
            If Not Me.header.manifest.document Is Nothing Then
                Me.header.manifest.document.m_oParent = Me
            End If
            Return

        End Sub

        ''' <summary>
        ''' Returns True when validation is switched off for the given context. Otherwise it returns
        ''' the result from XMLUtil, which checks the XML against the schema file.
        ''' </summary>
        Public Function ValidateXMLAgainstXSD(ByVal sXmlToValidate As String, ByVal ValidationContext As String, Optional ByVal sErrors As String = "") As Boolean


            ' Validation runs only when the setting "BRIRERA.BRIRERAEnvelopeProvider." plus the context
            ' equals "1". For example, "ValidationOnSerialize" reads
            ' "BRIRERA.BRIRERAEnvelopeProvider.ValidationOnSerialize". A missing setting skips validation
            ' and returns True.
            If System.Configuration.ConfigurationManager.AppSettings("BRIRERA.BRIRERAEnvelopeProvider." & ValidationContext) = "1" Then

                Dim oXMLUtil As New XMLUtil
                Dim sXSDFilePath As String = System.Configuration.ConfigurationManager.AppSettings("BRIRERA.BRIRERAEnvelopeProvider.XSDFilePath")
                ' The schema file is always named BRIRERAEnvelopeProvider.xsd and is looked for in the
                ' folder given by the XSDFilePath setting.
                Dim path As String = IO.Path.Combine(sXSDFilePath.ExpandRelativePath(""), "BRIRERAEnvelopeProvider.xsd")

                ' The error text is handled by XMLUtil. The file path is the XSDFilePath setting
                ' after ExpandRelativePath, joined with the schema file name.
                Return oXMLUtil.ValidateXMLAgainstXSD(path, sXmlToValidate, sErrors)
            Else
                Return True
            End If


        End Function


        ''' <summary>
        ''' The inline document's XmlDocument is appended at the end, because -1 selects append in
        ''' AddDocumentInternal.
        ''' </summary>
        Public Overrides Function AddDocument(ByVal oDoc As Core.Interfaces.Envelope.IInlineDocument, Optional ByVal bCopyDocument As Boolean = False) As Long

            Return AddDocumentInternal(oDoc.GetAsXMLDocument(False), -1, bCopyDocument)
        End Function

        Public Overrides Function AddDocument(ByVal oDoc As Core.Interfaces.Envelope.IInlineDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long
            ' Inserts at lDocumentIndex, which may be any position from 0 up to the current
            ' document count.
            Return AddDocumentInternal(oDoc.GetAsXMLDocument(False), lDocumentIndex, bCopyDocument)

        End Function

        Public Overrides Function GetDocument(ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Interfaces.Envelope.IInlineDocument

            ' An empty name puts GetDocumentInternal in position mode, so lIndex is a direct
            ' position in the body. Copying is left to the InlineDocument constructor through
            ' bCopyDocument.
            Return New InlineDocument(Me.GetDocumentInternal("", lIndex, False, -1), bCopyDocument)
        End Function

        Public Overrides Function GetDocument(ByVal sDocumentName As String, Optional ByVal bCopyDocument As Boolean = False) As Interfaces.Envelope.IInlineDocument

            ' Occurrence 0 picks the first document whose manifest name equals sDocumentName.
            Return New InlineDocument(Me.GetDocumentInternal(sDocumentName, 0, False, -1), bCopyDocument)
        End Function

        ''' <summary>
        ''' lIndex counts only the documents with a matching name. Example: with manifest names A,
        ''' B, A, asking for "A" with lIndex 1 returns body item 2.
        ''' </summary>
        Public Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Interfaces.Envelope.IInlineDocument

            Return New InlineDocument(Me.GetDocumentInternal(sDocumentName, lIndex, False, -1), bCopyDocument)

        End Function

        Public Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Interfaces.Envelope.IInlineDocument

            ' lReturnedDocIndex is handed on to GetDocumentInternal along with the name and
            ' occurrence.
            Return New InlineDocument(Me.GetDocumentInternal(sDocumentName, lIndex, False, lReturnedDocIndex), bCopyDocument)

        End Function

        ''' <summary>Adds a new document to the BRIRERAEnvelope Document collection 
        ''' </summary>
        ''' <param name="oXmlDocument">The XML document to add</param>
        ''' <returns>Document index for the added document, or -1 is there was an error</returns>
        Public Function AddDocumentInternal(ByVal oXmlDocument As XmlDocument, Optional ByVal lDocumentIndex As Long = -1, Optional ByVal bCopyDocument As Boolean = False) As Long
            Dim oXmlDocumentToAdd As System.Xml.XmlDocument
            Dim node As System.Xml.XmlNode
            ' With copying on, the document is written out by GetXMLAsString and parsed again, so
            ' later changes to the caller's document do not reach the envelope. Without copying,
            ' the envelope holds the caller's own instance.
            If bCopyDocument Then
                ' We need to deep copy the object
                oXmlDocumentToAdd = New System.Xml.XmlDocument
                Dim sXML As String = Me.GetXMLAsString(oXmlDocument)
                oXmlDocumentToAdd.LoadXml(sXML)
            Else
                oXmlDocumentToAdd = oXmlDocument
            End If

            '' Remove any previously dimensioned <xml> node
            '' This may occur when deserialising an xml document into a specific type and then reserialising later
            For Each node In oXmlDocumentToAdd.ChildNodes
                ' An XML declaration node has the name "xml", so this comparison removes the
                ' declaration. A declaration cannot appear inside the envelope body once the
                ' document is embedded there.
                If node.Name.ToUpper = "XML" Then
                    oXmlDocumentToAdd.RemoveChild(node)
                End If
            Next

            ''' Add the original node to the Document collection. It goes before any previous document at the index lDocumentIndex.
            If lDocumentIndex <> -1 Then
                ' An index equal to the count inserts at the end, and anything larger is refused.
                ' Example: with 3 documents, index 3 is accepted and index 4 returns -1. A
                ' negative index other than -1 reaches List.Insert, which throws
                ' ArgumentOutOfRangeException.
                If lDocumentIndex > m_lNumDocs Then
                    Logger.LogError(eLogLevel.eLOG_ERROR, "Cannot insert document at a position more than 1 greater than the current document count!", "", "")
                    Return -1
                End If
                ' Insert into the body. 
                If Me.body.documentBody Is Nothing Then
                    Me.body.documentBody = New List(Of XmlDocument)
                End If
                ' The body and the manifest get an insert at the same position, so manifest entry
                ' i keeps describing body document i.
                Me.body.documentBody.Insert(lDocumentIndex, oXmlDocumentToAdd)

                ''' update the manifest body object collection to include the new document.
                If Me.header.manifest.document Is Nothing Then
                    Me.header.manifest.document = New documentCol
                End If

                Me.header.manifest.document.Insert(lDocumentIndex, New document)
                '' Still need to add this to pick up the document name for letter messaging
                '' this is an example of having to de serialize to get the correct namespace and node name
                Me.header.manifest.document(lDocumentIndex).description = oXmlDocumentToAdd.DocumentElement.NamespaceURI
                Me.header.manifest.document(lDocumentIndex).name = oXmlDocumentToAdd.DocumentElement.Name

                m_lNumDocs += 1
                ' The caller gets back the position it asked for, and the counter grows by one.
                Return lDocumentIndex
            Else
                ' Add to the end of the body. 
                If Me.body.documentBody Is Nothing Then
                    Me.body.documentBody = New List(Of XmlDocument)
                End If
                Me.body.documentBody.Add(oXmlDocumentToAdd)

                ''' update the manifest body object collection to include the new document.
                If Me.header.manifest.document Is Nothing Then
                    Me.header.manifest.document = New documentCol
                End If

                Me.header.manifest.document.Add(New document)
                '' Still need to add this to pick up the document name for letter messaging
                '' this is an example of having to de serialize to get the correct namespace and node name
                Me.header.manifest.document(m_lNumDocs).description = oXmlDocumentToAdd.DocumentElement.NamespaceURI
                Me.header.manifest.document(m_lNumDocs).name = oXmlDocumentToAdd.DocumentElement.Name

                m_lNumDocs += 1
                ' Returns the position of the new document. Example: adding to an empty envelope
                ' returns 0 and leaves the count at 1.
                Return m_lNumDocs - 1
            End If
        End Function

        Public Function AddDocumentInternal(ByVal oXMLClassWrapperObj As Object) As Long

            ' The object is serialized with XMLUtil, and the string overload then parses and
            ' appends it.
            Dim sXMLDoc As String = Me.Serialize(oXMLClassWrapperObj)
            Return AddDocumentInternal(sXMLDoc)
        End Function

        Public Function AddDocumentInternal(ByVal oXmlNode As System.Xml.XmlNode) As Long
            ''' Import the Node into a new XMLDocument
            Dim oDoc As New System.Xml.XmlDocument
            ' A node owned by another document cannot be appended directly, so a deep copy owned
            ' by the new document is made first. The caller's node is left unchanged.
            Dim oNode As System.Xml.XmlNode = oDoc.ImportNode(oXmlNode, True)
            oDoc.AppendChild(oNode)
            Return Me.AddDocumentInternal(oDoc, -1, False)

        End Function

        Public Function AddDocumentInternal(ByVal sXMLDoc As String) As Long
            '' Create a new document
            Dim oDoc As New System.Xml.XmlDocument
            oDoc.XmlResolver = Nothing
            ' The string is parsed with no resolver and the result is appended at the end without
            ' copying.
            oDoc.LoadXml(sXMLDoc)
            Return Me.AddDocumentInternal(oDoc, -1, False)
        End Function

        Public Overrides Function DocumentCount() As Long
            ' Returns the counter kept by AddDocumentInternal and FromXML, not the length of
            ' either list.
            Return m_lNumDocs
        End Function

        ''' <summary>
        ''' Works in two modes. With an empty name, lDocIndex is a direct body position. With a
        ''' name, lDocIndex is the occurrence among the manifest entries that have that name. It
        ''' returns Nothing when nothing matches.
        ''' </summary>
        Public Function GetDocumentInternal(Optional ByVal sDocumentName As String = "", Optional ByVal lDocIndex As Long = -1, Optional ByVal bCopyDocument As Boolean = False, Optional ByVal lReturnedDocIndex As Long = -1) As XmlDocument

            Dim oReturnDoc As XmlDocument
            Dim oReturnStatus As eEnvelopeStatus = eEnvelopeStatus.eSuccess
            Dim i As Long = 0
            Dim lSearchCount As Long = 0


            ' At least one of the two modes must be chosen, or there is nothing to search by.
            If (sDocumentName = "") And lDocIndex = -1 Then
                Throw New Exception("Invalid parameters specified - sDocumentName = "" And lDocIndex = -1")
            End If

            ''' Check header - body consistency count
            If Me.header.manifest.document.Count <> m_lNumDocs Then
                Throw New Exception("Inconsistent Envelope - Document Body count(" & m_lNumDocs & ") does not match header manifest document count (" & Me.header.manifest.document.Count & ")")
            End If

            ''' Search the Manifest and return a documentbody object
            Try

                For i = 0 To m_lNumDocs - 1
                    ' In position mode this test is true on the first pass, so the lookup happens
                    ' at i = 0. In name mode, only entries whose manifest name matches get past
                    ' it.
                    If ((sDocumentName = "") And (lDocIndex <> -1)) Or (Me.header.manifest.document(i).name = sDocumentName) Then
                        '' return documents for the current document name
                        If sDocumentName = "" Then
                            '' We are looking for the specific doc at the lDocIndex position regardless of the Manifest
                            Try
                                ' In position mode the manifest is ignored. An index past the end
                                ' throws here, and the empty Catch swallows it. The loop then runs
                                ' out and the function returns Nothing.
                                oReturnDoc = Me.body.documentBody.Item(lDocIndex)
                                If oReturnDoc Is Nothing Then
                                    oReturnStatus = eEnvelopeStatus.eWarnings
                                    Logger.LogError(eLogLevel.eLOG_ERROR, "Index out of range", "", "")
                                Else
                                    '' set the ReturnedDocument index to be the index for the actual doc being returned. 
                                    lReturnedDocIndex = i
                                    Return oReturnDoc
                                End If
                            Catch
                                '' oops already did the check and set errors
                            End Try
                        End If
                        '' Check if the count is the same, if so then just look for the required documents
                        If lSearchCount = lDocIndex Then
                            '' Found the specific document we were looking for
                            Try
                                oReturnDoc = Me.body.documentBody.Item(i)
                                If oReturnDoc Is Nothing Then
                                    '' Inconsistent hearer - body lists - ERROR
                                    oReturnStatus = eEnvelopeStatus.eInconsistentEnvelope
                                    Logger.LogError(eLogLevel.eLOG_ERROR, "Inconsistent Envelope - Body does not match header - ", "", "")
                                    ' A Nothing entry in the body is treated as a header and body
                                    ' mismatch. The exception is published and logged by the inner
                                    ' handler and then again by the outer one.
                                    Throw New Exception("Inconsistent Envelope - Body does not match header - ")
                                Else
                                    lReturnedDocIndex = i
                                    Return oReturnDoc
                                End If
                            Catch XcpError As Exception
                                ''' Inconsistent Envelope - ERROR
                                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(XcpError)
                                oReturnStatus = eEnvelopeStatus.eInconsistentEnvelope
                                Logger.LogError(eLogLevel.eLOG_ERROR, "Inconsistent Envelope - Body does not match header - " & XcpError.ToString, "", "")
                                Throw XcpError
                            Finally

                            End Try
                        Else
                            ''' change the index to he the absolute body index for the document found in the manifest
                            lSearchCount += 1
                        End If
                    End If
                Next
            Catch XcpError As Exception
                '' Trap the fact that this function throws an error.
                '' need to do this because this function can be used in states other that
                '' first call by csConsumers.
                '' it has failed, so, raise the exception.
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(XcpError)

                Logger.LogError(eLogLevel.eLOG_ERROR, "Inconsistent Envelope - Body does not match header - " & XcpError.ToString, "", "")

                Throw XcpError
            End Try
            ' Reached only when no document was returned inside the loop, and then oReturnDoc is
            ' still Nothing.
            Return oReturnDoc


        End Function

        Public Overrides Function IsError(ByVal sXML As String) As Boolean

            ' Errors and inconsistent envelopes count as errors, while success and warnings do
            ' not. GetMsgStatus runs twice, so the string is parsed into an envelope twice.
            Return Not (Me.GetMsgStatus(sXML) = eEnvelopeStatus.eSuccess Or Me.GetMsgStatus(sXML) = eEnvelopeStatus.eWarnings)

        End Function

        Public Overloads Function IsError(ByVal oesbEnv As BRIRERAEnvelopeProvider) As Boolean

            ' Same test as the string overload, but on an envelope object that is already parsed.
            Return Not (Me.GetMsgStatus(oesbEnv) = eEnvelopeStatus.eSuccess Or Me.GetMsgStatus(oesbEnv) = eEnvelopeStatus.eWarnings)

        End Function

        Public Overrides Function IsWarning(ByVal sXML As String) As Boolean

            ' True only when the status is exactly eWarnings, so an envelope with errors is not
            ' also a warning.
            Return (Me.GetMsgStatus(sXML) = eEnvelopeStatus.eWarnings)

        End Function

        Public Overloads Function IsWarning(ByVal oesbEnv As BRIRERAEnvelopeProvider) As Boolean

            Return (Me.GetMsgStatus(oesbEnv) = eEnvelopeStatus.eWarnings)

        End Function

        Public Overrides Function GetMsgStatus(ByVal sXML As String) As eEnvelopeStatus

            Dim oesbEnv As New BRIRERAEnvelopeProvider

            ' The string is loaded into a new envelope, so this instance is not changed.
            oesbEnv.FromXML(sXML)

            Return Me.GetMsgStatus(oesbEnv)

        End Function

        ''' <summary>
        ''' The first ErrorXML document that has errors, has warnings, or cannot be read decides the
        ''' status. Otherwise the result is eSuccess. Example: an ErrorXML with no entries followed
        ''' by another document gives eSuccess.
        ''' </summary>
        Public Overloads Function GetMsgStatus(ByVal oesbEnv As BRIRERAEnvelopeProvider) As eEnvelopeStatus

            Dim eReturn As eEnvelopeStatus = eEnvelopeStatus.eSuccess
            Dim oErrorXML As XMLSchemaClasses.ErrorXML.ErrorXML
            Dim lIndex As Long = 0

            'look for error doc
            'if found then get errors and warnings


            Try
                For lIndex = 0 To oesbEnv.m_lNumDocs - 1

                    If oesbEnv.header.manifest.document(lIndex).name = "ErrorXML" Then

                        Try
                            ' The ErrorXML document is turned into its typed object so that its
                            ' error and warning lists can be counted.
                            oErrorXML = oesbEnv.GetDocument(lIndex, False).GetAsObject(GetType(ErrorXML.ErrorXML), False)
                            If Not oErrorXML Is Nothing Then

                                ' Errors are checked before warnings, so a document that has both
                                ' reports eErrors.
                                If oErrorXML.ErrorEntry.Count > 0 Then
                                    eReturn = eEnvelopeStatus.eErrors
                                    Exit For 'we have an error state exit for
                                Else
                                    If oErrorXML.WarningEntry.Count > 0 Then
                                        eReturn = eEnvelopeStatus.eWarnings
                                        Exit For 'we are in a warning state. Not terminal
                                    Else
                                        eReturn = eEnvelopeStatus.eSuccess
                                    End If
                                End If

                            Else
                                ' A document named ErrorXML that does not convert into an object
                                ' marks the envelope as inconsistent.
                                eReturn = eEnvelopeStatus.eInconsistentEnvelope
                                Exit For
                            End If
                        Catch XcpError As Exception
                            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(XcpError)
                            Logger.LogError(eLogLevel.eLOG_ERROR, "eEnvelopeStatus.eInconsistentEnvelope. " & XcpError.ToString, "", "")
                            eReturn = eEnvelopeStatus.eInconsistentEnvelope
                            Exit For
                        Finally

                        End Try
                    Else
                        eReturn = eEnvelopeStatus.eSuccess
                    End If

                Next
                Return eReturn
            Catch XcpError As Exception
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(XcpError)
                Logger.LogError(eLogLevel.eLOG_ERROR, XcpError.ToString, "", "")
                Throw XcpError
            End Try
        End Function


        Public Overrides Function IsCorrectEnvelopeType(ByVal sXML As String) As Boolean

            Try
                Dim oXmlDoc As New System.Xml.XmlDocument
                oXmlDoc.XmlResolver = Nothing
                oXmlDoc.LoadXml(sXML)
                ' Name includes any prefix, so only an unprefixed root element named BRIRERAEnvelope
                ' matches. A parse failure is logged and gives False.
                If oXmlDoc.DocumentElement.Name = "BRIRERAEnvelope" Then
                    ' The namespace must equal the one in this class's XmlRoot attribute. When it
                    ' differs, no Return runs and the function ends with False, the Boolean
                    ' default.
                    If oXmlDoc.DocumentElement.NamespaceURI = "urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3" Then
                        Return True
                    End If
                Else
                    Return False
                End If
            Catch XcpError As Exception
                ' Malformed XML is logged and answered with False instead of an exception.
                Logger.LogError(eLogLevel.eLOG_ERROR, "Error Parsing envelope:" & XcpError.Message, "", "")
                Return False
            End Try

        End Function

        Public Shadows Function GetEnvelopeNodeName(Optional ByVal sXML As String = "") As Boolean

        End Function

        Public Shadows Function GetEnvelopeNameSpace(Optional ByVal sXML As String = "") As Boolean

        End Function

        Public Shadows Function GetEnvelopeVersion(Optional ByVal sXML As String = "") As Boolean

        End Function

        ''' <summary>
        ''' The name is stored as the description and the path as the filename, and lIndex is stored
        ''' without any check. Attachments live only in the manifest and do not change m_lNumDocs.
        ''' The return value is the position of the new attachment in the list.
        ''' </summary>
        Public Overrides Function AddAttachment(ByVal sAttachmentName As String, ByVal sAttachmentPath As String, ByVal lIndex As Long, ByVal sType As String) As Long
            Dim lReturn As Long
            Dim oAttachment As New attachment
            '' populate attachment object
            With oAttachment
                .description = sAttachmentName
                .filename = sAttachmentPath
                .index = lIndex
                .type = sType
            End With
            '' add attachmetn object to collection
            Me.header.manifest.attachment.Add(oAttachment)
            lReturn = Me.header.manifest.attachment.Count - 1

            Return lReturn
        End Function

        Public Overrides Function GetAttachment(ByVal lIndex As Long) As Interfaces.Envelope.IAttachment

            ' Indexes the manifest attachment list directly, so a position outside the list
            ' throws.
            Return Me.header.manifest.attachment(lIndex)


        End Function

        Public Overrides Function GetAttachments() As IList(Of Interfaces.Envelope.IAttachment)

            ' Exposes the manifest attachment list as an IList(Of IAttachment) by way of the
            ' PowerCollections TypedAs helper.
            Return Wintellect.PowerCollections.Algorithms.TypedAs(Of BRIRERA.Core.Interfaces.Envelope.IAttachment)(Me.header.manifest.attachment)

        End Function

        Public Overrides Function GetCustomParams() As System.Collections.IList

            ' Returns the header's own custom list, so changes made through it change the
            ' envelope.
            Return Me.header.custom

        End Function

        Public Overrides Sub ClearCustomParams()
            Me.header.custom.Clear()
        End Sub

        Public Overrides Function GetDocuments() As IList(Of Interfaces.Envelope.IInlineDocument)

            ' The body documents in manifest order, each as an IInlineDocument.
            Dim oDocs As New List(Of Interfaces.Envelope.IInlineDocument)
            ' Each entry comes from GetDocument by position, so the counter decides how many are
            ' returned.
            For lIndex As Long = 0 To m_lNumDocs - 1
                oDocs.Add(Me.GetDocument(lIndex, False))
            Next
            Return oDocs

        End Function

        <XmlIgnore()> _
        Public Overrides ReadOnly Property AttachmentsExist() As Boolean
            Get

                ' True when the manifest holds at least one attachment.
                If (Me.header.manifest.attachment.Count > 0) Then
                    Return True
                Else
                    Return False
                End If

            End Get
        End Property

        Public Overrides Function GetEnvelopeType(Optional ByVal sXML As String = "", Optional ByRef oEnvOut As IEnvelopeProvider = Nothing) As String

            ' With no XML, this provider's own type name is returned. Otherwise the base class
            ' works it out, and the caller's oEnvOut is never assigned.
            If sXML = "" Then
                Return m_csEnvelopeName
            Else
                Return MyBase.GetEnvelopeType(sXML, Nothing)
            End If

        End Function

        Public Overrides Sub SetCustomParam(ByVal sParamName As String, ByVal sParamValue As String)

            Try

                ' The custom list is created on first use, so the first parameter set on a new
                ' envelope still has a list to go into.
                If Me.header.custom Is Nothing Then
                    Me.header.custom = New List(Of custom)
                End If

                '' 1. Check for existence
                Dim bFound As Boolean = False
                Dim oCustomParam As custom
                ' The first parameter with the same name has its value replaced. The name is
                ' stored as given and the value is trimmed.
                For Each oCustomParam In Me.header.custom
                    '' 2. if exists, then assign new value
                    If oCustomParam.name = sParamName Then
                        oCustomParam.value = Trim(sParamValue)
                        bFound = True
                        Exit For
                    End If
                Next
                '' 3. if does not exists then create object and assign values
                If Not bFound Then
                    '' create new object and add to collection
                    oCustomParam = New custom
                    oCustomParam.name = sParamName
                    oCustomParam.value = Trim(sParamValue)
                    Me.header.custom.Add(oCustomParam)
                End If

            Catch ex As Exception
                ' Failures are published and logged but not thrown, so the caller gets no sign
                ' that the value was not stored.
                ExceptionManager.Publish(ex)
                Logger.LogError(eLogLevel.eLOG_ERROR, ex.ToString, "", "")

            End Try

        End Sub

        Public Overrides Function GetCustomParam(ByVal sParamName As String) As String

            Try


                '' 1. Check for existence

                Dim oCustomParam As custom
                ' Returns the trimmed value of the first entry with that name, or an empty string
                ' when there is none. When the custom list is Nothing, the loop throws and the
                ' Catch returns an empty string.
                For Each oCustomParam In Me.header.custom
                    '' 2. if exists, then return its value
                    If oCustomParam.name = sParamName Then
                        Return Trim(oCustomParam.value)
                    End If
                Next

                '' 3. if does not exists then return ""
                Return ""

            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return ""
            End Try

        End Function

        Public Overrides Sub SetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String, ByVal sParamValue As String)

            Try

                ' The node and parameter names are joined with a period into a single key.
                ' Example: ("db", "host") stores the key "db.host".
                SetCustomParam(sParamNodeName & "." & sParamName, sParamValue)


            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Logger.LogError(eLogLevel.eLOG_ERROR, ex.ToString, "", "")

            End Try

        End Sub

        Public Overrides Function GetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String) As String

            Try

                ' Looks up the same joined key that the three-argument SetCustomParam stores.
                Return GetCustomParam(sParamNodeName & "." & sParamName)

            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return ""
            End Try

        End Function

        Public Overrides Function CreateResponse() As Interfaces.Envelope.IEnvelope

            Dim oEnvResponse As Envelope
            'Create a copy of the source envelope
            Dim oNewEnv As BRIRERAEnvelopeProvider = CType(Me.Clone, BRIRERAEnvelopeProvider)

            ' The response gets a new sent time. This needs delivery.message to exist in the
            ' source envelope.
            oNewEnv.header.delivery.message.sent = BRIRERA.Core.Util.Timer.NowAsString()

            '' Clear any document that might be present
            If Not oNewEnv.body.documentBody Is Nothing Then
                ' Documents and manifest entries are cleared together, and the counter is reset
                ' below. This keeps the body, the manifest and m_lNumDocs at zero together, so
                ' later adds and lookups still pass the count check.
                oNewEnv.body.documentBody.Clear()
            End If

            oNewEnv.header.manifest.attachment.Clear()

            If Not oNewEnv.header.manifest.document Is Nothing Then
                oNewEnv.header.manifest.document.Clear()
            End If

            '' reset the number of documents
            oNewEnv.m_lNumDocs = 0

            oEnvResponse = New Envelope
            ' The copied provider is placed inside an Envelope wrapper, which is what the
            ' IEnvelope interface returns.
            oEnvResponse.SetInternalEnvelope(oNewEnv)

            '' set Envelope to the default type
            oEnvResponse.DefaultEnvelopeType = BRIRERAEnvelopeProvider.m_csEnvelopeName

            Return oEnvResponse

        End Function

        Public Overrides Function Clone() As Object

            ' The copy is made by serializing this envelope and loading the text into a new
            ' instance. Validation on both sides runs if the settings switch it on.
            Dim sEnvelope As String
            Dim oEnvelopeClone As New BRIRERAEnvelopeProvider

            sEnvelope = Me.ToXML

            oEnvelopeClone.FromXML(sEnvelope)

            Return oEnvelopeClone

        End Function

        Public Overrides Function IsWarning() As Boolean
            ' Checks this envelope's own ErrorXML documents without turning it into a string
            ' first.
            Return Me.IsWarning(Me)
        End Function

        Public Overrides Function IsError() As Boolean
            Return Me.IsError(Me)
        End Function

        ''' <summary>
        ''' Works out the status from this instance directly instead of parsing XML.
        ''' </summary>
        Public Overrides Function GetMsgStatus() As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus
            Return Me.GetMsgStatus(Me)
        End Function

        ''' <summary>
        ''' Reads and writes the receiver identifier on delivery.message. Unlike MessageID, it does
        ''' not create the delivery or message nodes.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property InternalMessageID() As String
            Get
                Return Me.header.delivery.message.receiverMessageID
            End Get
            Set(ByVal Value As String)
                Me.header.delivery.message.receiverMessageID = Trim(Value)
            End Set
        End Property
    End Class

End Namespace

Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.Collections
Imports BRIRERA.Core.Interfaces.Envelope
Imports System.IO
Imports BRIRERA.Core
Imports BRIRERA.Core.XMLSchemaClasses.ErrorXML
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Core.Util
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Interfaces.Logging
Imports Microsoft.ApplicationBlocks
Imports Wintellect.PowerCollections

Namespace SYTATIAEnvelope

    <System.Serializable()> Partial Public Class SYTATIAEnvelope
        Inherits EnvelopeBase

        'THIS ENVELOPE IS THE ENVELOPE USED BY THE CLIENT
        ' it has a simple header containing information that is read off
        ' of inbound messages to determine the source and therefore, whether
        ' or not to translate based on a specific map.  The document has a FORM node with an
        ' attribute "doc" containing the name of the document.  The value of the doc attribute
        ' represents the Root node name of the document
        '
        '
        ' Basically, the following are the important elements:
        ' from/address: represents the web service method used to forward the file to CORE
        ' from/state/branch: represents the sender of the message
        ' subject/custom: Contains record values used to pass business information between servers only.  Represented
        '                 as an array of characters.
        ' to/address: Represents the transformation method to be called before forwarding to the final destination
        ' to/state/branch: represents the final destination of the message
        ' body/document: Contains the actual message.  In this case, they are sending SEF messages wrapped within
        '                the delivery enveloping information.

        '--------------- New for EAI ------------------------------------------ '
        ' Environment:          IN:  Production(P), Training(T)
        '                       OUT: Production(P), Training(T), Test(U).
        '
        ' FromReferenceID:      IN:  SenderID(provided to us by client)
        '                       OUT: Used for ACKing purposes on EDI side.
        ' messageID:            IN:  UniqueID provided by Client
        '                       OUT: Not sure what this is used for on the JDE side.

        'Transport Types: FILE, ODBC, FTP, MESSAGEHUB
        'Transaction Types: KNOWN AT RUN TIME

        ' ToDocumentType is the Document type that we are delivering to.  Maintained by the secondary transformer
        ' mapping layer.  It is cleared at the end of the routing toEnvelope and the FromDocumentType moved into
        ' it's place prior to entering the bus again.

        ' FromDocumentType is the document type that we received.  It is maintained thru out so that we can
        '  tie back the delivery toEnvelope and the final delivery toEnvelope.

        '----------------------------------------------------------------------- '

        Protected Shared m_csEnvelopeName As String = "BRIRERA.Core.XMLSchemaClasses.SYTATIAEnvelope.SYTATIAEnvelope"
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Initialize the document
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public sequence As String

        ''' <summary>
        ''' lNumDocs counts the body's documents and must equal the manifest's document count; it is
        ''' not serialized.
        ''' </summary>
        <NonSerialized()> Protected Friend lNumDocs As Long = 0
        <NonSerialized()> Protected Friend m_doc As XmlDocument = New XmlDocument

        <XmlIgnore()> _
        Public Overrides Property ToAddress() As String
            Get
                ' Trim turns a Nothing address into ""; a missing delivery or to node still
                ' throws.
                Return Trim(header.delivery.to.address)
            End Get
            Set(ByVal Value As String)
                header.delivery.to.address = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property FromAddress() As String
            Get
                Return Trim(header.delivery.from.address)
            End Get
            Set(ByVal Value As String)
                header.delivery.from.address = Trim(Value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property MessageID() As String
            Get
                Return Trim(header.delivery.message.messageID)
            End Get
            Set(ByVal Value As String)
                header.delivery.message.messageID = Trim(Value)
            End Set
        End Property

        ' AN INTERNALLY GENERATED UNIQUE ID FOR
        ' INTERNAL JOB TRACKING
        Public Overrides Property InternalMessageID() As String
            Get
                ' Stored under BRIRERACore/UniqueID in the custom params, so it is written into the
                ' header's subject with the other parameters.
                Return Me.GetCustomParam("BRIRERACore", "UniqueID")
            End Get
            Set(ByVal Value As String)
                Me.SetCustomParam("BRIRERACore", "UniqueID", Trim(Value))
            End Set
        End Property

        <XmlIgnore()> Overrides Property Environment() As String
            Get
                Dim strEnvironment As String = ""

                ' Any missing node on the path raises NullReferenceException, caught here, so an
                ' incomplete header reads as "".
                Try
                    If header.delivery.from.state.referenceID Is Nothing = False Then
                        strEnvironment = header.delivery.from.state.referenceID
                    End If

                    Return strEnvironment
                Catch e As Exception
                    Return strEnvironment
                End Try
            End Get
            Set(ByVal Value As String)
                If Me.header Is Nothing = True Then
                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Header is Nothing!", "", "")
                End If
                ' Missing delivery, from and state nodes are created so the assignment below has a
                ' target.
                If Me.header.delivery Is Nothing = True Then
                    Me.header.delivery = New delivery
                End If
                If Me.header.delivery.from Is Nothing = True Then
                    Me.header.delivery.from = New [from]
                End If
                If Me.header.delivery.from.state Is Nothing = True Then
                    Me.header.delivery.from.state = New state
                End If

                Me.header.delivery.from.state.referenceID = Value
            End Set
        End Property

        ''' <summary>
        ''' Environment and FromReferenceID read and write the same from/state/referenceID field, so
        ''' setting one overwrites the other. Environment stores and returns the value untrimmed;
        ''' this property trims it.
        ''' </summary>
        Public Property FromReferenceID() As String   ' Just to avoid confusion with the Environemnt call earlier
            'in versions 3.1.53 and on
            Get
                Dim strReferenceID As String = ""

                Try
                    If header.delivery.from.state.referenceID Is Nothing = False Then
                        strReferenceID = header.delivery.from.state.referenceID
                    End If

                    Return Trim(strReferenceID)
                Catch e As Exception
                    Return strReferenceID
                End Try
            End Get
            Set(ByVal Value As String)
                If Me.header Is Nothing = True Then
                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Header is Nothing!", "", "")
                End If
                If Me.header.delivery Is Nothing = True Then
                    Me.header.delivery = New delivery
                End If
                If Me.header.delivery.from Is Nothing = True Then
                    Me.header.delivery.from = New [from]
                End If
                If Me.header.delivery.from.state Is Nothing = True Then
                    Me.header.delivery.from.state = New state
                End If

                Me.header.delivery.from.state.referenceID = Trim(Value)
            End Set
        End Property

        Public Property ToReferenceID() As String      ' Just to avoid confusion with the Environemnt call earlier
            'in versions 3.1.53 and on
            Get
                Dim strReferenceID As String = ""
                Try
                    If header.delivery.to.state.referenceID Is Nothing = False Then
                        strReferenceID = header.delivery.to.state.referenceID
                    End If

                    Return Trim(strReferenceID)
                Catch e As Exception
                    Return strReferenceID
                End Try
            End Get
            Set(ByVal Value As String)
                If Me.header Is Nothing = True Then
                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Header is Nothing!", "", "")
                End If
                If Me.header.delivery Is Nothing = True Then
                    Me.header.delivery = New delivery
                End If
                If Me.header.delivery.to Is Nothing = True Then
                    Me.header.delivery.to = New [to]
                End If

                If Me.header.delivery.to.state Is Nothing = True Then
                    Me.header.delivery.to.state = New state
                End If

                Me.header.delivery.to.state.referenceID = Trim(Value)
            End Set
        End Property

        Public Sub New()
            Me.header = New header
            docEnvelope = New XmlDocument
            Dim oXmlDecl As XmlDeclaration = docEnvelope.CreateXmlDeclaration("1.0", "utf-8", "yes")
            ' DocumentElement is Nothing here, and InsertBefore with a Nothing reference node
            ' appends, so the declaration is the only child until the root is attached.
            docEnvelope.InsertBefore(oXmlDecl, docEnvelope.DocumentElement)
            ' Both elements are created but not attached; AddHeaderToEnvelope puts them under the
            ' document on the first ToXML.
            elBiztalk_1 = docEnvelope.CreateElement("biztalk_1")
            elBody = docEnvelope.CreateElement("body")
        End Sub

        '-------------------------------------------------
        ' This is the simplest method of adding a message
        ' into the envelope.
        '-------------------------------------------------
        Overrides Function AddDocument(ByVal oEnvDoc As BRIRERA.Core.Interfaces.Envelope.IInlineDocument, Optional ByVal bCopyDocument As Boolean = False) As Long
            'Look at doing some conversions here...
            Return Me.AddDocumentInternal(oEnvDoc.GetAsXMLDocument(False), False)
        End Function

        '----------------------------------------------------------
        ' This is the simplest method of adding a message
        ' into the envelope.
        '----------------------------------------------------------
        Overrides Function AddDocument(ByVal oEnvDoc As BRIRERA.Core.Interfaces.Envelope.IInlineDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long
            'Look at doing some conversions here...
            Return Me.AddDocumentInternal(oEnvDoc.GetAsXMLDocument(False), lDocumentIndex, False)
        End Function

        '----------------------------------------------
        ' This is the first GetDocument signature
        '----------------------------------------------
        Overrides Function GetDocument(ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument
            Dim oDocOut As System.Xml.XmlElement
            oDocOut = Me.GetDocumentInternal(lIndex, bCopyDocument)
            Return New InlineDocument(oDocOut, bCopyDocument)
        End Function

        '-------------------------------------------------------
        ' This is the second GetDocument signature - retrieves
        ' a document based on the message name rather than by
        ' index number.
        '-------------------------------------------------------
        Overrides Function GetDocument(ByVal sDocumentName As String, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument
            Dim oDocOut As System.Xml.XmlElement
            oDocOut = Me.GetDocumentInternal(sDocumentName, bCopyDocument)
            Return New InlineDocument(oDocOut, bCopyDocument)
        End Function

        Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument
            Dim oDocOut As System.Xml.XmlElement
            oDocOut = Me.GetDocumentInternal(sDocumentName, True, lIndex, -1)
            Return New InlineDocument(oDocOut, bCopyDocument)
        End Function

        Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument
            Dim oDocOut As System.Xml.XmlElement
            oDocOut = Me.GetDocumentInternal(sDocumentName, True, lIndex, lReturnedDocIndex)
            Return New InlineDocument(oDocOut, bCopyDocument)
        End Function

        '---------------------------------------------------------------
        ' Internally used method to add a message into envelope.  Uses
        ' either string xmldoc or class object as input
        '---------------------------------------------------------------
        Function AddDocumentInternal(ByVal sXMLDoc As String)
            Dim lReturnCode As Long
            Dim oXmlDoc As System.Xml.XmlDocument
            oXmlDoc = New System.Xml.XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities.
            oXmlDoc.XmlResolver = Nothing

            oXmlDoc.LoadXml(sXMLDoc)
            lReturnCode = Me.AddDocumentInternal(oXmlDoc)
            Return lReturnCode
        End Function

        Function AddDocumentInternal(ByVal sXMLDoc As String, ByVal lDocumentIndex As Long)
            Dim lReturnCode As Long
            Dim oXmlDoc As System.Xml.XmlDocument
            oXmlDoc = New System.Xml.XmlDocument
            oXmlDoc.XmlResolver = Nothing

            oXmlDoc.LoadXml(sXMLDoc)
            lReturnCode = Me.AddDocumentInternal(oXmlDoc, lDocumentIndex)
            Return lReturnCode
        End Function

        Function AddDocumentInternal(ByVal oXMLClassWrapperObj As Object) As Long
            Dim sXMLDoc As String
            sXMLDoc = Serialize(oXMLClassWrapperObj)
            Return CLng(AddDocumentInternal(sXMLDoc))
        End Function

        Function AddDocumentInternal(ByVal oXMLClassWrapperObj As Object, ByVal lDocumentIndex As Long) As Long
            Dim sXMLDoc As String
            sXMLDoc = Serialize(oXMLClassWrapperObj)
            Return CLng(AddDocumentInternal(sXMLDoc, lDocumentIndex))
        End Function

        ' Internally Used Method - adds to the end
        Function AddDocumentInternal(ByVal oXmlDocument As XmlDocument, Optional ByVal bCopyDocument As Boolean = False) As Long
            Dim oDocFrag As XmlDocumentFragment
            Dim msg_counter As Long
            Dim nodeDE As XmlNode
            Dim node_list As XmlNodeList

            oDocFrag = docEnvelope.CreateDocumentFragment

            node_list = oXmlDocument.SelectNodes("/*")

            ' Add the body node name
            '-------------------------------------------------------
            For msg_counter = 1 To node_list.Count
                If node_list(msg_counter - 1).Name <> "xml" Then
                    ' ImportNode makes a deep copy owned by docEnvelope, since a node of another
                    ' document cannot be appended directly; the caller's document is left
                    ' unchanged.
                    nodeDE = docEnvelope.ImportNode(node_list(msg_counter - 1), True)
                    oDocFrag.AppendChild(nodeDE)
                End If
            Next
            ' Appending keeps body order equal to manifest order, so a document has the same index
            ' in both.
            Me.elBody.AppendChild(oDocFrag.FirstChild)

            ' Update the Header info
            '---------------------------------------------------------

            Me.lNumDocs = Me.lNumDocs + 1
            Me.header.manifest.document.Add(New document)
            ' The manifest records the root's namespace URI as description and its name as name.
            ' Lookups by name, and GetMsgStatus looking for "ErrorXML", match against name.
            Me.header.manifest.document(Me.lNumDocs - 1).description = nodeDE.NamespaceURI
            Me.header.manifest.document(Me.lNumDocs - 1).name = nodeDE.Name

            ' Zero-based index of the new document: the third document added returns 2.
            Return Me.lNumDocs - 1  'Zero based
        End Function

        ' Internally Used Method - adds at the index position
        Function AddDocumentInternal(ByVal oXmlDocument As XmlDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long
            Dim oDocFrag As XmlDocumentFragment
            Dim msg_counter As Long
            Dim nodeDE As XmlNode
            Dim node_list As XmlNodeList

            Dim nodeExistingDE As XmlNode


            oDocFrag = docEnvelope.CreateDocumentFragment

            node_list = oXmlDocument.SelectNodes("/*")

            ' Add the body node name
            '-------------------------------------------------------

            For msg_counter = 1 To node_list.Count
                If node_list(msg_counter - 1).Name <> "xml" Then
                    nodeDE = docEnvelope.ImportNode(node_list(msg_counter - 1), True)
                    oDocFrag.AppendChild(nodeDE)
                End If
            Next

            ' On an empty body lDocumentIndex is ignored and the document goes first. Otherwise it
            ' goes before the child at that index; an index equal to the count finds no child, and
            ' InsertBefore with Nothing appends.
            If elBody.ChildNodes.Count = 0 Then
                elBody.AppendChild(oDocFrag.FirstChild)
            Else
                nodeExistingDE = elBody.ChildNodes(lDocumentIndex)
                elBody.InsertBefore(oDocFrag.FirstChild, nodeExistingDE)
            End If

            ' Update the Header info
            '---------------------------------------------------------

            Me.lNumDocs = Me.lNumDocs + 1
            ' The manifest entry is inserted at the same index so body and manifest stay aligned.
            Me.header.manifest.document.Insert(lDocumentIndex, New document)


            Me.header.manifest.document(lDocumentIndex).description = nodeDE.NamespaceURI
            Me.header.manifest.document(lDocumentIndex).name = nodeDE.Name

            Return lDocumentIndex  'Zero based
        End Function

        '---------------------------------------------------------
        ' Internally used method to GetDocument from the
        ' delivery envelope.  Does not try to look up based
        ' on name.  Can be optimized by implementing this
        ' alternate method within the serialized classes.
        '---------------------------------------------------------
        Function GetDocumentInternal(ByVal lIndex As Long, ByVal bGetDocAsElement As Boolean) As System.Xml.XmlElement

            ' The bound is lNumDocs, which has to match the body's child count. The element
            ' returned is the body's own node, not a copy, so changing it changes the envelope.
            ' bGetDocAsElement has no effect.
            If 0 <= lIndex AndAlso lIndex < lNumDocs Then
                Return CType(Me.elBody.ChildNodes(lIndex), System.Xml.XmlElement)
            Else
                Return Nothing
            End If

        End Function

        '--------------------------------------------------------------------
        ' Internally used method to GetDocument from the delivery envelope.
        ' Returns the document as a string.
        '--------------------------------------------------------------------
        Function GetDocumentInternal(ByVal lIndex As Long) As String
            If 0 <= lIndex AndAlso lIndex < lNumDocs Then
                ' An index out of range gives an empty string, on which DeSerialize below throws.
                Return elBody.ChildNodes(lIndex).OuterXml
            End If
            Return ""
        End Function

        '--------------------------------------------------------------------
        ' Internally used method to GetDocument from the delivery envelope.
        ' Maps the document into an object and returns it to the caller.
        '--------------------------------------------------------------------
        Function GetDocumentInternal(ByVal lIndex As Long, ByVal tType As System.Type) As Object
            Dim sXML As String

            sXML = Me.GetDocumentInternal(lIndex)
            Return DeSerialize(sXML, tType)

        End Function

        '---------------------------------------------------
        ' Returns the number of documents in the envelope
        '---------------------------------------------------
        Overrides Function DocumentCount() As Long
            Return lNumDocs
        End Function

        '------------------------------------------------------
        ' Adds meta data about the attachment to delivery
        ' envelope.
        '------------------------------------------------------
        Overrides Function AddAttachment(ByVal sAttachmentName As String, ByVal sAttachmentPath As String, ByVal lIndex As Long, ByVal sType As String) As Long
            Dim oAttachment As Attachment = New Attachment
            With oAttachment
                .description = sAttachmentName
                .filename = sAttachmentPath
                .index = lIndex
                .type = sType
            End With
            ' Only the manifest entry is recorded; the file at sAttachmentPath is not read or
            ' copied.
            Me.header.manifest.attachment.Add(oAttachment)
            Return Me.header.manifest.attachment.Count - 1
        End Function

        '-------------------------------------------------
        ' Returns an attachment based on the index value
        '-------------------------------------------------
        Overrides Function GetAttachment(ByVal lIndex As Long) As BRIRERA.Core.Interfaces.Envelope.IAttachment
            Return Me.header.manifest.attachment.Item(lIndex)
        End Function

        Overrides Function GetAttachments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IAttachment)
            Return Algorithms.TypedAs(Of BRIRERA.Core.Interfaces.Envelope.IAttachment)(Me.header.manifest.attachment)
        End Function

        Overrides Function GetCustomParams() As System.Collections.IList
            Return Nothing
        End Function

        '-------------------------------------------------
        ' This method clears all existing custom params
        '-------------------------------------------------
        Overrides Sub ClearCustomParams()
            Me.elSubject = Nothing
            Me.header.delivery.message.subject = Nothing
        End Sub

        '-----------------------------------------------------------
        ' Returns an array of documents that are contained within
        ' this envelope.
        '-----------------------------------------------------------
        Overrides Function GetDocuments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IInlineDocument)
            ' The body documents in manifest order, each as an IInlineDocument.
            Dim oDocs As New List(Of BRIRERA.Core.Interfaces.Envelope.IInlineDocument)
            For lIndex As Long = 0 To lNumDocs - 1
                oDocs.Add(Me.GetDocument(lIndex, False))
            Next
            Return oDocs
        End Function

        ' Does the delivery toEnvelope have any attachments?'
        <XmlIgnore()> _
        Overrides ReadOnly Property AttachmentsExist() As Boolean
            Get
                If Me.header.manifest.attachment.Count > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        '------------------------------------------------------
        ' Generate the delivery toEnvelope
        '------------------------------------------------------
        Overrides Function ToXML() As String

            'Jury rig filler
            AddHeaderToEnvelope()
            ' AddHeaderToEnvelope above must run first: on a new envelope it is what attaches
            ' biztalk_1, and DocumentElement is Nothing before it.
            Dim oAttrib As XmlAttribute
            oAttrib = docEnvelope.CreateAttribute("xmlns")
            oAttrib.Value = "urn:schemas-biztalk-org:biztalk:biztalk_1"
            ' Attributes.Append replaces an attribute of the same name, so repeated ToXML calls
            ' leave one xmlns, not several. The namespace appears only in the saved text; FromXML
            ' strips it again when reading.
            docEnvelope.DocumentElement.Attributes.Append(oAttrib)

            Dim oTextWriter As XmlTextWriter
            Dim memStream As New MemoryStream
            ' With no encoding given, the writer writes UTF-8 without a byte order mark, so the
            ' string decoded below has no leading BOM character and can go straight to LoadXml.
            oTextWriter = New XmlTextWriter(memStream, Nothing)  'No encoding given so as not to add whitespace

            docEnvelope.Save(oTextWriter)

            ' Decodes as UTF-8 to match the writer's default output.
            Dim result As String = Text.Encoding.UTF8.GetString(memStream.ToArray())

            Return result
        End Function

        Overrides Function ToXMLDocument() As XmlDocument
            Dim oXmlDoc As New XmlDocument
            ' Goes through ToXML, so the header of this envelope is rebuilt as a side effect; the
            ' returned document is separate, and edits to it do not reach the envelope.
            oXmlDoc.LoadXml(Me.ToXML)

            Return oXmlDoc
        End Function

        ' Setting the values - sets up the envelope based on the input
        ' message
        Overrides Sub FromXMLDocument(ByVal oXML As XmlDocument)
            FromXML(oXML.OuterXml())
        End Sub

        Overrides Sub FromXML(ByVal sXML As String)
            'Set the xml string
            '-------------------------

            Dim strHeader As String
            Dim nodeDoc As XmlElement

            Dim strCleanXML As String
            Dim strXmlnsDeclaration As String
            Dim docInput As XmlDocument

            ' In VB, Nothing compares equal to "", so a null input also throws here.
            If sXML = "" Then
                Throw New System.Exception("Received an empty string instead of an envelope.")
            End If

            ' Clean things up from Line Feeds and Tabs
            strCleanXML = Replace(sXML, vbCrLf, "") ' Carriage return / Line feed
            strCleanXML = Replace(strCleanXML, vbTab, "") ' Tabs

            docInput = New XmlDocument
            docInput.XmlResolver = Nothing
            docInput.PreserveWhitespace = False
            docInput.LoadXml(strCleanXML)

            strCleanXML = docInput.OuterXml


            ' Removes the root's default namespace declaration as text, ignoring case, wherever it
            ' repeats, so the document loads with no namespace and the unprefixed XPath below
            ' matches. Example: xmlns="urn:schemas-biztalk-org:biztalk:biztalk_1" is cut from the
            ' root.
            strXmlnsDeclaration = "xmlns=" & ControlChars.Quote & docInput.DocumentElement.NamespaceURI & ControlChars.Quote
            strCleanXML = Replace(strCleanXML, strXmlnsDeclaration, "", 1, -1, CompareMethod.Text)


            strXmlnsDeclaration = "xmlns=" & ControlChars.Quote & ControlChars.Quote
            ' Also removes xmlns="" declarations, which OuterXml writes on children that reset to
            ' no namespace and which the step above leaves in place.
            strCleanXML = Replace(strCleanXML, strXmlnsDeclaration, "", 1, -1, CompareMethod.Text)


            ' Initialize the XML Document from the input
            '-------------------------------------------------
            docEnvelope.XmlResolver = Nothing
            ' Loads into the existing docEnvelope, replacing what it held. elBiztalk_1 from the
            ' constructor stays detached until AddHeaderToEnvelope repoints it.
            docEnvelope.LoadXml(strCleanXML)

            nodeDoc = CType(docEnvelope.DocumentElement, XmlElement)

            ' Initialize the subvalues to be used (These will help up do our
            ' Serialization
            'Dont worry about setting Deliver/Header/Document all these are handled by serialization of header
            elSubject = CType(nodeDoc.SelectSingleNode("/biztalk_1/header/delivery/message/subject/custom"), XmlElement)
            ' elSubject above is the live custom element inside docEnvelope, or Nothing when the
            ' input has none; then InitElSubject creates a detached one on the first
            ' SetCustomParam.
            elHeader = CType(nodeDoc.SelectSingleNode("/biztalk_1/header"), XmlElement)
            elBody = CType(nodeDoc.SelectSingleNode("/biztalk_1/body"), XmlElement)
            ' The input must contain /biztalk_1/header and /biztalk_1/body; if either is missing,
            ' this line or the Replace below fails on Nothing. The count comes from the body, not
            ' the manifest; the lookup by name checks that the two agree.
            lNumDocs = elBody.ChildNodes.Count

            ' Removes every occurrence of the namespace URI text, ignoring case, including any
            ' inside header values, before deserializing into the header class.
            strHeader = Replace(elHeader.OuterXml, docEnvelope.DocumentElement.NamespaceURI, "", 1, -1, CompareMethod.Text)
            header = DeSerialize(strHeader, GetType(header))

            ' Replace the subject node that was parsed out with the subject node that 
            ' was used to initialize
            '----------------------------------------------
            If Not elSubject Is Nothing Then
                ' The deserialized subject is replaced by the live element, so parameters added
                ' later through elSubject are the ones written back.
                header.delivery.message.subject = elSubject
            End If

        End Sub

        Overrides Function ToString() As String

            ' Has the same side effects as ToXML: the header is rebuilt and the namespace
            ' attribute set.
            Return ToXML()

        End Function

        '-----------------------------------------------------------------
        ' Calling method has to take care of the creation of the class
        '-----------------------------------------------------------------
        Overrides Function Serialize(ByVal oObjectToSerialize As Object) As String
            Dim oXMLSer As XmlSerializer
            Dim strXMLResult As String

            Dim myStream As System.IO.StringWriter = New System.IO.StringWriter

            oXMLSer = New XmlSerializer(oObjectToSerialize.GetType)

            ' Writing to a StringWriter makes the declaration name utf-16. Callers load the result
            ' with LoadXml and keep only the root element, so the declaration does not reach the
            ' envelope.
            oXMLSer.Serialize(myStream, oObjectToSerialize)
            strXMLResult = myStream.ToString()

            Return strXMLResult

        End Function

        '------------------------------------------------------------------------------
        ' Calling method has to take care of setting the value into the actual object
        '------------------------------------------------------------------------------
        Overrides Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As System.Type) As Object
            Dim myStream As System.IO.StringReader = New StringReader(sXMLStringToDeSerialize)
            Dim oXMLSer As XmlSerializer
            oXMLSer = New XmlSerializer(tType)

            ' XmlSerializer throws InvalidOperationException when the text does not match tType;
            ' GetMsgStatus turns that into Fatal.
            Return oXMLSer.Deserialize(myStream)

        End Function

        '-------------------------------------------------------
        ' Can be used to return a document from within the 
        ' toEnvelope and copy it to the toEnvelope passed in.
        '-------------------------------------------------------
        Overrides Function CopyDocumentSection(ByVal FromDoc1 As Object, ByVal tFromDoc1Type As System.Type, ByRef ToDoc2 As Object, ByVal tTODoc2Type As System.Type) As Boolean
            Dim oEnv As SYTATIAEnvelope = New SYTATIAEnvelope
            Dim oFromDoc As XmlElement
            Dim oToDoc As XmlElement

            ' Create temp collection and find out what document is what.  GetDocument will return
            ' element by the lowest index value first.  Do Not ever use the index numbers
            ' as a way to figure out which documents are which inside of the toEnvelope as we add
            ' source/service/destination documents they will almost always be different.
            '
            ' Basically first one is the FromDoc and the second one is the ToDoc
            '---------------------------------------------------------------------------

            oEnv.AddDocument(New InlineDocument(FromDoc1))
            oEnv.AddDocument(New InlineDocument(ToDoc2))
            ' The envelope is new, so index 0 is the first document added and index 1 the second,
            ' whatever their names.
            oFromDoc = oEnv.GetDocumentInternal(0, True)
            oToDoc = oEnv.GetDocumentInternal(1, True)

            ' Start by serializing the object into a string. the string should
            ' contain the namespace attribute in it.  Otherwise it is a wasted
            ' trip.  2ND IMPORTANT NOTE TO ENSURE THAT YOU ARE PASSING THE SAME
            ' DOCUMENT TYPE HERE.  THAT THE ONLY DIFFERENCE IS GOING TO BE IN
            ' THE REALM OF NAMESPACE ASSOCIATED.
            '----------------------------------------------------------------
            Dim sDoc As String = Me.Serialize(FromDoc1)

            ' NEXT METHOD IS NOT EXACTLY THE MOST EFFICIENT WAY TO DO THIS
            ' WE ARE FIRST SERIALIZING THE TOEnvelope object into an xml
            ' string and making it reflect the namespace in the final toEnvelope
            ' That is not the most efficient way but it makes sense for this
            ' method right now.  THE IDEAL WAY TO IMPLEMENT THIS WOULD BE TO
            ' CREATE AN XmlElement map that would prevent unnecessary serializations
            ' which are the most time consuming element of toEnvelope based function
            '======================================================================
            Dim strNew As String = Replace(sDoc, oFromDoc.NamespaceURI, oToDoc.NamespaceURI, 1, -1, CompareMethod.Text)


            ' NOW THE IMPORTANT PART - DESERIALIZE into the original document
            ' FROM THE xml string into the toEnvelope object - if we do not
            ' pass the document object back into the calling method then
            ' we will get a huge waste of time.  So we really have to be
            ' sure that whatever we are passing in as os the object has
            ' to be the same object type. The popular saying GIGO means
            ' Garbage in garbage out.  So if you pass in garbage here
            ' then that is what is going to happen.
            '======================================================================
            ToDoc2 = Me.DeSerialize(strNew, tTODoc2Type)
            Return True

        End Function

        '******************************************************
        ' Classname:        SYTATIAEnvelope
        ' Method:           AddHeaderToEnvelope() As Object
        ' Description:      Sets up the header into the 
        '                   Jury rig
        ' Returns:          Unused (Void" method)
        '******************************************************
        Protected Function AddHeaderToEnvelope()
            Dim fragment_counter As Long
            Dim nodeDE As XmlNode
            Dim sHeader As String
            Dim oDoc As XmlDocument
            Dim node_list As XmlNodeList
            Dim elDocumentEnv As XmlElement

            ' Initialize the subject node
            '----------------------------------------
            Me.header.delivery.message.subject = Me.elSubject


            ' The first step of the process is to get the updated
            ' XML for the header class.  This method simply takes
            ' the updated data within the header class and writes
            ' it to the output envelope's header
            '----------------------------------------------------
            sHeader = Serialize(Me.header)

            ' At this point the node and all of it's child nodes up to the last
            ' level that has a value are present.  No value but empty nodes
            ' are not written.  
            '------------------------------------------------------------
            oDoc = New XmlDocument
            ' XmlSerializer leaves out members that are Nothing, so absent header branches produce
            ' no elements.
            oDoc.LoadXml(sHeader)

            node_list = oDoc.SelectNodes("/*")


            For fragment_counter = 1 To node_list.Count
                If node_list(fragment_counter - 1).Name <> "xml" Then
                    nodeDE = Me.docEnvelope.ImportNode(node_list(fragment_counter - 1), True)
                End If
            Next

            ' Start a simple check to see if the node is already created
            ' If it already exists then we are going to replace the existing
            ' node with this node
            '------------------------------------------------------------------

            elDocumentEnv = Me.docEnvelope.DocumentElement
            If elDocumentEnv Is Nothing = True Then
                ' A new envelope has no root yet. AppendChild moves a node that is already in the
                ' tree, so appending elBiztalk_1 again below does not create a second root.
                Me.docEnvelope.AppendChild(elBiztalk_1)
            End If

            ' The namespace manager holds no prefixes, so these unprefixed paths match only
            ' elements with no namespace. That holds because the constructor creates its elements
            ' without one and FromXML strips the default namespace before loading. The xmlns
            ' attribute added in ToXML is a plain attribute and does not put the elements into a
            ' namespace.
            Dim nsmgr As New XmlNamespaceManager(Me.docEnvelope.NameTable)

            Dim elNewHeader As XmlNode = Me.docEnvelope.SelectSingleNode("/biztalk_1/header", nsmgr)
            Dim elNewBody As XmlNode = Me.docEnvelope.SelectSingleNode("/biztalk_1/body", nsmgr)
            Dim elNewBizTalk As XmlNode = Me.docEnvelope.SelectSingleNode("/biztalk_1", nsmgr)

            ' First build: the header goes in before the body, which fixes their order in the
            ' output.
            If elNewHeader Is Nothing Then
                Me.elBiztalk_1.AppendChild(nodeDE)
                Me.elBiztalk_1.AppendChild(elBody)
                Me.docEnvelope.AppendChild(elBiztalk_1)
            Else
                'Replace the original nodes with the new ones
                Dim nodeNewHeader As XmlNode
                Dim nodeNewBody As XmlNode
                ' nodeDE and elBody are copied again here, and the copies replace the current
                ' header and body, so the old nodes drop out of the tree. For a response envelope
                ' elBody is a new empty element, so this step empties the cloned body.
                nodeNewHeader = Me.docEnvelope.ImportNode(nodeDE, True)
                nodeNewBody = Me.docEnvelope.ImportNode(elBody, True)
                elNewBizTalk.ReplaceChild(nodeNewHeader, elNewHeader)
                elNewBizTalk.ReplaceChild(nodeNewBody, elNewBody)

                Me.elBiztalk_1 = elNewBizTalk
                Me.elHeader = nodeNewHeader
                ' Later AddDocument calls append to elBody, so it must point at the body now in
                ' the tree; without this reassignment they would go to the detached node that was
                ' just replaced. elSubject is not repointed: it stays the source of custom params
                ' and is copied into the header on every call.
                Me.elBody = nodeNewBody
            End If

        End Function

        '==========================================================
        ' Make sure that the header attributes are always initialized
        ' early and quickly.  We don't want to try to initialize
        ' same attribute multiple times in case we have stuff
        ' in multiple methods and different attributes.
        '=========================================================
        Private Function InitElSubject()
            If Me.elSubject Is Nothing = True Then
                ' The element belongs to docEnvelope but is not attached; it reaches the output
                ' only through the header's subject, which AddHeaderToEnvelope sets from
                ' elSubject.
                elSubject = docEnvelope.CreateElement("custom")
            End If
        End Function

        '---------------------------------------------------------
        ' BELOW IS A SAMPLE OF HOW THE CUSTOM PARAMS WILL BE
        ' PLACED INTO OUR ENVELOPE.
        '---------------------------------------------------------
        '    <delivery>
        '      <message>
        '        <subject>
        '          <custom>
        '            ::Client Specific::
        '          </custom>
        '        </subject>
        '      </message>
        '    </delivery>
        '
        '---------------------------------------------------------
        Overrides Sub SetCustomParam(ByVal sParamName As String, ByVal sParamValue As String)
            Dim elParam As XmlElement
            ' NEED TO CREATE THE SUBJECT / CUSTOM STRUCTURE HERE
            ' WE NEED TO MAKE SURE THAT WE SET IT UP
            '----------------------------------------------------------
            InitElSubject()

            ' Params are unique: an existing one gets the new value. sParamName must be a valid
            ' XML element name, or the lookup throws.
            elParam = elSubject.SelectSingleNode(sParamName)
            If elParam Is Nothing Then
                elParam = elSubject.OwnerDocument.CreateElement(sParamName)
                elSubject.AppendChild(elParam)
            End If
            ' The value is stored as text, so "<" and "&" are escaped in the XML.
            elParam.InnerText = Trim(sParamValue)
        End Sub

        '---------------------------------------------------------
        ' BELOW IS A SAMPLE OF HOW THE CUSTOM PARAMS WILL BE
        ' PLACED INTO OUR ENVELOPE.
        '---------------------------------------------------------
        '    <delivery>
        '      <message>
        '        <subject>
        '          <custom>
        '            <Header>
        '              <TrxCode />
        '              <PassKey />
        '            </Header>
        '          </custom>
        '        </subject>
        '      </message>
        '    </delivery>
        '---------------------------------------------------------
        Overrides Sub SetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String, ByVal sParamValue As String)
            Dim elParentNode As XmlNode
            Dim elParam As XmlElement

            InitElSubject()

            'Check to see if the parent cusom node exists, is so use it for the children attributes
            elParentNode = elSubject.SelectSingleNode(sParamNodeName)

            'If eParentNode is nothing then node does not exist so create it
            If elParentNode Is Nothing Then
                elParentNode = elSubject.OwnerDocument.CreateElement(sParamNodeName)
                ' AppendChild returns the node it appended, so this branch covers only a Nothing
                ' return.
                If elSubject.AppendChild(elParentNode) Is Nothing Then
                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Error trying to add custom node ==>" & sParamNodeName, "", "")
                    Throw New System.Exception("Error trying to add custom node ==>" & sParamNodeName)
                End If
            End If

            elParam = elParentNode.SelectSingleNode(sParamName)
            If elParam Is Nothing Then
                elParam = elSubject.OwnerDocument.CreateElement(sParamName)
                elParentNode.AppendChild(elParam)
            End If
            elParam.InnerText = Trim(sParamValue)
        End Sub


        ' Retrieve custom params from the subject node.  NOTE:  if there is more than one param
        ' with the same name then we may get an inconsistent result here.  The child attributes
        ' have to be unique
        Overrides Function GetCustomParam(ByVal sParamName As String) As String
            Dim oNode As XmlNode

            Try
                ' If no custom element was loaded or created, elSubject is Nothing; the resulting
                ' exception is published and the caller gets "". Reading a parameter on a new
                ' envelope therefore publishes an exception.
                oNode = elSubject.SelectSingleNode(sParamName)
                If oNode Is Nothing Then
                    Return ""
                End If

                ' InnerText returns the text with characters escaped on write restored, for
                ' example &amp; as &.
                Return Trim((oNode.InnerText))
            Catch e As Exception
                ExceptionManagement.ExceptionManager.Publish(e)
                Return ""
            End Try
        End Function

        ' This method allows us to do one extra level of depth to the GetCustom Parameter method.
        ' It searches within the parentNode, within the second param passed in and so this is designed to 
        ' search within "Custom", we have to pass "Header", "DynamicData" as first node name
        ' and then the sParam (Name of the node that we are looking for)
        Overrides Function GetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String) As String

            Dim oNode As XmlNode
            Try
                ' The path is parent/child, e.g. BRIRERACore/UniqueID for InternalMessageID.
                oNode = elSubject.SelectSingleNode(sParamNodeName & "/" & sParamName)
                If oNode Is Nothing Then
                    Return ""
                End If
                Return Trim((oNode.InnerText))
            Catch e As Exception
                ExceptionManagement.ExceptionManager.Publish(e)
                Return ""
            End Try
        End Function

        Overrides Function IsWarning() As Boolean
            Return IsWarning(Me)
        End Function

        Overrides Function IsError() As Boolean
            Return IsError(Me)
        End Function

        Overrides Function GetMsgStatus() As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus
            Return GetMsgStatus(Me)
        End Function

        Overrides Function IsError(ByVal sXML As String) As Boolean
            ' ERROR and FATAL both count as errors. GetMsgStatus runs twice, so the text is parsed
            ' into two envelopes.
            Return Not (GetMsgStatus(sXML) = eEnvelopeStatus.eSuccess Or GetMsgStatus(sXML) = eEnvelopeStatus.eWarnings)
        End Function

        Public Overloads Function IsError(ByVal oSytatiaEnv As SYTATIAEnvelope) As Boolean
            Return Not (GetMsgStatus(oSytatiaEnv) = eEnvelopeStatus.eSuccess Or GetMsgStatus(oSytatiaEnv) = eEnvelopeStatus.eWarnings)
        End Function

        Overrides Function IsWarning(ByVal sXML As String) As Boolean
            Return GetMsgStatus(sXML) = eEnvelopeStatus.eWarnings
        End Function

        Overloads Function IsWarning(ByVal oSytatiaEnv As SYTATIAEnvelope) As Boolean
            Return GetMsgStatus(oSytatiaEnv) = eEnvelopeStatus.eWarnings
        End Function

        Overrides Function GetMsgStatus(ByVal sXML As String) As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus
            Dim oSytatiaEnv As SYTATIAEnvelope = New SYTATIAEnvelope
            ' A separate envelope is built from the text, so this envelope's state is not touched.
            oSytatiaEnv.FromXML(sXML)
            Return GetMsgStatus(oSytatiaEnv)
        End Function

        Overloads Function GetMsgStatus(ByVal oSYTATIAEnv As SYTATIAEnvelope) As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus
            Dim eResult As eEnvelopeStatus = eEnvelopeStatus.eSuccess
            Dim lDocCount As Long = 0
            Dim oEnv As SYTATIAEnvelope
            Dim oErrorXML As BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML

            Try
                oEnv = oSYTATIAEnv
                ' The manifest is scanned in order and the first ErrorXML document decides the
                ' result; documents before it set OK. An empty envelope, or one with no ErrorXML,
                ' gives OK. The manifest must hold at least DocumentCount entries.
                For lDocCount = 0 To oSYTATIAEnv.DocumentCount - 1
                    ' Use it to make sure that we have an error xml document within the docs
                    If oEnv.header.manifest.document(lDocCount).name = "ErrorXML" Then
                        Try   ' This should work 90% of the time, but it has the chance to blow upp in another 10% of the cases.
                            ' The body element is serialized and deserialized into the ErrorXML
                            ' class; any exception here, including a mismatch with the class,
                            ' gives Fatal.
                            oErrorXML = CType(oEnv.GetDocumentInternal(lDocCount, GetType(BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML)), BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML)
                            If Not oErrorXML Is Nothing Then   ' We found a document and it maps correctly to an error document 
                                ' Errors outrank warnings within the same ErrorXML document.
                                If oErrorXML.ErrorEntry.Count > 0 Then
                                    eResult = eEnvelopeStatus.eErrors
                                    Exit For
                                ElseIf oErrorXML.WarningEntry.Count > 0 Then
                                    eResult = eEnvelopeStatus.eWarnings
                                    Exit For
                                Else
                                    eResult = eEnvelopeStatus.eSuccess
                                    Exit Function
                                End If
                            Else ' The Error Document type does not map cleanly to the class itself - this is a fatal error
                                eResult = eEnvelopeStatus.eFailed
                                Exit For
                            End If
                        Catch e As Exception
                            ExceptionManagement.ExceptionManager.Publish(e)
                            eResult = eEnvelopeStatus.eFailed   'There is an error when it ideally will be fine.
                            Exit For
                        End Try
                    Else
                        eResult = eEnvelopeStatus.eSuccess
                    End If
                Next
                Return eResult
            Catch e As Exception
                ExceptionManagement.ExceptionManager.Publish(e)
                Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, e.ToString(), "", "")
                Throw (e)
            End Try
        End Function

        Protected Function GetDocumentInternal(ByVal sDocumentName As String, ByVal tType As System.Type, Optional ByVal lDocIndex As Long = 0) As Object
            Return DeSerialize(GetDocumentInternal(sDocumentName, lDocIndex), tType)
        End Function

        '-------------------------------------------------------------------------
        ' Internally used method to GetDocument from the delivery toEnvelope.
        ' Looks up based on the name of the child document.  Make sure that
        ' this is properly initialized
        '-----------------------------------------------------------------------
        Protected Function GetDocumentInternal(ByVal sDocumentName As String, Optional ByVal lDocIndex As Long = 0) As String

            ' Throws when no document matches, since the lookup then returns Nothing.
            Return GetDocumentInternal(sDocumentName, True, lDocIndex).OuterXml

        End Function

        '-------------------------------------------------------------------------
        ' Internally used method to GetDocument from the delivery toEnvelope.
        ' Looks up based on the name of the child document.  Make sure that
        ' this is properly initialized
        '
        ' If you set lReturnedDocIndex then the method will not create or modify
        ' it.  It just populates it.  This param must be set in the method call
        '-----------------------------------------------------------------------

        Protected Function GetDocumentInternal(ByVal sDocumentName As String, ByVal bGetDocAsElement As Boolean, Optional ByVal lDocIndex As Long = 0, Optional ByRef lReturnedDocIndex As Long = -1) As System.Xml.XmlElement
            Dim oElement As System.Xml.XmlElement
            Dim eStatus As eEnvelopeStatus = eEnvelopeStatus.eSuccess

            ' Initializing to long instead of Integer now.  This makes code more scalable.
            ' in the future.  There is infinitesimal performance improvements by using
            ' Integer instead of Long but that would not improve overall performance
            ' of enveloping system at all.  Rather if we run into issues with running out
            ' of scalability and we would use it in this case - use it in this case.
            '------------------------------------------------------------------------------
            Dim lLoop As Long
            ' Counts the manifest entries named sDocumentName seen so far; compared with lDocIndex
            ' to pick the nth entry of that name, zero-based. Example: names A, B, A with
            ' sDocumentName A and lDocIndex 1 match at lLoop 2.
            Dim lRunningLoop As Long = 0

            ' Make sure that the parameters are passed in correctly.  If one is not passed in correctly
            ' then return Nothing.
            If sDocumentName = "" And lDocIndex = -1 Then
                Throw New System.Exception("Invalid parameters specified - sDocumentName = "" And lDocIndex = -1")
            End If

            ' Step 2 - Before we can successfully retrieve a document, we need
            ' to do a little work of verification.  Basically, start with a 
            ' simple document count test assure that the number of documents
            ' in the header manifest matchs the number of documents in the body
            ' If there is not the same number of documents in the body and in
            ' the header, then we have a problem.   More specifically,
            ' the document body and the document header list must always be
            ' of the same length.  What we are trying to accomplish here
            ' is to ensure that the document header and document list  are
            ' both synchronized together.  We must make sure that the document
            ' name body elements matches exactly to the document entries in
            ' the document header list
            ' 
            '================================================================
            If Me.header.manifest.document.Count <> DocumentCount() Then

                ' Manifest and body must stay the same length; every add and the response setup
                ' update both together.
                Throw New System.Exception("Inconsistent Envelope - Document Body count(" & Me.DocumentCount() & ") does not match header manifest document count (" & Me.header.manifest.document.Count & ")")

            ElseIf DocumentCount() = 1 Then

                ' Document name checking is handled in the BRIRERAFunctions utility class
                oElement = GetDocumentInternal(0, True)
                ' With one document, that document is returned whatever sDocumentName and
                ' lDocIndex are.
                Return oElement

            Else

                ' This would be the first point where we would want
                ' to start looping.  SINCE IT IS POSSIBLE THAT THERE ARE
                ' MULTIPLE DOCUMENTS WITH THE SAME SCHEMA TYPE 
                ' WITHIN THE ENVELOPE, AND THAT WE WANT DOCUMENTS
                ' IN REVERSE ORDER. WE WANT TO BE SURE THAT EVERY
                ' ENTRY IN THE  MANIFEST THAT FALLS INTO THE SEARCH
                ' BAND IS AN EXACT MATCH TO EVERY DOCUMENT IN THE 
                ' ENVELOPES BODY.  This additional level of checking
                ' may not have been necessary if the sDocumentName was
                ' not set to null in the class calls.  Basically, if they
                ' opt to pass in nothing and we are using similar class
                ' setup steps then there will be NO LOOPING 
                '=======================================================
                Try
                    ' And binds tighter than Or in the test below: with an empty name every entry
                    ' qualifies, otherwise only entries whose trimmed manifest name equals
                    ' sDocumentName exactly, case included. If no entry qualifies, the loop ends
                    ' and the function returns Nothing.
                    For lLoop = 0 To DocumentCount() - 1
                        ' ALL THE FIRST FEW PARAMETERS ARE FOR SIMPLE 
                        ' PREREQ VALIDATION.  WE QUICKLY BUILD UP TO 
                        ' MORE COMPLICATED VALIDATION AS WE GO DOWN THE 
                        ' LIST OF VALIDATION LOGIC.  WE WANT TO BE
                        ' SURE THAT LOOP COUNTERS ARE ALWAYS CORRECT
                        ' AND THAT THEY WORK THE WAY WE EXPECT TO
                        ' '
                        ' Condition number 1 - We want to make sure that the name 
                        ' of the particular document name matchs the one
                        ' we gave.  This is simple validation.  This could be inline
                        ' within the other tests but in that case the inline
                        ' tests would get unnecessarily complicated.  And
                        ' it is more important to have very clear extremely
                        ' well documented logic then a small amount of
                        ' extra code
                        '===========================================================
                        If sDocumentName = "" And lDocIndex <> -1 Or Me.header.manifest.document(lLoop).name.Trim() = sDocumentName Then   ' Condition number 2 - Bad request.
                            ' Inside opf this little condition we want to evaluate our logic
                            ' when falls into the input criteria
                            '====================================================================
                            If sDocumentName = "" Then
                                Try  ' This is kind of an Inline if or ALTERNATE logic.  If the Getdocument
                                    ' call fails then we continue the loop
                                    oElement = GetDocumentInternal(lDocIndex, True)
                                    ' With an empty name, lDocIndex is taken as a body index, so
                                    ' an index in range returns on the first pass.
                                    If Not oElement Is Nothing Then   ' Document name checking is
                                        'handled in the BRIRERAFunctions utility class
                                        'index will always equal lDocIndex 
                                        lReturnedDocIndex = lLoop
                                        Return oElement
                                    End If
                                    ' An index out of range is logged and the loop goes on;
                                    ' eStatus is not returned.
                                    eStatus = eEnvelopeStatus.eWarnings
                                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Index out of range", "", "")
                                Catch
                                    ' We want to continue the test
                                    '=============================
                                End Try
                            ElseIf lRunningLoop = lDocIndex Then
                                ' Igore Docs in the OLD system taht do not match the docname

                                Try  ' This is a consistency check.  It should never blow up but it might
                                    '=========================================================================

                                    'Set the return value to the first loop found for passed in name
                                    'identical to index

                                    oElement = GetDocumentInternal(lLoop, True)
                                    If Not oElement Is Nothing Then  ' Document name checking is
                                        'handled in BRIRERAFunctions utility class
                                        lReturnedDocIndex = lLoop
                                        'the body index of the nth document of that name
                                        Return oElement
                                    End If
                                    eStatus = eEnvelopeStatus.eFailed
                                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Inconsistent Envelope - Body does not match header - ", "", "")
                                    ' This throw is caught by the Catch below and again by the
                                    ' outer Catch, so the failure is published and logged at both
                                    ' levels before it reaches the caller.
                                    Throw New System.Exception("Inconsistent Envelope - Body does not match header - ")
                                Catch e As Exception
                                    ExceptionManagement.ExceptionManager.Publish(e)
                                    eStatus = eEnvelopeStatus.eFailed
                                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Inconsistent Envelope - Body does not match header - " & e.ToString(), "", "")
                                    Throw e
                                End Try
                            End If
                            ' This is a simple counter to determine what document
                            ' we worked on.  This is an index method implemented
                            ' parallel to the for - next loop.
                            '============================================
                            lRunningLoop = lRunningLoop + 1
                        End If
                    Next
                Catch e As Exception
                    ExceptionManagement.ExceptionManager.Publish(e)
                    Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Inconsistent Envelope - Body does not match header - " & e.ToString(), "", "")
                    Throw e
                End Try
            End If

        End Function

        '-------------------------------------------------------
        ' Verifies that the envelope is the correct type of
        ' envelope.  The code block is just to verify that the
        ' node name and the schema match.  More checks can be added
        ' as necessary.  This is an extremely weak check
        '------------------------------------------------------
        Overrides Function IsCorrectEnvelopeType(ByVal sXML As String) As Boolean
            Try
                Dim oXmlDoc As New System.Xml.XmlDocument
                oXmlDoc.XmlResolver = Nothing
                oXmlDoc.LoadXml(sXML)

                ' Only the raw input is checked: the root must be biztalk_1 in the namespace
                ' urn:schemas-biztalk-org:biztalk:biztalk_1, as ToXML writes it. A biztalk_1 root
                ' in another namespace reaches the end of the function, which returns the Boolean
                ' default, False.
                If oXmlDoc.DocumentElement.Name = "biztalk_1" Then
                    If oXmlDoc.DocumentElement.NamespaceURI = "urn:schemas-biztalk-org:biztalk:biztalk_1" Then
                        Return True
                    End If
                Else
                    Return False
                End If
            Catch e As Exception
                Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_FATAL, "Error Parsing envelope:" & e.Message, "", "")
                Return False
            End Try
        End Function

        Overrides Function GetEnvelopeNodeName(Optional ByVal sXML As String = "") As Boolean
        End Function

        Overrides Function GetEnvelopeNameSpace(Optional ByVal sXML As String = "") As Boolean
        End Function

        Overrides Function GetEnvelopeVersion(Optional ByVal sXML As String = "") As Boolean
        End Function

        Overrides Function GetEnvelopeType(Optional ByVal sXML As String = "", Optional ByRef oEnvOut As BRIRERA.Core.Interfaces.Envelope.IEnvelopeProvider = Nothing) As String
            ' Without input, the type name of this envelope is returned rather than one detected
            ' from XML.
            If sXML = "" Then
                Return m_csEnvelopeName
            Else
                Return MyBase.GetEnvelopeType(sXML, Nothing)
            End If
        End Function

        Overrides ReadOnly Property XMLSchemaName() As String
            Get
                'Null out envelope if empty
                If Me.lNumDocs <= 0 Then
                    Return ""
                Else
                    ' The schema name is the root element name of the first body document.
                    Return Trim(Me.GetDocument(0, False).GetAsXMLDocument(False).DocumentElement.Name.Trim)
                End If
            End Get
        End Property

        Public Overrides Function CreateResponse() As BRIRERA.Core.Interfaces.Envelope.IEnvelope
            Dim responseEnv As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope
            'We need to copy the envelope first
            Dim oEnv As SYTATIAEnvelope = CType(Me.Clone, SYTATIAEnvelope)

            'Configure for response
            oEnv.header.delivery.message.sent = BRIRERA.Core.Util.Timer.NowAsString()
            ' The new body element is detached; on the response's next ToXML, AddHeaderToEnvelope
            ' copies it in place of the cloned body, so the response carries no documents.
            oEnv.elBody = oEnv.docEnvelope.CreateElement("body")
            ' The manifest lists and lNumDocs are cleared together so they match the empty body.
            ' Sender and recipient are copied unchanged; nothing here swaps them.
            oEnv.header.manifest.attachment.Clear()
            oEnv.header.manifest.document.Clear()
            oEnv.lNumDocs = 0

            'Create outter envelope
            responseEnv = New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope()
            responseEnv.SetInternalEnvelope(oEnv)
            responseEnv.DefaultEnvelopeType = m_csEnvelopeName

            Return responseEnv
        End Function

        Overrides Function Clone() As Object
            Dim oEnv As SYTATIAEnvelope = New SYTATIAEnvelope
            ' Copies by XML round trip, so only what ToXML writes is copied; the public sequence
            ' field is not. It also runs ToXML on this envelope, rebuilding its header first.
            oEnv.FromXML(Me.ToXML())
            Return oEnv
        End Function

        ' The Context to run the environment under.
        ' Returns the to/state/process value with any trailing period removed
        Public Overrides Property Context() As String
            Get
                ' A missing to or state node throws here; unlike the reference ID getters there is
                ' no catch.
                Return Utils.TrimStr(Trim(Me.header.delivery.to.state.process), ".") ' Trim period from end of string
            End Get
            Set(ByVal Value As String)
                Me.header.delivery.to.state.process = Trim(Value)
            End Set
        End Property

        ' Functions not used in the EAI Suite - just returns an empty string.  These methods already
        ' exist as part of the newer IEnvelopeProvider interface methods.  May have to remove the additional
        ' interface methods later and standardize on the original IEnvProvider interface methods.
        Public Overrides Property SystemName() As String
            Get

            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        Public Overrides Property SystemType() As String
            Get

            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        Public Overrides Property SystemVersion() As String
            Get

            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overrides Property CallSynchronizationType() As String
            Get
                ' Stored as a custom param under BRIRERACore; an unset value reads as "".
                Return Me.GetCustomParam("BRIRERACore", "RunAsyncOnSync")
            End Get
            Set(ByVal Value As String)
                Me.SetCustomParam("BRIRERACore", "RunAsyncOnSync", Trim(Value))
            End Set
        End Property

        Public Overrides Property ToAddressType() As String
            Get
                Dim sTemp As String = Me.GetCustomParam("BRIRERACore", "ToAddressTransportType")
                If sTemp = "" Then
                    ' InStr gives 0 for a Nothing address, so an unset address gives "".
                    If InStr(Me.header.delivery.to.address, ":") = 0 Then
                        sTemp = ""
                    Else
                        ' Without an explicit ToAddressTransportType, the type is the address text
                        ' before the first colon: "FTP:host/in" gives "FTP". An address with no
                        ' colon has no type.
                        sTemp = Me.header.delivery.to.address.Substring(0, Me.header.delivery.to.address.IndexOf(":"))
                    End If
                End If

                Return Trim(sTemp)
            End Get
            Set(ByVal Value As String)
                ' A type stored here as a custom param takes precedence over the one the getter
                ' derives from the address.
                Me.SetCustomParam("BRIRERACore", "ToAddressTransportType", Trim(Value))
            End Set
        End Property

        Public Overrides Property FromAddressType() As String
            Get
                Dim sTemp As String = Me.GetCustomParam("BRIRERACore", "FromAddressTransportType")
                If sTemp = "" Then
                    If InStr(Me.header.delivery.from.address, ":") = 0 Then
                        sTemp = ""
                    Else
                        ' Same derivation as ToAddressType: the text before the first colon, and
                        ' an address with no colon has no type.
                        sTemp = Me.header.delivery.from.address.Substring(0, Me.header.delivery.from.address.IndexOf(":"))
                    End If
                End If
                Return Trim(sTemp)
            End Get
            Set(ByVal Value As String)
                Me.SetCustomParam("BRIRERACore", "FromAddressTransportType", Value)
            End Set
        End Property

    End Class 'SYTATIAEnvelope

End Namespace 'end namespace

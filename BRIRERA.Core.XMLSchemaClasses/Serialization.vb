' XMLUtil converts objects to and from XML text with XmlSerializer and re-indents XML. It also
' validates an XML fragment against an XSD file: the validating reader reports each problem to
' ValidationEventHandler, which appends it to the shared m_Results field, and the collected
' messages are then logged and usually raised as an exception. The Handshake enum fixes the XML
' text of its two values. Envelope is a facade over an IEnvelopeProvider held in m_Envelope, and
' nearly every member simply forwards to it. Its constructors, init and FromXML decide which
' provider to create: either by the default type name or from the XML being loaded.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.Reflection
Imports System.Collections.Generic
Imports BRIRERA.Core.Interfaces.Envelope
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports BRIRERA.Core.Util
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Interfaces.Logging
Imports System.Configuration

''' <summary>
''' This module provides re-usable functionality for the XML Schema Classes area
''' </summary>
Public Class XMLUtil
    ''' <summary>
    ''' Collects validation messages as ValidationError elements while ValidateXMLAgainstXSD runs.
    ''' The method resets it first and the handler appends to it. Because it belongs to the
    ''' instance, two validations running at once on one XMLUtil would write into the same text.
    ''' </summary>
    Private m_Results As String
    ''' <summary>
    ''' Builds a serializer for the runtime type of the argument, so passing Nothing fails at
    ''' GetType. Writes through a UTF-8 StreamWriter into memory, then decodes those bytes back into
    ''' a string.
    ''' </summary>
    Public Function Serialize(ByVal oObjectToSerialize As Object) As String
        Dim xmlSer As XmlSerializer = New XmlSerializer(oObjectToSerialize.GetType)
        Dim mem As New MemoryStream() ' create the stream
        Dim writer As New StreamWriter(mem, New UTF8Encoding())

        ' serialize to the stream

        xmlSer.Serialize(writer, oObjectToSerialize)
        ' ToArray copies the whole buffer whatever the stream's position, so the string holds
        ' everything the serializer wrote.
        Dim arr() As Byte = mem.ToArray()
        ' This is the string you want.
        Dim strXML As String = System.Text.UTF8Encoding.UTF8.GetString(arr)

        mem.Flush()
        mem.Close()

        Return strXML
    End Function
    ''' <summary>
    ''' The serializer is built for tType, so the root element of the text must be the one
    ''' XmlSerializer expects for that type, or Deserialize throws InvalidOperationException.
    ''' Callers cast the returned Object to tType.
    ''' </summary>
    Public Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As System.Type) As Object
        Dim reader As New StringReader(sXMLStringToDeSerialize)

        Dim xmlDeSer As New XmlSerializer(tType)
        Dim oDeserialized As Object
        oDeserialized = xmlDeSer.Deserialize(reader)

        Return oDeserialized
    End Function

    ''' <summary>
    ''' Parses the stream into a DOM and writes it back out through an indenting XmlTextWriter over
    ''' a UTF-8 StreamWriter, then decodes the bytes. Malformed XML fails in Load with an
    ''' XmlException.
    ''' </summary>
    Public Function PrettyFormatXML(ByVal oStream As MemoryStream, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
        ' Open the XML doc
        Dim xmlDoc As New XmlDocument

        ' Load reads from the stream's current position. This is why the string overload rewinds
        ' to 0 before calling here.
        xmlDoc.Load(oStream)

        ' Write the Xml content into a memory stream
        Dim ms As New MemoryStream
        Dim sw As New StreamWriter(ms, New UTF8Encoding())
        Dim xw As New System.Xml.XmlTextWriter(sw)
        ' XmlTextWriter indents by two spaces by default. For example, "<a><b/></a>" comes back as
        ' <a>, then <b /> on its own line indented two spaces, then </a>.
        xw.Formatting = System.Xml.Formatting.Indented
        'Save the xml content into MS with the formatting.
        xmlDoc.Save(xw)

        'Turn MS into a string and return
        Dim strPrettyXML As String = System.Text.UTF8Encoding.UTF8.GetString(ms.ToArray)

        ms.Flush()
        ms.Close()
        Return strPrettyXML

    End Function
    ''' <summary>
    ''' Turns the string into UTF-8 bytes in a fresh memory stream and hands it to the stream
    ''' overload.
    ''' </summary>
    Public Function PrettyFormatXML(ByVal sXML As String, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
        Dim ms As New System.IO.MemoryStream
        Dim byteUnicodeText() As Byte
        byteUnicodeText = System.Text.UTF8Encoding.UTF8.GetBytes(sXML)
        ms.Write(byteUnicodeText, 0, byteUnicodeText.Length)
        ' Without rewinding, Load would start after the bytes just written and find no root
        ' element.
        ms.Position = 0
        Return PrettyFormatXML(ms, bXMLDOMParseFirst)
    End Function
    ''' <summary>
    ''' An XmlTextWriter given Nothing as its encoding writes UTF-8, which matches the UTF8 decoding
    ''' below.
    ''' </summary>
    Public Function GetXMLAsString(ByVal oDoc As XmlDocument) As String
        Dim stream As New MemoryStream
        Dim xmltextwriter As New XmlTextWriter(stream, Nothing)
        oDoc.Save(xmltextwriter)
        Dim ue As System.Text.Encoding = System.Text.UTF8Encoding.UTF8
        Dim content As String = ue.GetString(stream.ToArray)
        Return content
    End Function

    ''' <summary>
    ''' Parses sXmlToValidate as an element fragment, wraps it in a validating reader that holds the
    ''' schema at sXSDPath under that schema's targetNamespace, and loads it into a DOM so every
    ''' node is checked. Loading failures are published, logged and rethrown. Collected validation
    ''' messages are logged one by one and raised as ESBXSDException unless configuration says to
    ''' ignore them. Every path that returns gives True.
    ''' </summary>
    Public Function ValidateXMLAgainstXSD(ByVal sXSDPath As String, ByVal sXmlToValidate As String, Optional ByVal sErrors As String = "") As Boolean
        Dim oXml As XmlDocument
        Dim oXmlReader As XmlTextReader
        Dim sSchemaNamespace As String

        ' Cleared so that messages from an earlier call on the same instance are not counted
        ' again.
        m_Results = ""

        Dim objNameTable As NameTable = New NameTable
        Dim objNsMgr As XmlNamespaceManager = New XmlNamespaceManager(objNameTable)
        ' A parser context with an empty namespace manager lets the reader constructor below take
        ' the string as XML content rather than as a file path or URL.
        Dim objContext As XmlParserContext = New XmlParserContext(Nothing, _
                                        objNsMgr, Nothing, XmlSpace.None)

        ' This overload parses the first argument as markup in element-fragment mode. In contrast,
        ' the one-argument XmlTextReader used for the schema below treats its string as a
        ' location.
        oXmlReader = New XmlTextReader(sXmlToValidate, XmlNodeType.Element, objContext)

        Dim oXmlValidator As XmlValidatingReader = New XmlValidatingReader(oXmlReader)

        oXml = New XmlDocument

        ' With a handler attached, each schema error is reported here and reading continues.
        ' Without one, the validating reader would throw XmlSchemaException at the first error,
        ' and only that one would be seen.
        AddHandler oXmlValidator.ValidationEventHandler, AddressOf ValidationEventHandler

        Try
            ' Load the XML Schema
            Dim oSchema As New XmlDocument
            ' The schema is loaded as a DOM only to read its targetNamespace attribute. A schema
            ' without that attribute makes Attributes return Nothing, and the resulting
            ' NullReferenceException lands in the Catch below.
            oSchema.Load(sXSDPath)
            sSchemaNamespace = oSchema.DocumentElement.Attributes("targetNamespace").Value

            ' Now add a schema to the collection
            Dim myXmlSchema As XmlTextReader = New XmlTextReader(sXSDPath)
            ' Add reads the whole schema from the reader, so closing that reader right afterwards
            ' does not affect the registered schema.
            oXmlValidator.Schemas.Add(sSchemaNamespace, myXmlSchema)
            myXmlSchema.Close()

            ' Do not resolve external entities or DTDs referenced by the input; set on the
            ' wrapped reader, since Mono drops the added schema when the validator has none.
            oXmlReader.XmlResolver = Nothing

            ' Load pulls the entire fragment through the validating reader. This is the step that
            ' raises the validation events.
            oXml.Load(oXmlValidator)

            oXmlValidator.Close()
            oXmlReader.Close()
        Catch ex As Exception
            ' Covers unreadable schema files, a missing targetNamespace and malformed input. The
            ' exception is published, recorded in m_Results, logged and rethrown, so the
            ' message-parsing branch below runs only for validation events.
            ExceptionManager.Publish(ex)
            m_Results &= " *** Error loading schema" & ex.ToString
            Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, m_Results, "", "")
            Throw ex
        End Try
        ' The escaped ValidationError elements are wrapped in one xsd root so they parse as a
        ' single document. For example, messages A and B become
        ' "<xsd><ValidationError>A</ValidationError><ValidationError>B</ValidationError></xsd>"
        ' and log as "XSD ERROR - A" and "XSD ERROR - B".
        If m_Results <> "" Then
            Dim sMessage As String = "XSD Error when validating input to XSL translation against schema found at " & sXSDPath & " - error details follow:"
            Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, sMessage, "", "")
            Dim i As Integer
            Dim xml As String = "<xsd>" & m_Results & "</xsd>"
            Dim xmlDoc As New Xml.XmlDocument()
            xmlDoc.PreserveWhitespace = True

            Dim el As XmlNodeList
            xmlDoc.LoadXml(xml)
            el = xmlDoc.GetElementsByTagName("ValidationError")
            For i = 0 To el.Count - 1
                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "XSD ERROR - " & el(i).InnerText, "", "")
            Next
            ' The complete input goes to the log at debug level only after the individual errors
            ' have been written.
            Logger.LogError(LogDefs.eLogLevel.eLOG_DEBUG, "XML file was : " & sXmlToValidate, "", "")
            sMessage = "XSD Error when valicating input to XSL translation against " & sXSDPath & " - error details written to LOG.                          "
            ' Only the exact setting "1" suppresses the exception. A missing key gives Nothing,
            ' which VB compares as unequal to "1", so the exception is thrown.
            If ConfigurationManager.AppSettings("BRIRERA.e4Envelope.IgnoreInputSchemaValidationErrors") <> "1" Then Throw New BRIRERA.Core.Util.ESBXSDException(sMessage)
            Return True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Each message becomes its own ValidationError element, escaped as text, which is parsed
    ''' back out after the load finishes.
    ''' </summary>
    Public Sub ValidationEventHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        m_Results &= "<ValidationError>" & EscapeXmlString(args.Message) & "</ValidationError>"
    End Sub
End Class


Namespace Handshake
    Public Delegate Sub DepthFirstTraversalDelegate(ByVal instance As Object, ByVal parent As Object, ByVal context As Object)


    ''' <summary>
    ''' XmlEnum pins the serialized text to "Failed" and "Succeeded". Renaming a member leaves the
    ''' XML unchanged only while the attribute text stays the same.
    ''' </summary>
    <System.SerializableAttribute()> _
    Public Enum Value

        <System.Xml.Serialization.XmlEnumAttribute("Failed")> _
        Failed

        <System.Xml.Serialization.XmlEnumAttribute("Succeeded")> _
        Succeeded

    End Enum
End Namespace

Namespace BRIRERAEnvelope
    ''' <summary>
    ''' Every data operation forwards to m_Envelope. This class itself decides only which provider
    ''' instance to create and when to replace it.
    ''' </summary>
    <System.SerializableAttribute()> _
    Public Class Envelope : Inherits EnvelopeBase
        Implements IEnvelope


        ''' <summary>
        ''' Runs init with no XML. Because no provider exists yet, init creates one from
        ''' m_sDefaultEnvelopeType by name.
        ''' </summary>
        Public Sub New()
            init()

        End Sub
        ''' <summary>
        ''' lDummyParam is never read. The string here is an envelope type name, stored before init
        ''' so that init creates that provider type.
        ''' </summary>
        Public Sub New(ByVal sEnvType As String, ByVal lDummyParam As Long)
            m_sDefaultEnvelopeType = sEnvType
            init()
        End Sub
        ''' <summary>
        ''' Chooses the provider implementation from the XML itself through
        ''' GetEnvelopeImplementation, then lets that provider parse it.
        ''' </summary>
        Public Sub New(ByVal sEnvXML As String)
            m_Envelope = GetEnvelopeImplementation(sEnvXML)

            m_Envelope.FromXML(sEnvXML)
        End Sub
        ''' <summary>
        ''' Passing OuterXml to init makes it choose a provider that matches the document's content.
        ''' The provider then loads from the DOM directly rather than from the text.
        ''' </summary>
        Public Sub New(ByVal oEnvXMLDoc As XmlDocument)
            init(oEnvXMLDoc.OuterXml)
            m_Envelope.FromXMLDocument(oEnvXMLDoc)
        End Sub
        ''' <summary>
        ''' Takes the provider and default type name that the other envelope exposes, without
        ''' running init.
        ''' </summary>
        Public Sub New(ByVal iEnv As IEnvelope)
            SetInternalEnvelope(iEnv.GetInternalEnvelope)
            DefaultEnvelopeType = iEnv.DefaultEnvelopeType
        End Sub
        ''' <summary>
        ''' Rebuilds only when there is no provider yet or XML is supplied. New() with no provider
        ''' creates the default type. AddDocument's init() call with a provider already present does
        ''' nothing, so existing documents survive. FromXML(xml) always replaces the provider with
        ''' one chosen from that xml.
        ''' </summary>
        Protected Overrides Sub init(Optional ByVal sEnvXML As String = "")
            If m_Envelope Is Nothing Or sEnvXML <> "" Then
                MyBase.init()
                If sEnvXML = "" Then
                    m_Envelope = CType(CreateObjectByStringName(m_sDefaultEnvelopeType, ""), IEnvelopeProvider)
                Else
                    m_Envelope = GetEnvelopeImplementation(sEnvXML)
                End If
            End If

        End Sub
        ''' <summary>
        ''' The Type overloads match documents by the type's short Name only. Two classes with the
        ''' same name in different namespaces therefore find the same documents.
        ''' </summary>
        Overloads Function GetDocument(ByVal tDocumentName As System.Type, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelope.GetDocument
            Return m_Envelope.GetDocument(tDocumentName.Name, bCopyDocument)
        End Function
        Overloads Function GetDocument(ByVal tDocumentName As System.Type, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelope.GetDocument
            Return m_Envelope.GetDocument(tDocumentName.Name, lIndex, bCopyDocument)

        End Function

        ''' <summary>
        ''' The provider's result must be an InlineDocument, or CType throws InvalidCastException.
        ''' GetAsObject then turns the document into an instance of tDocumentName.
        ''' </summary>
        Overloads Function GetDocumentAsObject(ByVal tDocumentName As System.Type, Optional ByVal bCopyDocument As Boolean = False) As Object Implements IEnvelope.GetDocumentAsObject
            Dim oDocIn As InlineDocument = CType(m_Envelope.GetDocument(tDocumentName.Name, bCopyDocument), InlineDocument)
            If oDocIn Is Nothing OrElse oDocIn.GetAsXMLDocument Is Nothing Then
                ' The provider hands back an empty document when no document matches. Fails
                ' with the full type name, so the caller never receives Nothing from this overload.
                Throw New Exception("There is no document in the envelope available with the following details:" & tDocumentName.FullName)
            Else
                Return oDocIn.GetAsObject(tDocumentName, False)
            End If
        End Function
        ''' <summary>
        ''' Chains the provider lookup straight into GetAsObject, so the document at lIndex is
        ''' returned as an object of tDocumentName.
        ''' </summary>
        Overloads Function GetDocumentAsObject(ByVal tDocumentName As System.Type, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Object Implements IEnvelope.GetDocumentAsObject
            Return m_Envelope.GetDocument(tDocumentName.Name, lIndex, bCopyDocument).GetAsObject(tDocumentName, False)
        End Function
        Overloads Function GetDocument(ByVal tDocumentName As System.Type, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelope.GetDocument
            Return m_Envelope.GetDocument(tDocumentName.Name, lIndex, lReturnedDocIndex, bCopyDocument)
        End Function

        Public Function PrettyFormatXML(ByVal oStream As System.IO.MemoryStream, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String Implements BRIRERA.Core.Interfaces.Envelope.IEnvelope.PrettyFormatXML

            Return m_Envelope.PrettyFormatXML(oStream, bXMLDOMParseFirst)

        End Function
        Public Function PrettyFormatXML(ByVal sXML As String, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String Implements BRIRERA.Core.Interfaces.Envelope.IEnvelope.PrettyFormatXML
            Return m_Envelope.PrettyFormatXML(sXML, bXMLDOMParseFirst)
        End Function

        ''' <summary>
        ''' The message type is the provider's XMLSchemaName.
        ''' </summary>
        Public ReadOnly Property MessageType() As String Implements IEnvelope.MessageType
            Get
                Return m_Envelope.XMLSchemaName
            End Get
        End Property

        ''' <summary>
        ''' Setting XML goes through FromXML, which can replace the provider with one that matches
        ''' the new text.
        ''' </summary>
        Public Property XML() As String Implements IEnvelope.XML
            Get
                Return ToXML()
            End Get
            Set(ByVal Value As String)
                FromXML(Value)
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this derived flag out of any XmlSerializer output for the class.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overrides ReadOnly Property AttachmentsExist() As Boolean
            Get
                Return m_Envelope.AttachmentsExist
            End Get
        End Property

        Public Overrides Sub SwapToAndFromAddresses() Implements IEnvelope.SwapToAndFromAddresses
            MyBase.SwapToAndFromAddresses()
        End Sub


        Public Overrides Sub SetInternalEnvelope(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelopeProvider) Implements IEnvelope.SetInternalEnvelope
            MyBase.SetInternalEnvelope(oEnv)
        End Sub

        Public Overrides Function GetInternalEnvelope() As BRIRERA.Core.Interfaces.Envelope.IEnvelopeProvider Implements IEnvelope.GetInternalEnvelope
            Return MyBase.GetInternalEnvelope
        End Function

        Public Overrides Property DefaultEnvelopeType() As String Implements IEnvelope.DefaultEnvelopeType
            Get
                Return MyBase.DefaultEnvelopeType
            End Get
            Set(ByVal Value As String)
                MyBase.DefaultEnvelopeType = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies by round-tripping through XML text. The new envelope starts with a default
        ''' provider, and its FromXML then swaps in one chosen from this envelope's XML. State that
        ''' ToXML does not write out is not carried over.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim oNew As Envelope
            oNew = New Envelope
            Dim sXMl As String = Me.ToXML
            oNew.FromXML(sXMl)
            Return oNew
        End Function

        Public Overrides Function CopyDocumentSection(ByVal FromDoc1 As Object, _
                                                     ByVal tFromDoc1Type As System.Type, _
                                                     ByRef ToDoc2 As Object, _
                                                     ByVal tTODoc2Type As System.Type) As Boolean
            Return m_Envelope.CopyDocumentSection(FromDoc1, tFromDoc1Type, ToDoc2, tTODoc2Type)

        End Function


        ''' <summary>
        ''' Serialization here goes through the provider rather than XMLUtil, so the output format
        ''' is whatever the provider produces.
        ''' </summary>
        Public Overrides Function Serialize(ByVal oObjectToSerialize As Object) As String


            Return m_Envelope.Serialize(oObjectToSerialize)

        End Function
        Public Overloads Overrides Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As System.Type) As Object


            Return m_Envelope.DeSerialize(sXMLStringToDeSerialize, tType)
        End Function


        Public Overrides Function DocumentCount() As Long
            Return m_Envelope.DocumentCount()
        End Function


        ''' <summary>
        ''' init runs first so the provider type matches the incoming XML before it is parsed. With
        ''' an empty string, init keeps the current provider, or creates the default one if there is
        ''' none.
        ''' </summary>
        Public Overrides Sub FromXML(ByVal sXML As String)
            init(sXML)

            m_Envelope.FromXML(sXML)

        End Sub


        Public Overloads Overrides Function GetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String) As String

            Return m_Envelope.GetCustomParam(sParamNodeName, sParamName)
        End Function
        Public Overloads Overrides Function GetCustomParam(ByVal sParamName As String) As String
            Return m_Envelope.GetCustomParam(sParamName)
        End Function
        ''' <summary>
        ''' init() only guarantees that a provider exists. An existing provider is kept, so earlier
        ''' documents stay in place.
        ''' </summary>
        Public Overloads Overrides Function AddDocument(ByVal oEnvDoc As BRIRERA.Core.Interfaces.Envelope.IInlineDocument, Optional ByVal bCopyDocument As Boolean = False) As Long
            init()
            Return m_Envelope.AddDocument(oEnvDoc, bCopyDocument)
        End Function
        Public Overloads Overrides Function AddDocument(ByVal oEnvDoc As IInlineDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long
            init()
            Return m_Envelope.AddDocument(oEnvDoc, lDocumentIndex, bCopyDocument)
        End Function

        Public Overloads Overrides Function GetDocument(ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument

            Return m_Envelope.GetDocument(lIndex, bCopyDocument)
        End Function


        Public Overloads Overrides Function GetDocument(ByVal sDocumentName As String, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument

            Return m_Envelope.GetDocument(sDocumentName, bCopyDocument)
        End Function


        Public Overloads Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument


            Return m_Envelope.GetDocument(sDocumentName, lIndex, bCopyDocument)
        End Function


        Public Overloads Overrides Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As BRIRERA.Core.Interfaces.Envelope.IInlineDocument


            Return m_Envelope.GetDocument(sDocumentName, lIndex, lReturnedDocIndex, bCopyDocument)
        End Function

        Public Overrides Function AddAttachment(ByVal sAttachmentName As String, _
                                                  ByVal sAttachmentPath As String, _
                                                  ByVal lIndex As Long, ByVal sType As String) As Long

            Return m_Envelope.AddAttachment(sAttachmentName, sAttachmentPath, lIndex, sType)
        End Function
        Public Overrides Function GetAttachment(ByVal lIndex As Long) As BRIRERA.Core.Interfaces.Envelope.IAttachment

            Return m_Envelope.GetAttachment(lIndex)
        End Function

        Public Overrides Function GetCustomParams() As System.Collections.IList

            Return m_Envelope.GetCustomParams
        End Function

        Public Overrides Sub ClearCustomParams()

            m_Envelope.ClearCustomParams()
        End Sub

        Public Overrides Function GetAttachments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IAttachment)

            Return m_Envelope.GetAttachments
        End Function

        Public Overrides Function GetDocuments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IInlineDocument)

            Return m_Envelope.GetDocuments
        End Function

        Public Overrides Function GetMsgStatus(ByVal sXML As String) As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus

            Return m_Envelope.GetMsgStatus(sXML)

        End Function
        Public Overrides Function IsError(ByVal sXML As String) As Boolean
            Return m_Envelope.IsError(sXML)
        End Function
        Public Overrides Function IsError() As Boolean
            Return m_Envelope.IsError()
        End Function
        Public Overrides Function IsWarning() As Boolean
            Return m_Envelope.IsWarning()
        End Function

        Public Overrides Function GetMsgStatus() As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus

            Return m_Envelope.GetMsgStatus()
        End Function

        Public Overrides Function IsWarning(ByVal sXML As String) As Boolean

            Return m_Envelope.IsWarning(sXML)
        End Function

        Public Overrides Sub SetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String, ByVal sParamValue As String)

            m_Envelope.SetCustomParam(sParamNodeName, sParamName, sParamValue)
        End Sub

        Public Overrides Sub SetCustomParam(ByVal sParamName As String, ByVal sParamValue As String)

            m_Envelope.SetCustomParam(sParamName, sParamValue)
        End Sub

        Public Overrides Function ToString() As String

            Return m_Envelope.ToString
        End Function

        Public Overrides Function ToXML() As String

            Return m_Envelope.ToXML
        End Function

        Public Overrides Function ToXMLDocument() As System.Xml.XmlDocument

            Return m_Envelope.ToXMLDocument
        End Function

        Public Overrides Sub FromXMLDocument(ByVal oXML As System.Xml.XmlDocument)

            m_Envelope.FromXMLDocument(oXML)
        End Sub

        ''' <summary>
        ''' Returns a clone built from this envelope's XML, so changes to the result do not touch
        ''' this instance.
        ''' </summary>
        Public Overrides Function ToBRIRERAEnvelope() As BRIRERA.Core.Interfaces.Envelope.IEnvelope

            Return CType(Me.Clone, IEnvelope)
        End Function

        Public Overrides Function IsCorrectEnvelopeType(ByVal sXML As String) As Boolean

            Return m_Envelope.IsCorrectEnvelopeType(sXML)
        End Function

        Public Overrides Function GetEnvelopeNodeName(Optional ByVal sXML As String = "") As Boolean

            Return m_Envelope.GetEnvelopeNodeName(sXML)
        End Function

        Public Overrides Function GetEnvelopeNameSpace(Optional ByVal sXML As String = "") As Boolean

            Return m_Envelope.GetEnvelopeNameSpace(sXML)
        End Function

        Public Overrides Function GetEnvelopeVersion(Optional ByVal sXML As String = "") As Boolean

            Return m_Envelope.GetEnvelopeVersion(sXML)
        End Function

        ''' <summary>
        ''' Handled by a new XMLUtil rather than forwarded to the provider.
        ''' </summary>
        Public Overrides Function GetXMLAsString(ByVal oDoc As System.Xml.XmlDocument) As String

            Dim oUtil As New XMLUtil
            Return oUtil.GetXMLAsString(oDoc)

        End Function


        ''' <summary>
        ''' The provider's response must really be an Envelope, or DirectCast throws
        ''' InvalidCastException. Its addresses are then swapped through the base class, and
        ''' assigning to the function name makes it the return value.
        ''' </summary>
        Public Overrides Function CreateResponse() As BRIRERA.Core.Interfaces.Envelope.IEnvelope
            Dim oNewEnv As Envelope = DirectCast(m_Envelope.CreateResponse(), Envelope)
            oNewEnv.SwapToAndFromAddresses()
            CreateResponse = oNewEnv
        End Function
    End Class
End Namespace

' Holds one XML document that can be loaded from an XmlDocument, element, node, string, stream or
' serializable object, and handed back as a document, string, stream or deserialized object. Each
' constructor only forwards to the SetDocument overload that takes the same argument type, and
' each SetDocument replaces the held m_oXMLDoc. Conversions to and from text go through the
' envelope class's GetXMLAsString and Serialize and through XMLUtil's DeSerialize.
Imports System.IO
Imports System.Xml

Public Class InlineDocument
    Implements Interfaces.Envelope.IInlineDocument

    Protected m_oXMLDoc As New Xml.XmlDocument

    Public Sub New(ByVal oXMLDoc As System.Xml.XmlDocument, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(oXMLDoc, bCopyDocument)
    End Sub

    Public Sub New(ByVal oXMLElement As System.Xml.XmlElement, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(oXMLElement, bCopyDocument)
    End Sub

    Public Sub New(ByVal oXMLNode As System.Xml.XmlNode, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(oXMLNode, bCopyDocument)
    End Sub

    Public Sub New(ByVal sXMLString As String, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(sXMLString, bCopyDocument)
    End Sub

    ''' <summary>
    ''' Overloads are chosen by the argument's declared type, so an XmlDocument passed in a variable
    ''' typed Object lands here and is serialized rather than kept as a document.
    ''' </summary>
    Public Sub New(ByVal oXMLClassWrapper As Object, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(oXMLClassWrapper, bCopyDocument)
    End Sub

    Public Sub New(ByVal oStream As Stream, Optional ByVal bCopyDocument As Boolean = False)
        MyBase.New()
        SetDocument(oStream, bCopyDocument)
    End Sub

    ''' <summary>
    ''' Without bCopyDocument this returns the held instance, so changes the caller makes to it
    ''' change this document; with it, a copy.
    ''' </summary>
    Public Function GetAsXMLDocument(Optional ByVal bCopyDocument As Boolean = False) As System.Xml.XmlDocument Implements Interfaces.Envelope.IInlineDocument.GetAsXMLDocument
        If bCopyDocument Then Return CType(m_oXMLDoc.CloneNode(True), XmlDocument)
        Return m_oXMLDoc
    End Function

    Public Function GetAsXMLElement(Optional ByVal bCopyDocument As Boolean = False) As System.Xml.XmlElement Implements Interfaces.Envelope.IInlineDocument.GetAsXMLElement
    End Function

    Public Function GetAsXMLNode(Optional ByVal bCopyDocument As Boolean = False) As System.Xml.XmlNode Implements Interfaces.Envelope.IInlineDocument.GetAsXMLNode
    End Function

    ''' <summary>
    ''' Writes the held document out as text and deserializes that text into tType, so the returned
    ''' object shares nothing with m_oXMLDoc.
    ''' </summary>
    Public Function GetAsObject(ByVal tType As Type, Optional ByVal bCopyDocument As Boolean = False) As Object Implements Interfaces.Envelope.IInlineDocument.GetAsObject
        Dim XMLEnvelope As New XMLSchemaClasses.BRIRERAEnvelope.Envelope

        Return (New XMLUtil).DeSerialize(XMLEnvelope.GetXMLAsString(m_oXMLDoc), tType)

    End Function

    Public Function GetAsObject(Optional ByVal bCopyDocument As Boolean = False) As Object Implements Interfaces.Envelope.IInlineDocument.GetAsObject
    End Function

    Public Function GetAsString(Optional ByVal bCopyDocument As Boolean = False) As String Implements Interfaces.Envelope.IInlineDocument.GetAsString

        Dim XMLEnvelope As New XMLSchemaClasses.BRIRERAEnvelope.Envelope

        Return XMLEnvelope.GetXMLAsString(m_oXMLDoc)

    End Function


    Public Function GetAsStream(Optional ByVal bCopyDocument As Boolean = False) As Stream Implements Interfaces.Envelope.IInlineDocument.GetAsStream

        ' Each call builds a new MemoryStream, which the caller owns.
        Dim oDocumentStream As New MemoryStream
        m_oXMLDoc.Save(oDocumentStream)
        ' Save leaves the position at the end; without this rewind a caller reading straight away
        ' would get no bytes.
        oDocumentStream.Position = 0

        Return oDocumentStream

    End Function

    Public Function SetDocument(ByVal oXMLDocument As System.Xml.XmlDocument, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument

        ' Without bCopyDocument this keeps the caller's instance; with it, a copy. A later element
        ' or stream load goes into a new document.
        If bCopyDocument Then oXMLDocument = CType(oXMLDocument.CloneNode(True), XmlDocument)
        m_oXMLDoc = oXMLDocument

    End Function

    ''' <summary>
    ''' The element's OuterXml is parsed into a fresh document, so the held document never shares
    ''' nodes with the source element.
    ''' </summary>
    Public Function SetDocument(ByVal oXMLElement As System.Xml.XmlElement, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument
        m_oXMLDoc = New XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities that the markup
        ' refers to.
        m_oXMLDoc.XmlResolver = Nothing
        m_oXMLDoc.LoadXml(oXMLElement.OuterXml)
    End Function

    ''' <summary>
    ''' The node's markup must form one well-formed root; a text or attribute node makes LoadXml
    ''' throw XmlException.
    ''' </summary>
    Public Function SetDocument(ByVal oXMLNode As System.Xml.XmlNode, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument

        Dim sXMLString As String

        sXMLString = oXMLNode.OuterXml

        Return SetDocument(sXMLString, False)

    End Function

    ''' <summary>
    ''' The object is serialized by the envelope class, and the resulting text is loaded as a new
    ''' document through the string overload.
    ''' </summary>
    Public Function SetDocument(ByVal obj As Object, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument

        Dim XMLEnvelope As New XMLSchemaClasses.BRIRERAEnvelope.Envelope

        Return SetDocument(XMLEnvelope.Serialize(obj), False)

    End Function

    Public Function SetDocument(ByVal sXMLDoc As String, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument
        ' The new document is assigned only after LoadXml succeeds, so malformed text throws and
        ' leaves the previous document held.
        Dim oNewDoc As New XmlDocument

        oNewDoc.XmlResolver = Nothing
        oNewDoc.LoadXml(sXMLDoc)

        m_oXMLDoc = oNewDoc

    End Function

    Public Function SetDocument(ByVal oStream As Stream, Optional ByVal bCopyDocument As Boolean = False) As Long Implements Interfaces.Envelope.IInlineDocument.SetDocument

        m_oXMLDoc = New XmlDocument
        m_oXMLDoc.XmlResolver = Nothing
        ' Load reads from the stream's current position, not from its start.
        m_oXMLDoc.Load(oStream)

    End Function

    Public Overrides Function ToString() As String Implements Interfaces.Envelope.IInlineDocument.ToString
        Return GetAsString()
    End Function
End Class

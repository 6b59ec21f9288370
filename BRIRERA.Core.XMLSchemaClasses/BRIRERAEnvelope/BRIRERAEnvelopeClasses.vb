' Gives the default provider its XML-serializable shape. A header holds delivery data, a manifest,
' a system list, a service and custom entries, and a body holds the documents as a list of
' XmlDocument. The first region adds links back to the owning provider and a document counter.
' These links are excluded from serialization, and the second region carries the namespace and
' element attributes that XmlSerializer uses.
Imports System
Imports System.Xml.Serialization
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Core.Util

Namespace BRIRERAEnvelope

#Region " Proxy for Partial class "
    Partial Public Class BRIRERAEnvelopeProvider
        Public header As header
        Public body As body
        ''' <summary>
        ''' XmlIgnore keeps the document counter at run time only; it never appears in the envelope
        ''' XML.
        ''' </summary>
        <XmlIgnore()> Public m_lNumDocs As Long
        ''' <summary>
        ''' Shared, so one envelope name applies to every provider instance.
        ''' </summary>
        Public Shared m_csEnvelopeName As String
    End Class

    Partial Public Class manifest
        <XmlIgnore()> Public m_oParent As BRIRERAEnvelopeProvider
    End Class

    Partial Public Class documentCol
        ''' <summary>
        ''' This parent link is marked NonSerialized rather than XmlIgnore, which affects runtime
        ''' formatter serialization of the object.
        ''' </summary>
        <NonSerialized()> Public m_oParent As BRIRERAEnvelopeProvider
    End Class

    Partial Public Class header
        <XmlIgnore()> Public m_oParent As BRIRERAEnvelopeProvider


        ''' <summary>
        ''' The parameterless constructor is needed by XmlSerializer. It leaves manifest as Nothing
        ''' and no parent set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Links both the header and its new manifest to the same provider, so each can reach the
        ''' owning envelope.
        ''' </summary>
        Public Sub New(ByVal oParent As BRIRERAEnvelopeProvider)
            MyBase.New()
            m_oParent = oParent
            manifest = New manifest(m_oParent)
        End Sub
    End Class
#End Region

#Region " Static Classes for Envelope XML "
    <System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
    System.Xml.Serialization.XmlRootAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
   Partial Public Class header
        ''' <summary>
        ''' delivery and service are created eagerly, while manifest and custom stay Nothing until
        ''' assigned.
        ''' </summary>
        Public delivery As New delivery()
        Public manifest As manifest
        <System.Xml.Serialization.XmlArrayItemAttribute("system", IsNullable:=False)> _
        Public systems As New System.Collections.Generic.List(Of CSystem)
        Public service As New service()
        <System.Xml.Serialization.XmlElementAttribute("custom")> _
        Public custom As List(Of custom)
    End Class

    <System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
    System.Xml.Serialization.XmlRootAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
   Public Class delivery
        Public message As New message()
        Public [to] As [to]
        Public [from] As [from]
        Public callSynchronizationType As String

    End Class

    <System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
    System.Xml.Serialization.XmlRootAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class message
        Public senderMessageID, receiverMessageID, sent, subject As String

        Public Sub New()
            MyBase.New()
            ' Stamps the send time when the object is built; during deserialization a present sent
            ' element overwrites it afterwards.
            sent = BRIRERA.Core.Util.Timer.NowAsString()
        End Sub
    End Class

    <System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
    System.Xml.Serialization.XmlRootAttribute(Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
   Public Class body
        <System.Xml.Serialization.XmlElementAttribute()> _
        Public documentBody As New Generic.List(Of System.Xml.XmlDocument)()
    End Class


    <System.SerializableAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute("system", Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
    System.Xml.Serialization.XmlRootAttribute("system", Namespace:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class CSystem
        Public adminID, systemID, url, environment As String
        ''' <summary>
        ''' The "" default makes XmlSerializer write an empty element, whereas the other string
        ''' fields are left out while Nothing.
        ''' </summary>
        Public systemType As String = ""
        Public systemVersion As String
    End Class
#End Region

End Namespace

' Defines the XmlSerializer classes for an envelope's manifest: its documents, attachments,
' service, sender and recipient with their process state, and custom name/value pairs. A manifest
' built with a parent envelope provider passes that provider to its documentCol. Removing a
' document from that collection then removes the same index from the provider's body.documentBody
' and lowers its document count, so the manifest and the body must keep their documents in the
' same order. Attachment properties trim whitespace on both read and write.
Imports BRIRERA.Core.Interfaces.Envelope

Namespace BRIRERAEnvelope
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
Public Class attachment
    Implements IAttachment


    ''' <summary>
    ''' Trimming happens on set and again on get, so a value a subclass writes straight into this
    ''' protected field still reads back without surrounding spaces. An unset field reads back as an
    ''' empty string, because Trim turns Nothing into an empty string. Example: setting '  2 '
    ''' stores and returns '2'.
    ''' </summary>
    Protected sIndex As String
    Public Property index() As String Implements IAttachment.index
        Get
            Return Trim(sIndex)
        End Get
        Set(ByVal Value As String)
            sIndex = Trim(Value)
        End Set
    End Property

    Protected sFilename As String
    Public Property filename() As String Implements IAttachment.filename
        Get
            Return Trim(sFilename)
        End Get
        Set(ByVal Value As String)
            sFilename = Trim(Value)
        End Set
    End Property

    Protected sDescription As String
    Public Property description() As String Implements IAttachment.description
        Get
            Return Trim(sDescription)
        End Get
        Set(ByVal Value As String)
            sDescription = Trim(Value)
        End Set
    End Property

    Protected sType As String
    Public Property type() As String Implements IAttachment.type
        Get
            Return Trim(sType)
        End Get
        Set(ByVal Value As String)
            sType = Trim(Value)
        End Set
    End Property

End Class

    <System.SerializableAttribute()> _
    Partial Public Class documentCol
        Inherits System.Collections.CollectionBase

        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to build the collection when
        ''' reading; a collection made this way leaves m_oParent unset.
        ''' </summary>
        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Links the collection to the provider whose document body and count the removal hook
        ''' keeps in step with this list.
        ''' </summary>
        Public Sub New(ByVal oParent As BRIRERAEnvelopeProvider)
            MyBase.New()

            m_oParent = oParent

        End Sub


        Public Sub Add(ByVal item As document)
            MyBase.List.Add(item)
        End Sub

        ''' <summary>
        ''' Accepts 0 through Count, where Count appends; anything else is ignored without error.
        ''' With three documents, index 3 adds a fourth at the end and index 4 does nothing.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal item As document)
            If index > MyBase.Count Or index < 0 Then
                Exit Sub
            End If
            MyBase.List.Insert(index, item)
        End Sub

        Default Public Property Item(ByVal index As Integer) As document
            Get
                Return CType(MyBase.List.Item(index), document)
            End Get

            Set(ByVal Value As document)
                MyBase.List.Item(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' CollectionBase calls this from RemoveAt or IList.Remove before the item leaves its inner
        ''' list, so index is still the position of the document being removed. The same position is
        ''' removed from the parent's body.documentBody and m_lNumDocs drops by one, which requires
        ''' the body to hold its documents in the same order as this list.
        ''' </summary>
        Protected Overrides Sub OnRemove(ByVal index As Integer, _
                                       ByVal value As Object)
            m_oParent.body.documentBody.RemoveAt(index)
            m_oParent.m_lNumDocs = m_oParent.m_lNumDocs - 1
        End Sub


    End Class

    <System.SerializableAttribute()> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3")> _
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class document
        ''' <summary>
        ''' Only name starts as an empty string, so XmlSerializer always writes a name element,
        ''' while description and documentNamespace are left out until they are set.
        ''' </summary>
        Public name As String = ""

        Public description As String
        Public documentNamespace As String
    End Class


    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Partial Public Class manifest
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal oParent As BRIRERAEnvelopeProvider)
            MyBase.New()

            m_oParent = oParent

            ' The collection gets the same parent so that removing a manifest document also
            ' updates the parent's body; the parameterless constructor leaves document as Nothing.
            document = New documentCol(m_oParent)

        End Sub

        ''' <summary>
        ''' XmlElement on a collection writes each item as a repeated document element directly
        ''' under manifest, with no wrapping element; attachment below works the same way.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("document")> _
        Public document As documentCol

        <System.Xml.Serialization.XmlElementAttribute("attachment")> _
        Public attachment As New List(Of BRIRERAEnvelope.attachment)

    End Class


    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class service
        Public name As String = ""

        Public version As String
        Public context As String
        Public description As String
    End Class

    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class from

        Public address As String
        Public state As state
        Public addressType As String

    End Class


    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class state

        Public handle As String
        Public process As String
        Public referenceID As String

    End Class


    <System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3"), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="urn:keystroke-com-au:BRIRERA:Envelope:BRIRERAEnvelope:Version:1-0-3", IsNullable:=False)> _
    Public Class [to]

        Public address As String
        Public state As state
        Public addressType As String

    End Class

    <System.SerializableAttribute()> _
    Public Class custom
        Public name As String
        Public value As String
    End Class
End Namespace

' Defines the header part of the SYTATIA envelope's XML form. A header holds delivery (message, to
' and from) and a manifest of documents and attachments, and to and from each carry a state record
' of process, handle and referenceID. Nested objects and strings start already created or empty,
' so a new header can be filled in by assignment without null checks and serializes with those
' elements present; message.subject and the el* references are the exceptions. The document
' collection allows adding and inserting but rejects any removal.
Imports BRIRERA.Core.Util.Timer
Imports BRIRERA.Core.Interfaces.Envelope

Namespace SYTATIAEnvelope
    ''' <summary>
    ''' The header is serialized on its own; docEnvelope holds the biztalk_1 document that the
    ''' el* members point into.
    ''' </summary>
    Partial Public Class SYTATIAEnvelope
        Public header As header
        <NonSerialized()> Protected Friend docEnvelope As Xml.XmlDocument
        <NonSerialized()> Protected Friend elBiztalk_1 As Xml.XmlElement
        <NonSerialized()> Protected Friend elHeader As Xml.XmlElement
        <NonSerialized()> Protected Friend elBody As Xml.XmlElement
        <NonSerialized()> Protected Friend elSubject As Xml.XmlElement
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class header
        Public delivery As New delivery
        Public manifest As New manifest
    End Class
    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class delivery
        Public message As New message
        Public [to] As New [to]
        Public from As New from
    End Class
    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class [to]
        Public address As String = ""
        ''' <summary>
        ''' An empty element name means the field name, state, is used; with IsNullable False a
        ''' Nothing state is left out rather than written as nil.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("", IsNullable:=False)> _
        Public state As New state
    End Class
    <System.SerializableAttribute()> _
    Public Class state
        <System.Xml.Serialization.XmlElementAttribute("", IsNullable:=False)> _
        Public process As String = ""
        <System.Xml.Serialization.XmlElementAttribute("", IsNullable:=False)> _
        Public handle As String = ""
        <System.Xml.Serialization.XmlElementAttribute("", IsNullable:=False)> _
        Public referenceID As String = ""

    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class message
        Public messageID As String = ""
        ''' <summary>
        ''' Stamped from NowAsString when the message object is created, not when it is serialized,
        ''' so a header built early carries its creation time unless sent is reassigned.
        ''' </summary>
        Public sent As String = NowAsString()
        Public subject As Xml.XmlElement
    End Class


    <System.SerializableAttribute()> _
    Public Class documentCol
        Inherits System.Collections.CollectionBase


        Public Sub New()

            MyBase.New()

        End Sub


#Region "Collection Management"
        Public Sub Add(ByVal item As document)
            MyBase.List.Add(item)
        End Sub

        ''' <summary>
        ''' Indexes outside 0 to Count-1 are ignored. An index inside that range still goes through
        ''' OnRemove, which throws, so no document leaves the list.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer)
            If index > Count - 1 Or index < 0 Then
                Exit Sub
            End If
            MyBase.List.RemoveAt(index)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal item As document)
            ' Accepts 0 through Count, where Count appends; with two documents, index 2 adds a
            ' third and index 3 is ignored.
            If index > Count Or index < 0 Then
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
        ''' CollectionBase calls this before removing the item, so the exception leaves the list
        ''' unchanged for Remove, RemoveAt and IList.Remove alike.
        ''' </summary>
        Protected Overrides Sub OnRemove(ByVal index As Integer, _
                                       ByVal value As Object)
            Throw New Exception("SYTATIAEnvelope does not currently support Removing Documents.")
        End Sub
#End Region


    End Class
    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class document
        Public name As String = ""
        Public description As String = ""
    End Class
    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class manifest
        ''' <summary>
        ''' Each document and attachment is written as its own repeated element directly under
        ''' manifest, with no wrapping collection element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("document")> _
        Public document As New documentCol

        <System.Xml.Serialization.XmlElementAttribute("attachment")> _
        Public attachment As New List(Of attachment)

    End Class
    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class from
        Public address As String = ""
        Public state As New state
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlRootAttribute("", IsNullable:=False)> _
    Public Class attachment
        Implements IAttachment


        ''' <summary>
        ''' Fields start as empty strings and are trimmed on both set and get, so an unset property
        ''' reads back as an empty string, and one set to '  a.doc ' reads back as 'a.doc'.
        ''' </summary>
        Protected sIndex As String = ""
        Public Property index() As String Implements IAttachment.index
            Get
                Return Trim(sIndex)
            End Get
            Set(ByVal Value As String)
                sIndex = Trim(Value)
            End Set
        End Property

        Protected sFilename As String = ""
        Public Property filename() As String Implements IAttachment.filename
            Get
                Return Trim(sFilename)
            End Get
            Set(ByVal Value As String)
                sFilename = Trim(Value)
            End Set
        End Property

        Protected sDescription As String = ""
        Public Property description() As String Implements IAttachment.description
            Get
                Return Trim(sDescription)
            End Get
            Set(ByVal Value As String)
                sDescription = Trim(Value)
            End Set
        End Property

        Protected sType As String = ""
        Public Property type() As String Implements IAttachment.type
            Get
                Return Trim(sType)
            End Get
            Set(ByVal Value As String)
                sType = Trim(Value)
            End Set
        End Property

    End Class
End Namespace

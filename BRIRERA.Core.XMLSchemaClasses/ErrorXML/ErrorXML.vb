' Defines a serializable report of errors and warnings. The root holds two typed collections, and
' each entry carries a code, a description and a source as XML attributes. The collections build
' on CollectionBase and accept only their own entry type through Add, Insert and Item.
Imports System.Environment
Imports System.Xml
Imports System.Collections

Namespace ErrorXML
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:example-com:BRIRERA:ErrorXML:Version:1-0-0"), _
     System.Xml.Serialization.XmlRootAttribute(Namespace:="urn:example-com:BRIRERA:ErrorXML:Version:1-0-0", IsNullable:=False)> _
    Public Class ErrorXML
        <System.Xml.Serialization.XmlElementAttribute("ErrorEntry")> _
        Public ErrorEntry As New ErrorEntryCol()
        <System.Xml.Serialization.XmlElementAttribute("WarningEntry")> _
         Public WarningEntry As New WarningEntryCol()
    End Class

    Public Class ErrorEntryCol
        Inherits CollectionBase
        Public Sub Add(ByVal item As ErrorEntry)
            MyBase.List.Add(item)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal item As ErrorEntry)
            ' Out-of-range positions are ignored without an error, and index equal to Count
            ' appends. With Count 2, index 2 appends and index 3 does nothing.
            If index > Me.Count Or index < 0 Then
                Exit Sub
            End If
            MyBase.List.Insert(index, item)
        End Sub
        Default Public Property Item(ByVal index As Integer) As ErrorEntry
            Get
                ' The cast returns the stored entry; an invalid index fails inside
                ' CollectionBase's list.
                Return CType(MyBase.List(index), ErrorEntry)
            End Get
            Set(ByVal Value As ErrorEntry)
                MyBase.List.Item(index) = Value
            End Set
        End Property
    End Class

    Public Class WarningEntryCol
        Inherits CollectionBase
        Public Sub Add(ByVal item As WarningEntry)
            MyBase.List.Add(item)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal item As WarningEntry)
            ' Applies the same range rule as ErrorEntryCol.Insert.
            If index > Me.Count Or index < 0 Then
                Exit Sub
            End If
            MyBase.List.Insert(index, item)
        End Sub
        Default Public Property Item(ByVal index As Integer) As WarningEntry
            Get
                Return CType(MyBase.List(index), WarningEntry)
            End Get
            Set(ByVal Value As WarningEntry)
                MyBase.List.Item(index) = Value
            End Set
        End Property
    End Class


    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class ErrorEntry
        ''' <summary>
        ''' The attribute applies to all three fields declared in this statement, so each becomes an
        ''' XML attribute of ErrorEntry.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Code, Description, Source As String
    End Class

    <System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class WarningEntry
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Code, Description, Source As String
    End Class

End Namespace

Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Handshake
    Public Module Declarations
        Public Const SchemaVersion As String = "urn:selvanor:BRIRERA:Handshake:Version:1-0-0"
    End Module

    <Serializable(), XmlRoot(ElementName:="Nack", [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0", IsNullable:=False)> _
    Public Class Nack
#Region "DO NOT EDIT CODE BELOW THIS LINE."
        <XmlIgnore()> Public Property Details As Details
            Get
                If (Me.__Details Is Nothing) Then
                    Me.__Details = New Details
                End If
                Return Me.__Details
            End Get
            Set(Value As Details)
                Me.__Details = Value
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced), XmlElement(Type:=GetType(Details), ElementName:="Details", _
            IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Details As Details

        Sub MakeSchemaCompliant()
            Me.Details.MakeSchemaCompliant()
        End Sub
        Public Shared Event DepthFirstTraversalEvent As DepthFirstTraversalDelegate
        Sub DepthFirstTraversal(ByVal parent As Object, ByVal context As Object)
            RaiseEvent DepthFirstTraversalEvent(Me, parent, context)
            If (Not (Me.__Details) Is Nothing) Then
                Me.Details.DepthFirstTraversal(Me, context)
            End If
        End Sub
#End Region
    End Class

    <Serializable(), XmlRoot(ElementName:="Ack", [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0", IsNullable:=False)> _
    Public Class Ack
#Region "DO NOT EDIT CODE BELOW THIS LINE."
        <XmlIgnore()> Public Property Details As Details
            Get
                If (Me.__Details Is Nothing) Then
                    Me.__Details = New Details
                End If
                Return Me.__Details
            End Get
            Set(Value As Details)
                Me.__Details = Value
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced), XmlElement(Type:=GetType(Details), ElementName:="Details", _
            IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Details As Details

        Sub MakeSchemaCompliant()
            Me.Details.MakeSchemaCompliant()
        End Sub
        Public Shared Event DepthFirstTraversalEvent As DepthFirstTraversalDelegate
        Sub DepthFirstTraversal(ByVal parent As Object, ByVal context As Object)
            RaiseEvent DepthFirstTraversalEvent(Me, parent, context)
            If (Not (Me.__Details) Is Nothing) Then
                Me.Details.DepthFirstTraversal(Me, context)
            End If
        End Sub
#End Region
    End Class

    <Serializable(), XmlRoot(ElementName:="Handshake", [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0", IsNullable:=False)> _
    Public Class Handshake
#Region "DO NOT EDIT CODE BELOW THIS LINE."
        <XmlIgnore()> Public Property Ack As Ack
            Get
                If (Me.__Ack Is Nothing) Then
                    Me.__Ack = New Ack
                End If
                Return Me.__Ack
            End Get
            Set(Value As Ack)
                Me.__Ack = Value
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced), XmlElement(Type:=GetType(Ack), ElementName:="Ack", _
            IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Ack As Ack

        <XmlIgnore()> Public Property Nack As Nack
            Get
                If (Me.__Nack Is Nothing) Then
                    Me.__Nack = New Nack
                End If
                Return Me.__Nack
            End Get
            Set(Value As Nack)
                Me.__Nack = Value
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced), XmlElement(Type:=GetType(Nack), ElementName:="Nack", _
            IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Nack As Nack

        Sub MakeSchemaCompliant()
            Me.Ack.MakeSchemaCompliant()
            Me.Nack.MakeSchemaCompliant()
        End Sub
        Public Shared Event DepthFirstTraversalEvent As DepthFirstTraversalDelegate
        Sub DepthFirstTraversal(ByVal parent As Object, ByVal context As Object)
            RaiseEvent DepthFirstTraversalEvent(Me, parent, context)
            If (Not (Me.__Ack) Is Nothing) Then
                Me.Ack.DepthFirstTraversal(Me, context)
            End If
            If (Not (Me.__Nack) Is Nothing) Then
                Me.Nack.DepthFirstTraversal(Me, context)
            End If
        End Sub
#End Region
    End Class

    <Serializable(), XmlRoot(ElementName:="Details", [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0", IsNullable:=False)> _
    Public Class Details
#Region "DO NOT EDIT CODE BELOW THIS LINE."
        <EditorBrowsable(EditorBrowsableState.Advanced), _
        XmlElement(ElementName:="Value", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Value As Value
        <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> Public __ValueSpecified As Boolean = True

        <XmlIgnore()> Property Value As BRIRERA.Core.XMLSchemaClasses.Handshake.Value
            Get
                Return Me.__Value
            End Get
            Set(Value As BRIRERA.Core.XMLSchemaClasses.Handshake.Value)
                Me.__Value = Value
                Me.__ValueSpecified = True
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced), _
        XmlElement(ElementName:="Description", IsNullable:=False, DataType:="string", _
            Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Description As String = String.Empty

        <XmlIgnore()> Property Description As System.String
            Get
                Return Me.__Description
            End Get
            Set(Value As System.String)
                Me.__Description = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced), XmlElement(ElementName:="Timestamp", IsNullable:=False, DataType:="string", _
            Form:=System.Xml.Schema.XmlSchemaForm.Qualified, _
            [Namespace]:="urn:selvanor:BRIRERA:Handshake:Version:1-0-0")> Public __Timestamp As String = String.Empty

        <XmlIgnore()> Property Timestamp As System.String
            Get
                Return Me.__Timestamp
            End Get
            Set(Value As System.String)
                Me.__Timestamp = Value
            End Set
        End Property

        Sub MakeSchemaCompliant()

        End Sub
        Public Shared Event DepthFirstTraversalEvent As DepthFirstTraversalDelegate
        Sub DepthFirstTraversal(ByVal parent As Object, ByVal context As Object)
            RaiseEvent DepthFirstTraversalEvent(Me, parent, context)
        End Sub
#End Region
    End Class

End Namespace

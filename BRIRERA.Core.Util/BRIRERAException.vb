Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports System
Imports System.Runtime.Serialization


''' <summary>
''' Base class for all BRIRERA exceptions
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class BRIRERAException
    Inherits BaseApplicationException

#Region " Constructors "

    ''' <summary>
    ''' This derives from the Exception Management Application Block's BaseApplicationException,
    ''' so it carries that block's extra context fields. Catching BRIRERAException also catches the
    ''' adaptor, XSD and XSLT subclasses.
    ''' </summary>
    Public Sub New()
        'default constructor
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        'pass in message and set to other constructor
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        'pass in message and inner exception ref, call other constructor
        MyBase.New(message, inner)
    End Sub

    'required for serialization of exception across remoting boundaries
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Subclasses pass info and context up to here, so this constructor must stay for any
        ' of them to deserialize.
        MyBase.New(info, context)
    End Sub

#End Region

End Class

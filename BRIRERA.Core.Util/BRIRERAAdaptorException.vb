Imports System
Imports System.Runtime.Serialization

''' <summary>
''' Used for exceptions occuring in the Adaptor
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class BRIRERAAdaptorException
    Inherits BRIRERAException

#Region " Constructors "

    ''' <summary>
    ''' The four standard constructors let callers wrap an inner exception, and they let this
    ''' type be caught as BRIRERAException.
    ''' </summary>
    Public Sub New()
        'default constructor
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        'pass in message, set other members
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        'pass in message and inner exception ref, set other members
        MyBase.New(message, inner)
    End Sub

    'required for serialization of exception across remoting boundaries
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Any field added to this class must also be read back from info here, or it comes
        ' back empty after deserialization.
        MyBase.New(info, context)
    End Sub

#End Region

End Class

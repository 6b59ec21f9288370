' Stand-in for Microsoft.ApplicationBlocks.ExceptionManagement (not served by any registry):
' only the members this project calls. Publish writes the exception to the trace listeners.
Imports System.Runtime.Serialization

Namespace Microsoft.ApplicationBlocks.ExceptionManagement

    Public NotInheritable Class ExceptionManager
        Private Sub New()
        End Sub

        Public Shared Sub Publish(ByVal exception As Exception)
            System.Diagnostics.Trace.WriteLine("Exception published: " & exception.ToString())
        End Sub
    End Class

    <Serializable()> Public Class BaseApplicationException
        Inherits ApplicationException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace

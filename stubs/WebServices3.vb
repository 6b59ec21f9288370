' Stand-in for Microsoft.Web.Services3 (WSE 3.0, not served by any registry): the client base
' class only. WSE policies are not rebuilt; the SOAP call goes through Mono's SoapHttpClientProtocol.
Namespace Microsoft.Web.Services3

    Public Class WebServicesClientProtocol
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Private m_sPolicyName As String

        ''' <summary>
        ''' Records the policy name; no policy assertions are applied to the message.
        ''' </summary>
        Public Sub SetPolicy(ByVal policyName As String)
            m_sPolicyName = policyName
        End Sub
    End Class

End Namespace

Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Exceptions
Imports BRIRERA.Core.Interfaces.Envelope
Imports System.Net

''' <summary>
''' Base class for HTTP-based senders. It adds proxy configuration read from app settings.
''' </summary>
Public Class ProxyAwareSender

    Inherits BaseSend

    Public Sub New()

    End Sub

    Public Overrides Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)
        MyBase.ProcessMsgAsync(oEnv)
    End Sub


    ''' <summary>
    ''' Subclasses call this only for the base processing. It returns Nothing, and that result
    ''' is not used.
    ''' </summary>
    Public Overrides Function ProcessMsgSync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope) As BRIRERA.Core.Interfaces.Envelope.IEnvelope
        MyBase.ProcessMsgSync(oEnv)
    End Function


    ''' <summary>
    ''' Acts only when BRIRERA.ProxyServer.Enabled is exactly "1"; otherwise oProxy is left
    ''' unchanged. A missing port setting converts to 0, and a non-numeric one throws
    ''' FormatException.
    ''' </summary>
    Public Overridable Sub SetProxyServerSettings(ByRef oProxy As System.Net.IWebProxy)
        If System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.Enabled") = "1" Then
            'Instantiate a new WebProxy
            Dim myWebProxy As New WebProxy(System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.IPAddress"), _
                    System.Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.Port")))
            ' Local addresses go direct instead of through the proxy.
            myWebProxy.BypassProxyOnLocal = True

            ' A missing Username setting is Nothing, which equals "" in Visual Basic, so no
            ' credentials are set.
            If System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.Username") <> "" Then
                'if authentication is required
                Dim myCred As New NetworkCredential(System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.Username"),
                                    System.Configuration.ConfigurationManager.AppSettings("BRIRERA.ProxyServer.Password"))
                'set the credentials to the proxy
                myWebProxy.Credentials = myCred

            End If

            oProxy = myWebProxy

        End If
    End Sub

End Class

' Posts an envelope's XML over HTTP with the XMLHttpRequest client and turns the reply text into a
' BRIRERA envelope. Both entry points work in the same order: base processing, open a POST to
' m_sUrl, apply any configured proxy, set the HttpTimeout setting, send, then store the send's
' duration on the base context. ProcessMsgAsync logs both payloads and rejects an empty reply, but
' it keeps no result and publishes failures without rethrowing them. ProcessMsgSync returns the
' parsed reply and rethrows.
Imports System.Threading

Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.HTTPClient

Public Class HTTPSender

    Inherits ProxyAwareSender

    Public Sub New()

    End Sub

    Public Overrides Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)
        Dim oHTTP As BRIRERA.Core.HTTPClient.XMLHttpRequest
        ' Base processing runs before the Try, so an exception from it is neither published nor
        ' caught here.
        MyBase.ProcessMsgAsync(oEnv)
        Try
            oHTTP = New BRIRERA.Core.HTTPClient.XMLHttpRequest()
            oHTTP.Open("POST", Me.m_sUrl, False, "", "") ' true = asynchronous

            ' SetProxyServerSettings takes its argument ByRef, so Visual Basic copies any proxy it
            ' assigns back onto the request's Proxy property.
            MyBase.SetProxyServerSettings(oHTTP.lgRequest.Proxy)

            'set http timeout (wse and other req variable config in env and perhaps different
            'values)
            oHTTP.lgRequest.Timeout = CInt(System.Configuration.ConfigurationManager.AppSettings("HttpTimeout"))

            Dim sReq As String = oEnv.XML
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER)) Then
                BRIRERA.Core.Services.Logger.LogMsg(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER, "Request XML==>" & sReq & "<==", "", "")
            End If
            ' The timer brackets only the send call, so the recorded time leaves out opening,
            ' proxy setup and reading the reply.
            Dim oTimer As New BRIRERA.Core.Util.Timer()
            oTimer.StartTimer()
            oHTTP.send(sReq)
            oTimer.StopTimer()

            Dim oContext As Services.BaseContext _
                            = MyBase.GetBaseContext()
            ' Each call overwrites the execution time on the context returned by GetBaseContext.
            oContext.m_sExecutionTime = oTimer.Duration


            Dim oEnvRes As New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope()
            Dim sResponse As String
            sResponse = oHTTP.GetResponseText()
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER)) Then
                BRIRERA.Core.Services.Logger.LogMsg(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER, "Response XML==>" & sResponse & "<==", "", "")
            End If

            ' In Visual Basic a Nothing string also equals "", so a missing reply fails here too,
            ' and the throw lands in the Catch below.
            If sResponse = "" Then

                Throw New Exception("Received an empty string instead of an envelope.")

            End If

            oEnvRes.XML = sResponse

        Catch ex As Exception
            ' The exception is published and then dropped, so a caller of ProcessMsgAsync gets no
            ' sign of a failed post or an empty reply.
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
        Finally
            ' Dispose runs on success and on failure alike, after the response text has been read.
            oHTTP.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' On any failure the exception is published and rethrown to the caller.
    ''' </summary>
    Public Overrides Function ProcessMsgSync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope) As BRIRERA.Core.Interfaces.Envelope.IEnvelope
        Dim oHTTP As BRIRERA.Core.HTTPClient.XMLHttpRequest

        MyBase.ProcessMsgSync(oEnv)

        Try
            oHTTP = New BRIRERA.Core.HTTPClient.XMLHttpRequest()

            oHTTP.Open("POST", Me.m_sUrl, False, "", "") ' true = asynchronous
            MyBase.SetProxyServerSettings(oHTTP.lgRequest.Proxy)

            'set http timeout (wse and other req variable config in env and perhaps different
            'values)
            oHTTP.lgRequest.Timeout = CInt(System.Configuration.ConfigurationManager.AppSettings("HttpTimeout"))

            Dim oTimer As New BRIRERA.Core.Util.Timer()
            oTimer.StartTimer()
            oHTTP.send(oEnv.XML)
            oTimer.StopTimer()

            Dim oContext As Services.BaseContext _
                            = MyBase.GetBaseContext()
            oContext.m_sExecutionTime = oTimer.Duration

            Dim oEnvRes As New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope()
            ' The reply text is assigned with no emptiness check, unlike in ProcessMsgAsync.
            oEnvRes.XML = oHTTP.GetResponseText()
            Return oEnvRes
        Catch ex As Exception
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
            ' Throw without an operand rethrows the original exception with its stack trace.
            Throw
        Finally
            oHTTP.Dispose()
        End Try
    End Function

End Class

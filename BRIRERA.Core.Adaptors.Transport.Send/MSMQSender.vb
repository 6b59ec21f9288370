' Hands an envelope's XML to a message queue through the Messaging helper and answers at once with
' a handshake envelope rather than a remote reply. When the override flag is on, the queue path
' comes from OverrideQPathName. Otherwise the envelope's ToAddress must have type "MSMQ", and
' everything after its first colon is used. Any failure, including a wrong address type, is
' published, logged and returned as a Nack response instead of being thrown. ProcessMsgAsync runs
' the same path and drops that response.
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Exceptions
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.XMLSchemaClasses.Handshake
Imports BRIRERA.Core.Util
Imports System.Messaging
Imports BRIRERA.Core.Interfaces.Logging

Public Class MSMQSender

    Inherits BaseSend
    ''' <summary>
    ''' The flag and the path are kept apart, so turning UseOverrideQPathName off falls back to the
    ''' envelope address while the stored path stays.
    ''' </summary>
    Protected m_bUseOverrideQPathName As Boolean = False
    Protected m_sOverrideQPathName As String

    Public Sub New()

    End Sub

    Public Overrides Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)
        ' The handshake envelope from ProcessMsgSync is discarded, so an async caller cannot tell
        ' whether queueing failed.
        ProcessMsgSync(oEnv)
    End Sub


    Public Property UseOverrideQPathName() As Boolean
        Get
            Return Me.m_bUseOverrideQPathName
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bUseOverrideQPathName = Value
        End Set
    End Property

    Public Property OverrideQPathName() As String
        Get
            Return Me.m_sOverrideQPathName
        End Get
        Set(ByVal Value As String)
            ' Assigning a path also turns the override on, even when the value is Nothing or
            ' empty.
            Me.m_bUseOverrideQPathName = True
            Me.m_sOverrideQPathName = Value
        End Set
    End Property


    Public Overrides Function ProcessMsgSync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope) As BRIRERA.Core.Interfaces.Envelope.IEnvelope
        Dim oEnvRes As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope


        ' Base processing runs outside the Try, so its exceptions propagate instead of becoming a
        ' Nack.
        MyBase.ProcessMsgSync(oEnv)
        Try
            ' The timing covers choosing the queue path and the enqueue only.
            Dim oTimer As New Timer()
            oTimer.StartTimer()

            Dim oMsg As New Messaging()

            If (Me.m_bUseOverrideQPathName) Then
                oMsg.AddMsgToQueue(Me.m_sOverrideQPathName, oEnv.XML, "BRIRERA.Util", False, False)
            Else
                '********* START Get from Address   ******************
                'old version does not support the new From Address. This reads from a disk file
                'tweaked solution to get address from the URL key

                If (oEnv.ToAddressType <> "MSMQ") Then
                    Throw New System.Exception("AddressType not appropriate for this Transport Adaptor")
                End If

                oMsg.AddMsgToQueue(GetMSMQAddressFromEnvelopeAddressUrl(oEnv.ToAddress), oEnv.XML, "BRIRERA.Util", False, False)
                '********* END Get from Address   ******************
            End If

            oTimer.StopTimer()

            Dim oContext As Services.BaseContext _
                            = MyBase.GetBaseContext()
            oContext.m_sExecutionTime = oTimer.Duration

            Dim oHandshake As New Handshake
            oHandshake.Ack = New Ack
            With oHandshake.Ack.Details
                .Description = "Request has been successfully queued for Async processing."
                .Value = Value.Succeeded
            End With
            ' A successful queue yields an Ack with value Succeeded, and a failure below yields a
            ' Nack with value Failed.
            oEnvRes = oEnv.CreateResponse
            oEnvRes.AddDocument(New BRIRERA.Core.XMLSchemaClasses.InlineDocument(oHandshake, False), False)
            Return oEnvRes

        Catch ex As Exception
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
            ' This is logged with no ShouldLog check, in addition to being published.
            Logger.LogError(Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, ex.ToString(), "", "")
            Dim oHandshake As New Handshake
            oHandshake.Nack = New Nack
            With oHandshake.Nack.Details
                ' The full exception text, including the stack trace, goes into the Nack
                ' description returned to the caller.
                .Description = "Failed to queue Request for Async processing. " & ex.ToString()
                .Value = Value.Failed
            End With
            oEnvRes = oEnv.CreateResponse
            oEnvRes.AddDocument(New BRIRERA.Core.XMLSchemaClasses.InlineDocument(oHandshake, False), False)
            Return oEnvRes
        Finally
        End Try

    End Function
    Private Function GetMSMQAddressFromEnvelopeAddressUrl(ByRef sURL As String) As String
        ' Example: "MSMQ:.\private$\orders" yields ".\private$\orders". With no colon, IndexOf
        ' gives -1, so the whole string is returned. The caller's string is not changed despite
        ' ByRef.
        Return sURL.Substring(sURL.IndexOf(":") + 1)
    End Function

End Class

Imports BRIRERA.Core.Interfaces.ProcessMsg
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.Adaptors.Transport.Send
Imports System.Configuration

''' <summary>
''' 	This object reads the Adaptor Type to construct the 
''' appropriate transport Sender object. 
'''
''' </summary>
''' <remarks>
''' </remarks>
Public Class Sender
    Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsg
    Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsgIfByRef

    Protected m_sUrl As String
    Protected m_sAddressType As String

#Region " Constructors "

    ''' <summary>
    '''     Default constructor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>

    Public Sub New()
    End Sub

    ''' <summary>
    '''     Overloaded constructor allowing for explicit destination address (URL) 
    ''' avoidng using the destination server address in the envelope.
    ''' </summary>
    ''' <param name="sUrl">Destination End Point</param>    
    ''' <param name="sAddressType">Optional param. Specifies the protocol the Transport
    ''' sender will use</param>        
    ''' <remarks>
    ''' </remarks>

    Public Sub New(ByRef sUrl As String, _
                   Optional ByRef sAddressType As String = "")

        Me.m_sUrl = sUrl
        Me.m_sAddressType = sAddressType

    End Sub

#End Region

#Region " ProtectedMethods - "

    ''' <summary>
    '''     Prepare the envelope for delivery.
    ''' </summary>
    ''' <param name="oEnvRq">Request Envelope as the container of information for the service to be requested.</param> 
    ''' <remarks>
    ''' </remarks>
    Protected Sub PrepareRequestMessage(ByRef oEnvRq As IEnvelope)

        'this method isn't needed anymore.
        'Since the Envelope object was tightly coupled to the adaptor objects, the envelope.ToAddress had to be blank.
        'Since the new Envelope object and setters are loosly coupled, this can be removed.
        Dim sToAddressTypeOverride As String = oEnvRq.GetCustomParam(C_sCustomParamBRIRERACore, C_sCustomParamOverrideTransportType)
        Dim sOverrideDestinationServerURL As String = oEnvRq.GetCustomParam(C_sCustomParamBRIRERACore, C_sCustomParamOverrideDestinationServerURL)

        If sToAddressTypeOverride <> "" Or sOverrideDestinationServerURL <> "" Then

            'clear out the invalid values

            Me.ClearRelevantCustomParams(oEnvRq)

            If sToAddressTypeOverride <> "" Then
                oEnvRq.ToAddressType = sToAddressTypeOverride
            End If

            If sOverrideDestinationServerURL <> "" Then
                oEnvRq.ToAddress = sOverrideDestinationServerURL
            End If

            Exit Sub

        ElseIf Me.m_sUrl <> "" Or Me.m_sAddressType <> "" Then

            If Me.m_sUrl <> "" Then
                oEnvRq.ToAddress = Me.m_sUrl
            End If

            If Me.m_sAddressType <> "" Then
                oEnvRq.ToAddressType = Me.m_sAddressType
            End If

            Exit Sub

        Else
            'no dynamic overrides are in play, so continue processing????

            'why would you want to continue processing the envelope at this point, what if the transport type in the
            'envelope or web.config is null???........ 
            If oEnvRq.ToAddress <> "" And oEnvRq.ToAddressType <> "" Then Exit Sub

            If oEnvRq.ToAddressType = "" Then
                oEnvRq.ToAddressType = System.Configuration.ConfigurationManager.AppSettings(C_sConfiguredClientTransport)
            End If

            If oEnvRq.ToAddress = "" Then
                oEnvRq.ToAddress = System.Configuration.ConfigurationManager.AppSettings(C_sDestinationServerURL)
            End If

        End If

    End Sub

    ''' <summary>
    '''     Clear the relevant custom params from the envelope name space
    ''' </summary>
    ''' <param name="oEnvRq">Request Envelope as the container of information for the service to be requested.</param> 
    ''' <remarks>
    ''' This should be done to the envelope when the envelope has been placed in the local message queue. 
    ''' (when the queue was disconnected). The reason we need to do this is because the destination list of the 
    ''' envelope has already been processed and cannot process it again, if we do not clear the custom params of
    ''' the envelope the the uid used in the pipeline manager, this envelope will expect itself in the
    ''' destination list.
    ''' </remarks>
    Protected Sub ClearRelevantCustomParams(ByRef oEnvRq As IEnvelope)

        Dim sMessageUID As String = oEnvRq.InternalMessageID
        oEnvRq.ClearCustomParams()
        oEnvRq.InternalMessageID = sMessageUID

    End Sub

    ''' <summary>
    '''     Prepare the envelope for delivery.
    ''' </summary>
    ''' <param name="oEnvRs">Response Envelope as the container of the service requested information.</param> 
    ''' <remarks>
    ''' </remarks>
    Protected Sub PrepareResponseMessage(ByRef oEnvRs As IEnvelope)

    End Sub

#End Region

#Region " ProcessMsg - "

    ''' <summary>
    '''     Asynchronous transmission of the envelope for processing. There is no response envelope to this method call.
    ''' </summary>
    ''' <param name="oEnv">Envelope to be transmitted.</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ProcessMsgAsync(ByVal oEnv As IEnvelope) _
        Implements IProcessMsg.ProcessMsgAsync

        Me.PrepareRequestMessage(oEnv)

        Dim oEnvProcess As IProcessMsg = GetSendTransportAdaptor(oEnv.ToAddressType)
        If Logger.ShouldLog(LogDefs.eLogLevel.eLOG_INFO) Then

            Logger.LogMsg(LogDefs.eLogLevel.eLOG_INFO, _
                          "Sending request to URL=:" & oEnv.ToAddress & _
                          ": using the :" & oEnv.ToAddressType & _
                          ": transport.", "", "")

        End If
        oEnvProcess.ProcessMsgAsync(oEnv)

        Me.PrepareResponseMessage(oEnv)

    End Sub

    ''' <summary>
    '''     Synchronous transmission of the envelope for processing. This method call includes the response envelope from the service requested. 
    ''' </summary>
    ''' <param name="oEnv">Request envelope to be transmitted.</param>
    ''' <returns>Response envelope to the request envelope.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function ProcessMsgSync(ByVal oEnv As IEnvelope) As IEnvelope _
        Implements IProcessMsg.ProcessMsgSync

        Dim oEnvRs As IEnvelope

        Me.PrepareRequestMessage(oEnv)

        Dim oEnvProcess As IProcessMsg = GetSendTransportAdaptor(oEnv.ToAddressType)
        If Logger.ShouldLog(LogDefs.eLogLevel.eLOG_INFO) Then

            Logger.LogMsg(LogDefs.eLogLevel.eLOG_INFO, _
                          "Sending request to URL=:" & oEnv.ToAddress & _
                          ": using the :" & oEnv.ToAddressType & _
                          ": transport.", "", "")

        End If
        If Logger.ShouldLog(LogDefs.eLogLevel.eLOG_XMLRALSTRING) Then

            Logger.LogMsg(LogDefs.eLogLevel.eLOG_XMLRALSTRING, "Sending:" & oEnv.XML, "", "")

        End If
        oEnvRs = oEnvProcess.ProcessMsgSync(oEnv)
        If Logger.ShouldLog(LogDefs.eLogLevel.eLOG_XMLRALSTRING) Then

            Logger.LogMsg(LogDefs.eLogLevel.eLOG_XMLRALSTRING, "Received:" & oEnvRs.XML, "", "")

        End If
        Me.PrepareResponseMessage(oEnvRs)

        Return oEnvRs

    End Function

    ''' <summary>
    '''     Asynchronous transmission of the envelope for processing. There is no response envelope to this method call.
    ''' </summary> 
    ''' <param name="sXMLrq">Envelope XML by reference to be transmitted.</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ProcessMsgASync(ByRef sXMLrq As String) _
        Implements IProcessMsgIfByRef.ProcessMsgASync
        Dim oEnvelopeRQ As New BRIRERAEnvelope.Envelope(sXMLrq)

        Me.ProcessMsgAsync(oEnvelopeRQ)

    End Sub

    ''' <summary>
    '''     Synchronous transmission of the envelope for processing. This method call includes the response envelope from the service requested. 
    ''' </summary>
    ''' <param name="sXMLrs">Response envelope XML by reference to be transmitted back to the Originator.</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub ProcessMsgSync(ByRef sXMLrq As String, _
                              ByRef sXMLrs As String) _
        Implements IProcessMsgIfByRef.ProcessMsgSync
        Dim oEnvelopeRQ As New BRIRERAEnvelope.Envelope(sXMLrq)

        ' Add per design example Response
        Dim oEnvelopeRS As BRIRERAEnvelope.Envelope

        oEnvelopeRS = Me.ProcessMsgSync(oEnvelopeRQ)

        '.......................
        ' Return the Response
        '.......................
        sXMLrs = oEnvelopeRS.XML()

    End Sub

    ''' <summary>
    '''     Stub method to return the process message object that matches roughtly what the
    '''     connecting system expects from ToAddressType etc.
    ''' </summary>
    ''' <param name="sAddressType">Address Type to transport the envelope with.</param>  
    ''' <remarks>
    ''' </remarks>
    Protected Function GetSendTransportAdaptor(ByRef sAddressType As String) As IProcessMsg

        Dim oIPM As IProcessMsg

        '--------------------------------------
        ' Get the output object through a stub 
        '--------------------------------------
        Select Case sAddressType.ToUpper()

            'handle all SOAP calls the same, since we want to leverage
            'XML Docs for all calls
            Case C_sDestinationServerURLSOAPPrefix

                oIPM = New BRIRERASoapXmlDocTransportWse3Sender

            Case C_sDestinationServerURLHTTPPrefix

                oIPM = New HTTPSender

            Case "MSMQ"

                oIPM = New MSMQSender

            Case "MSSQL"

                oIPM = New MSSQLSender

            Case Else

                oIPM = Nothing

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, _
                                "No send transport adaptor available for " & sAddressType, "", "")


                Throw New Exception("No send transport adaptor available for " & sAddressType)

        End Select

        Return oIPM
    End Function

#End Region

End Class

Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.ProcessMsg
Imports BRIRERA.Core.Services

''' <summary>
''' Base for send adaptors. Both ProcessMsg entry points set m_sUrl before any other work.
''' </summary>
Public MustInherit Class BaseSend
    Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsg
    Protected m_sUrl As String

    ''' <summary>
    ''' Procedure:      ProcessMsgAsync
    ''' Description:    Calls the destination Web Service Asynchronously            
    ''' </summary>
    Public Overridable Sub ProcessMsgAsync(ByVal oEnv As IEnvelope) Implements IProcessMsg.ProcessMsgAsync
        SetUrl(oEnv)
    End Sub

    ''' <summary>
    ''' Procedure:      ProcessMsgSync
    ''' Description:    Calls the destination Web Service Synchronously              
    ''' </summary>
    Public Overridable Function ProcessMsgSync(ByVal oEnv As IEnvelope) As IEnvelope Implements IProcessMsg.ProcessMsgSync
        SetUrl(oEnv)
    End Function


    ''' <summary>
    ''' Procedure:      SetUrl
    ''' Description:    Sets the url of the destination Web Service           
    ''' </summary>
    Protected Overridable Sub SetUrl(ByRef oEnv As IEnvelope)
        'get the url from the custom params or envelope
        m_sUrl = oEnv.GetCustomParam(BRIRERAConstants.C_sCustomParamBRIRERACore, BRIRERAConstants.C_sCustomParamOverrideDestinationServerURL)

        ' An BRIRERACore/OverrideDestinationServerURL custom param takes precedence over the
        ' recipient. In VB, Nothing also equals "", so a missing param falls back to ToAddress
        ' too.
        If m_sUrl = "" Then
            m_sUrl = oEnv.ToAddress
        End If
    End Sub

    Public Overridable Function GetBaseContext() As BRIRERA.Core.Services.BaseContext
        ' Only an already created context is fetched here, so the transport reuses the one the
        ' application adaptor set.
        Dim oContextManager As ContextManager = ContextManager.getContextManager(False)
        Dim oBaseContext As BaseContext

        ' beause this is transport layer and the applicationadaptor has already set a context we only need to get
        ' that context to ensure we use the existing context as we dont want to recreate a new context
        oBaseContext = oContextManager.GetExistingContext()

        Return oBaseContext
    End Function

End Class

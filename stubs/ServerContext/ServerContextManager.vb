' Stand-in for the BRIRERA server's context manager and server context. The server that loads
' application adaptors is not part of this code; these plain classes give BRIRERAComponent and
' BRIRERAServicedComponent the server context they ask for. Named in the configuration under
' ServerContextManagerObjectImplementation.
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Interfaces.ServerContext

Public Class ServerContextManager
    Inherits ContextManager

    Protected Overrides Function GetNewContext(ByRef sMessageID As String) As BaseContext
        Dim oContext As New ServerContext
        oContext.m_sSessionID = Guid.NewGuid.ToString
        oContext.m_sMessageID = If(sMessageID = "", Guid.NewGuid.ToString, sMessageID)
        SetContext(sMessageID, oContext)
        Return oContext
    End Function
End Class

Public Class ServerContext
    Inherits BaseContext
    Implements IServerContext

    Private m_oStatus As New BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML
    Private m_oLogDetail As New LogDetail
    Private m_oEnvRq, m_oEnvRs As IEnvelope
    Private m_bContinue As Boolean = True
    Private m_bLastStatus As Boolean = True
    Private m_bContinueOnError As Boolean
    Private m_oTransitionData As New IPipelineTransitionData
    Private m_oServerContext As IServerContext

    Public Property status As BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML Implements IServerContext.status
        Get
            Return m_oStatus
        End Get
        Set(ByVal value As BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML)
            m_oStatus = value
        End Set
    End Property

    Public Property threadLogDetail As LogDetail Implements IServerContext.threadLogDetail
        Get
            Return m_oLogDetail
        End Get
        Set(ByVal value As LogDetail)
            m_oLogDetail = value
        End Set
    End Property

    Public Property envRq As IEnvelope Implements IServerContext.envRq
        Get
            Return m_oEnvRq
        End Get
        Set(ByVal value As IEnvelope)
            m_oEnvRq = value
        End Set
    End Property

    Public Property envRs As IEnvelope Implements IServerContext.envRs
        Get
            Return m_oEnvRs
        End Get
        Set(ByVal value As IEnvelope)
            m_oEnvRs = value
        End Set
    End Property

    Public Property continueProcessingPipeline As Boolean Implements IServerContext.continueProcessingPipeline
        Get
            Return m_bContinue
        End Get
        Set(ByVal value As Boolean)
            m_bContinue = value
        End Set
    End Property

    Public Property lastAdaptorProcessingStatus As Boolean Implements IServerContext.lastAdaptorProcessingStatus
        Get
            Return m_bLastStatus
        End Get
        Set(ByVal value As Boolean)
            m_bLastStatus = value
        End Set
    End Property

    Public Property continueProcessingPipelineOnAppAdaptorProcessingError As Boolean Implements IServerContext.continueProcessingPipelineOnAppAdaptorProcessingError
        Get
            Return m_bContinueOnError
        End Get
        Set(ByVal value As Boolean)
            m_bContinueOnError = value
        End Set
    End Property

    Public ReadOnly Property XsltManager As IXsltManager Implements IServerContext.XsltManager
        Get
            Return Me
        End Get
    End Property

    Public Property PipelineTransitionData As IPipelineTransitionData Implements IServerContext.PipelineTransitionData
        Get
            Return m_oTransitionData
        End Get
        Set(ByVal value As IPipelineTransitionData)
            m_oTransitionData = value
        End Set
    End Property

    Public ReadOnly Property BRIRERARootPath As String Implements IServerContext.BRIRERARootPath
        Get
            Return BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath
        End Get
    End Property

    Public Property serverContext As IServerContext Implements IServerContextAware.serverContext
        Get
            Return If(m_oServerContext, Me)
        End Get
        Set(ByVal value As IServerContext)
            m_oServerContext = value
        End Set
    End Property

    Public Function InitLoggingParams() As Object Implements IServerContext.InitLoggingParams
        m_oLogDetail = New LogDetail
        Return Nothing
    End Function

    Public Overrides Function GetLogManager() As ILogWriter Implements IServerContext.GetLogManager
        Return MyBase.GetLogManager()
    End Function

    Public Overrides Function ShouldLog(ByVal eLogLevel As LogDefs.eLogLevel) As Boolean Implements IServerContext.ShouldLog
        Return MyBase.ShouldLog(eLogLevel)
    End Function

    Public Function ClearPipelineCache() As Object Implements IServerContext.ClearPipelineCache
        m_oTransitionData.ClearCollections()
        Return Nothing
    End Function

    Public Function ClearXsltCache() As Object Implements IServerContext.ClearXsltCache
        Return Nothing
    End Function

    Public Function ClearAllCaches() As Object Implements IServerContext.ClearAllCaches
        ClearPipelineCache()
        Return ClearXsltCache()
    End Function

    Public Sub ProcessMsgAsync(ByVal oEnv As IEnvelope) Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsg.ProcessMsgAsync
        m_oEnvRq = oEnv
    End Sub

    Public Function ProcessMsgSync(ByVal oEnv As IEnvelope) As IEnvelope Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsg.ProcessMsgSync
        m_oEnvRq = oEnv
        m_oEnvRs = oEnv.CreateResponse()
        Return m_oEnvRs
    End Function

    ''' <summary>
    ''' The stand-in has no XSLT engine; nothing is transformed.
    ''' </summary>
    Public Function Transform(ByRef sResolveName As String, ByRef sContext As String, ByRef sXmlToTransform As String, ByRef sTransformResult As String) As Boolean Implements IXsltManager.Transform
        Return False
    End Function

    Public Function Transform(ByRef sXslPath As String, ByRef sXmlToTransform As String, ByRef sTransformResult As String) As Boolean Implements IXsltManager.Transform
        Return False
    End Function

    Public Function ModuleName() As String Implements IXsltManager.ModuleName
        Return "ServerContext"
    End Function
End Class

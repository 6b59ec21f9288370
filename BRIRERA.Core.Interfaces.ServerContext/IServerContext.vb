Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.XMLSchemaClasses.ErrorXML
Imports BRIRERA.Core.Interfaces.ProcessMsg

''' <summary>
''' One context object is shared by every component that processes a request.
''' </summary>
Public Interface IServerContext
    'the server context inherits properties and methods from IProcessMsg and IXsltManager Interfaces


    Inherits IProcessMsg, IXsltManager


    ''' <summary>
    ''' Error status carried as ErrorXML.
    ''' </summary>
    Property status() As BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML

    Property threadLogDetail() As LogDetail

    ''' <summary>
    ''' Request and response envelopes for the current message.
    ''' </summary>
    Property envRq() As IEnvelope
    Property envRs() As Envelope.IEnvelope

    '- if a processor fails you may wish to disable further pipeline processing. Or if an error is encountered in one
    '  thread that you wish to terminate all the pipeline processing threads
    Property continueProcessingPipeline() As Boolean

    '- the last processing error encountered by the adaptors. This is process state at the server context level
    Property lastAdaptorProcessingStatus() As Boolean

    Property continueProcessingPipelineOnAppAdaptorProcessingError() As Boolean

    '- inherits from IXsltManager, this allows the server context to manage XSLTs (Transformations)
    ReadOnly Property XsltManager() As IXsltManager

    ''' <summary>
    ''' Envelope and XML collections passed between handler and transformation stages.
    ''' </summary>
    Property PipelineTransitionData() As IPipelineTransitionData

    ReadOnly Property BRIRERARootPath() As String

    '- initilises the logging class instance
    Function InitLoggingParams()

    '- method to intialise an instance of the log class from which the server context can obtain an instance; the interface publishers can then call methods on the interface without having to redefine those methods in terms of the parameters they must map to
    Function GetLogManager() As Logging.ILogWriter

    Function ClearPipelineCache()

    Function ClearXsltCache()

    Function ClearAllCaches()

    '- returns true if the log level severity is high enough to be written to the log based on the LogLevelCriteriaOperator. 
    Function ShouldLog(ByVal eLogLevel As LogDefs.eLogLevel) As Boolean

End Interface

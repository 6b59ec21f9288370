#Region "Imports"
Imports System.Xml
#End Region

''' <summary>
''' These are names of config settings, custom params and registry values, plus flag values.
''' Changing a value changes what is looked up, so it must stay in step with config files, registry
''' and message senders.
''' </summary>
Public Module BRIRERAConstants
    ''' <summary>
    ''' This holds an apostrophe, not a double quote. Constants without As are typed as String by
    ''' their literals.
    ''' </summary>
    Public Const vbQuote = "'"
    ' config file settings      
    Public Const C_sBRIRERARootPath As String = "BRIRERARootPath"
    Public Const TRANSPORT_ADAPTER As String = "TRANSPORT"
    Public Const APPLICATION_ADAPTER As String = "APPLICATION"


    'Company
    ''' <summary>
    ''' Specifies the unique ID or name of the company that sent this message
    ''' </summary>
    Public Const PROPERTY_CURRENTCOMPANY = "MyCompany"

    'route never Flag
    ''' <summary>
    ''' A flag (1 or 0 as a string value) that if appears and has a value of 1 then the message will 
    ''' never get routed even if a target recipient exists.
    ''' </summary>
    Public Const PROPERTY_NeverRouteMessages = "NeverRouteMessages"

    ''' <summary>
    ''' Values start at 1, so 0 is not a member.
    ''' </summary>
    Public Enum eRoutingAdaptorType
        eTransportAdaptor = 1
        eApplicationAdaptor = 2
    End Enum

    ''' <summary>
    ''' Unknown is 3, not 0. An uninitialised variable of this type is 0 and matches no member.
    ''' </summary>
    Public Enum eEnvelopeType
        eEnvelopeSYTATIA = 1
        eEnvelopeE3 = 2
        eEnvelopeUnknown = 3
    End Enum

    ''' <summary>
    ''' When set to 1 then the app will never route messages. We can explicitly override the msmq queue
    ''' to send the message to using the queue injector GUI.
    ''' </summary>
    Public Const C_sNeverRouteMessagesFlagValueTrue = "1"
    ''' <summary>
    ''' Flags are compared as the strings "1" and "0", not as Booleans.
    ''' </summary>
    Public Const C_sNeverRouteMessagesFlagValueFalse = "0"
    'Registry Value_Use Queues And Message Correlation Manager
    ''' <summary>
    ''' Flag indicating whether to use or not the Queues and MessageCorrelationManager in the CallWebServiceOperator class,
    ''' currently used for debugging during performance tests, determines whether or not all DB calls
    ''' go through or not.
    ''' </summary>
    Public Const C_sRegistryValue_UseQueuesAndMessageCorrelationManager = "UseQueuesAndMessageCorrelationManager"
    Public Const C_sRequestSourceComputer = "RequestSourceComputer"
    Public Const C_sRequestSourceIPAddress = "RequestSourceIPAddress"
    Public Const C_sRequestSourceUser = "RequestSourceUser"

    '###################### CUSTOM PARAMS ##############################
    Public Const C_sCustomParamBRIRERACore = "BRIRERACore"
    Public Const C_sCustomParamToAddress = "ToAddress"
    Public Const C_sCustomParamFromAddress = "FromAddress"
    Public Const C_sCustomParamToAddressTransportType = "ToAddressTransportType"
    Public Const C_sCustomParamFromAddressTransportType = "FromAddressTransportType"
    ''' <summary>
    ''' Read by BaseSend.SetUrl. An empty value falls back to the envelope ToAddress.
    ''' </summary>
    Public Const C_sCustomParamOverrideDestinationServerURL = "OverrideDestinationServerURL"
    Public Const C_sCustomParamOverrideTransportType = "OverrideTransportType"
    Public Const C_sCustomParamQueueDeliveryMethod = "QueueDeliveryMethod"
    Public Const C_sCustomParamValueQueueDeliveryExpress = "QueueDeliveryMethodExpress"
    Public Const C_sCustomParamValueQueueDeliveryRecoverable = "QueueDeliveryMethodRecoverable"
    Public Const C_sCustomParamSendResponses = "SendResponses"
    Public Const C_sCustomParamSendResponsesValueTrue = "1"
    Public Const C_sCustomParamSendResponsesValueFalse = "0"

    Public Const C_sBRIRERAContext = "BRIRERAContext"

    Public Const C_sCustomParamUniqueID = "UniqueID"

    Public Const C_sRunAsyncOnSync = "RunAsyncOnSync"
    Public Const C_sRunAsyncOnSyncFalse = "0"
    Public Const C_sRunAsyncOnSyncTrue = "1"

    'pipeline manager request queue name registry key value
    ''' <summary>
    ''' Value found in the Config file used as the name of the pipeline messages request queue
    ''' </summary>
    Public Const C_sPipelineManager_CustomParamRequestQ = "BRIRERARequestQ"

    'pipeline process - control flow
    ''' <summary>
    ''' Value in the Config file  used to determine whether a Pipeline is processed Syncronously 
    ''' (ControlFlowExecution)
    ''' </summary>
    Public Const C_sPipelineManager_ControlFlowExecution = "ControlFlowExecution"

    'pipeline process - simple flow
    ''' <summary>
    ''' Value in the Config file  used to determine whether a Pipeline is processed Asyncronously 
    ''' (SimpleFlowExecution)
    ''' </summary>
    Public Const C_sPipelineManager_SimpleFlowExecution = "LinearFlowExecution"

    'server url with a new http or soap moniker
    Public Const C_sDestinationServerWSDL = "DestinationServerWSDL"
    Public Const C_sDestinationServerURL = "DestinationServerURL"
    Public Const C_sDestinationServerURLHTTPPrefix = "HTTP"
    Public Const C_sDestinationServerURLSOAPPrefix = "SOAP"
    Public Const C_sConfiguredClientTransport = "Transport"

    'this value can be used to override the hardcoded timuouts in esbclientsoap, esbclienthttp, esbclientsoapxmldoc
    Public Const C_sSoapRpcTimeout = "SoapRpcTimeout"
    Public Const C_sSoapDocumentTimeout = "SoapDocumentTimeout"
    Public Const C_sHttpTimeout = "HttpTimeout"

    Public Const C_sPipelineManager_ContinueProcessingPipelineCustomParamName = "ContinueProcessingPipeline"
    'Release 6.2.4
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameTrue = "1"
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameFalse = "0"

    Public Const C_sPipelineManager = "PipelineManager"

    Public Const C_sPipelineManager_PipelineID = "PipelineID"


    Public Const C_sOverrideProcessInParallel = "OverrideProcessInParallel"

    Public Const C_sAttachments_StorageBasePath = "StorageBasePath"
    Public Const C_sAttachmentProcessorRoleServer = "Server"
    Public Const C_sAttachmentProcessorRoleClient = "Client"
    ''' <summary>
    ''' Used to ensure that attachments are only processed once.
    ''' </summary>
    Public Const C_sCustomParamSaveAttachments = "SaveAttachments"
    ''' <summary>
    ''' Flag values for the SaveAttachments custom param, compared as strings.
    ''' </summary>
    Public Const C_sSaveAttachmentsFalse = "0"
    Public Const C_sSaveAttachmentsTrue = "1"

    ''' <summary>
    ''' Registry key paths are given without a hive.
    ''' </summary>
    Public Const C_sTestAreaRegistryKeyPath = "SOFTWARE\GARVANEX\BRIRERA\TestArea"
    Public Const C_sTestAreaRegistryValue_SleepTime = "SleepTime"
    Public Const C_sTestAreaRegistryValue_XMLRequestDataFilePath = "XMLRequestDataFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQTestLogFilePath = "TestLogFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQEditor = "Editor"
    Public Const C_sTestAreaRegistryValue_MSMQSaveFilesToPath = "SaveFilesToPath"


    Public Const C_sStressTesterRegistryKeyPath = "SOFTWARE\GARVANEX\BRIRERA\TestArea\StressTester\GARVANEXSelector"
    Public Const C_sStressTesterRegistryValue_IAppAdaptorImplementationProgID = "IAppAdaptorImplementationProgID"

End Module

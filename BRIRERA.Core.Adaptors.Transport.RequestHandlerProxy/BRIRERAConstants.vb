Public Module BRIRERAConstants

    Public Const vbQuote As String = "'"

    '
    ' Constants related to the BRIRERA location
    '
    Public Const C_sBRIRERARootPath As String = "BRIRERARootPath"

    Public Enum eRoutingAdaptorType
        eTransportAdaptor = 1
        eApplicationAdaptor = 2
    End Enum

    Public Enum eEnvelopeType
        eEnvelopeSYTATIA = 1
        eEnvelopeE3 = 2
        eEnvelopeUnknown = 3
    End Enum

    Public Const TRANSPORT_ADAPTER As String = "TRANSPORT"
    Public Const APPLICATION_ADAPTER As String = "APPLICATION"
    '
    ' Constants related to the BRIRERA Envelope
    '
    Public Const PROPERTY_CURRENTCOMPANY As String = "MyCompany"

    'Constant relating to the custom property that allows the 
    'requestors of BRIRERA service to specify that the request message
    'should NOT be logged to BRIRERA_DIAGNOSTICS. Currently, this is only used
    'by the SSIS Transfer Login service.
    Public Const PROPERTY_NeverRouteMessages As String = "NeverRouteMessages"
    Public Const C_sNeverRouteMessagesFlagValueTrue As String = "1"
    Public Const C_sNeverRouteMessagesFlagValueFalse As String = "0"

    'This constant is used to stored a registry key value that specifies
    'when queues and message correlation are supported. TRUE = 1, FALSE = 0.
    'See the BRIRERA specification for more insight into the required BRIRERA functionality
    'tied to this registry key. 
    Public Const C_sRegistryValue_UseQueuesAndMessageCorrelationManager As String = "UseQueuesAndMessageCorrelationManager"

    'Constants related to the original destination of a place an BRIRERA service request
    'was intitated
    Public Const C_sRequestSourceComputer As String = "RequestSourceComputer"
    Public Const C_sRequestSourceIPAddress As String = "RequestSourceIPAddress"
    Public Const C_sRequestSourceUser As String = "RequestSourceUser"

    'Constants related to a the default custom property bag that each adapter
    Public Const C_sCustomParamBRIRERACore As String = "BRIRERACore"

    Public Const C_sCustomParamToAddress As String = "ToAddress"
    Public Const C_sCustomParamFromAddress As String = "FromAddress"
    Public Const C_sCustomParamToAddressTransportType As String = "ToAddressTransportType"
    Public Const C_sCustomParamFromAddressTransportType As String = "FromAddressTransportType"
    Public Const C_sCustomParamOverrideDestinationServerURL As String = "OverrideDestinationServerURL"
    Public Const C_sCustomParamOverrideTransportType As String = "OverrideTransportType"
    Public Const C_sCustomParamQueueDeliveryMethod As String = "QueueDeliveryMethod"

    Public Const C_sCustomParamValueQueueDeliveryExpress As String = "QueueDeliveryMethodExpress"
    Public Const C_sCustomParamValueQueueDeliveryRecoverable As String = "QueueDeliveryMethodRecoverable"

    Public Const C_sCustomParamSendResponses As String = "SendResponses"

    Public Const C_sCustomParamSendResponsesValueTrue As String = "1"
    Public Const C_sCustomParamSendResponsesValueFalse As String = "0"

    'Constant for the BRIRERAContext custom property bag that is supported by the pipeline manager
    Public Const C_sBRIRERAContext As String = "BRIRERAContext"

    'Constant for the UniqueID custom property 
    Public Const C_sCustomParamUniqueID As String = "UniqueID"

    'Constant for the Boolean custom property passed across the BRIRERA bus to indicate
    'if the async request should be run asyncronously if Transport = TRUE and Adaptor = TRUE.
    'This allows an BRIRERA service consumer to specify if an async request for a
    'synchronous adaptor (i.e. a DB proc) should be run as a syncrhonous or 
    'asycrhonous request.
    Public Const C_sRunAsyncOnSync As String = "RunAsyncOnSync"
    Public Const C_sRunAsyncOnSyncFalse As String = "0"
    Public Const C_sRunAsyncOnSyncTrue As String = "1"

    'Constants related to the pipeline custom property bag 
    'namespace = PipelineManager
    Public Const C_sPipelineManager_CustomParamRequestQ As String = "BRIRERARequestQ"
    Public Const C_sPipelineManager_ControlFlowExecution As String = "ControlFlowExecution"
    ' For backward compatibliity,  LinearFlowExecution was simply renames to SimpleFlowExecution
    Public Const C_sPipelineManager_SimpleFlowExecution As String = "LinearFlowExecution"

    ' 
    ' configuration properties
    '
    Public Const C_sDestinationServerWSDL As String = "DestinationServerWSDL"
    Public Const C_sDestinationServerURL As String = "DestinationServerURL"
    Public Const C_sDestinationServerURLHTTPPrefix As String = "HTTP"
    Public Const C_sDestinationServerURLSOAPPrefix As String = "SOAP"
    Public Const C_sConfiguredClientTransport As String = "Transport"

    ' SoapRpcTimeout- number of seconds that a SOAP-RPC request should wait
    ' before timing out
    Public Const C_sSoapRpcTimeout As String = "SoapRpcTimeout"

    ' SoapDocumentTimeout- number of seconds that a SOAP-DOCUMENT request should wait
    ' before timing out
    Public Const C_sSoapDocumentTimeout As String = "SoapDocumentTimeout"

    ' HttpTimeout- number of seconds that a HTTP request should wait
    ' before timing out
    Public Const C_sHttpTimeout As String = "HttpTimeout"

    ' soap response checking
    Public Const C_sPipelineManager_ContinueProcessingPipelineCustomParamName As String = "ContinueProcessingPipeline"
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameTrue As String = "1"
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameFalse As String = "0"

    Public Const C_sPipelineManager As String = "PipelineManager"
    Public Const C_sPipelineManager_PipelineID As String = "PipelineID"

    '
    ' Override values related to the default process in parallel configuration setting
    '
    Public Const C_sOverrideProcessInParallel As String = "OverrideProcessInParallel"

    ' 
    ' Commonly used configuration values related to Attachments
    '
    Public Const C_sAttachments_StorageBasePath As String = "StorageBasePath"
    Public Const C_sAttachmentProcessorRoleServer As String = "Server"
    Public Const C_sAttachmentProcessorRoleClient As String = "Client"

    ' 
    ' Attachment handling
    '
    Public Const C_sCustomParamSaveAttachments As String = "SaveAttachments"
    Public Const C_sSaveAttachmentsFalse As String = "0"
    Public Const C_sSaveAttachmentsTrue As String = "1"

    '
    ' Registry keys and value names used by the MSMQ Test Considerations
    '
    Public Const C_sTestAreaRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea"
    Public Const C_sTestAreaRegistryValue_SleepTime As String = "SleepTime"
    Public Const C_sTestAreaRegistryValue_XMLRequestDataFilePath As String = "XMLRequestDataFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQTestLogFilePath As String = "TestLogFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQEditor As String = "Editor"
    Public Const C_sTestAreaRegistryValue_MSMQSaveFilesToPath As String = "SaveFilesToPath"

    '
    ' Registry keys and value names exclusive to the BRIRERAStressTester
    '
    Public Const C_sStressTesterRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea\StressTester\GARVANEXSelector"
    Public Const C_sStressTesterRegistryValue_IAppAdaptorImplementationProgID As String = "IAppAdaptorImplementationProgID"

End Module

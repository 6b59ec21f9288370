' Declares the string constants and two enums shared by the core: parameter and configuration
' names, the text values some of those names take, and registry subkey paths. Flag-like settings
' are held as strings, "1" for on and "0" for off, rather than as Boolean. Being Const, each value
' is compiled into any code that uses it, so a caller in another assembly keeps the old value
' until it is rebuilt.
Option Strict On
Option Explicit On 

Imports System

''' <summary>
''' As a Module, its members can be used without the BRIRERAConstants prefix wherever the namespace
''' is in scope.
''' </summary>
Public Module BRIRERAConstants

    ''' <summary>
    ''' Despite its name this holds a single apostrophe, not a double-quote character.
    ''' </summary>
    Public Const vbQuote As String = "'"

#Region "Registry Related Values"

    Public Const C_sBRIRERARootPath As String = "BRIRERARootPath"

#End Region

    Public Const TRANSPORT_ADAPTER As String = "TRANSPORT"
    Public Const APPLICATION_ADAPTER As String = "APPLICATION"

    Public Const PROPERTY_CURRENTCOMPANY As String = "MyCompany"

    Public Const PROPERTY_NeverRouteMessages As String = "NeverRouteMessages"
    ''' <summary>
    ''' These flag values are strings, so a setting of "True" or "yes" equals neither "1" nor "0".
    ''' </summary>
    Public Const C_sNeverRouteMessagesFlagValueTrue As String = "1"
    Public Const C_sNeverRouteMessagesFlagValueFalse As String = "0"

    Public Const C_sRegistryValue_UseQueuesAndMessageCorrelationManager As String = "UseQueuesAndMessageCorrelationManager"

    Public Const C_sRequestSourceComputer As String = "RequestSourceComputer"
    Public Const C_sRequestSourceIPAddress As String = "RequestSourceIPAddress"
    Public Const C_sRequestSourceUser As String = "RequestSourceUser"

    Public Const C_sCustomParamBRIRERACore As String = "BRIRERACore"
    Public Const C_sCustomParamToAddress As String = "ToAddress"
    Public Const C_sCustomParamFromAddress As String = "FromAddress"
    Public Const C_sCustomParamToAddressTransportType As String = "ToAddressTransportType"
    Public Const C_sCustomParamFromAddressTransportType As String = "FromAddressTransportType"
    Public Const C_sCustomParamOverrideDestinationServerURL As String = "OverrideDestinationServerURL"
    Public Const C_sCustomParamOverrideTransportType As String = "OverrideTransportType"
    Public Const C_sCustomParamQueueDeliveryMethod As String = "QueueDeliveryMethod"
    ''' <summary>
    ''' Both values begin with the same text as the QueueDeliveryMethod name, so a StartsWith check
    ''' on that name would also match them.
    ''' </summary>
    Public Const C_sCustomParamValueQueueDeliveryExpress As String = "QueueDeliveryMethodExpress"
    Public Const C_sCustomParamValueQueueDeliveryRecoverable As String = "QueueDeliveryMethodRecoverable"
    Public Const C_sCustomParamSendResponses As String = "SendResponses"
    Public Const C_sCustomParamSendResponsesValueTrue As String = "1"
    Public Const C_sCustomParamSendResponsesValueFalse As String = "0"
    Public Const C_sBRIRERAContext As String = "BRIRERAContext"
    Public Const C_sCustomParamUniqueID As String = "UniqueID"
    Public Const C_sRunAsyncOnSync As String = "RunAsyncOnSync"
    Public Const C_sRunAsyncOnSyncFalse As String = "0"
    Public Const C_sRunAsyncOnSyncTrue As String = "1"
    Public Const C_sPipelineManager_CustomParamRequestQ As String = "BRIRERARequestQ"
    Public Const C_sPipelineManager_ControlFlowExecution As String = "ControlFlowExecution"
    ''' <summary>
    ''' The constant name says Simple, but its text is LinearFlowExecution, and that text is what
    ''' gets stored or compared.
    ''' </summary>
    Public Const C_sPipelineManager_SimpleFlowExecution As String = "LinearFlowExecution"

    Public Const C_sDestinationServerWSDL As String = "DestinationServerWSDL"
    Public Const C_sDestinationServerURL As String = "DestinationServerURL"
    Public Const C_sDestinationServerURLHTTPPrefix As String = "HTTP"
    Public Const C_sDestinationServerURLSOAPPrefix As String = "SOAP"
    Public Const C_sConfiguredClientTransport As String = "Transport"
    Public Const C_sSoapRpcTimeout As String = "SoapRpcTimeout"
    Public Const C_sSoapDocumentTimeout As String = "SoapDocumentTimeout"
    Public Const C_sHttpTimeout As String = "HttpTimeout"

    Public Const C_sPipelineManager_ContinueProcessingPipelineCustomParamName As String = "ContinueProcessingPipeline"
    ''' <summary>
    ''' Despite the b prefix, both of these are String values, "1" and "0", like the other flags.
    ''' </summary>
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameTrue As String = "1"
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameFalse As String = "0"
    Public Const C_sPipelineManager As String = "PipelineManager"
    Public Const C_sPipelineManager_PipelineID As String = "PipelineID"
    Public Const C_sOverrideProcessInParallel As String = "OverrideProcessInParallel"

    Public Const C_sAttachments_StorageBasePath As String = "StorageBasePath"
    Public Const C_sAttachmentProcessorRoleServer As String = "Server"
    Public Const C_sAttachmentProcessorRoleClient As String = "Client"
    Public Const C_sCustomParamSaveAttachments As String = "SaveAttachments"
    Public Const C_sSaveAttachmentsFalse As String = "0"
    Public Const C_sSaveAttachmentsTrue As String = "1"

    ''' <summary>
    ''' These are subkey paths without a hive. BRIRERARegistryConfig opens every path it is given
    ''' under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Const C_sTestAreaRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea"

    Public Const C_sTestAreaRegistryValue_SleepTime As String = "SleepTime"

    Public Const C_sTestAreaRegistryValue_XMLRequestDataFilePath As String = "XMLRequestDataFilePath"

    ''' <summary>
    ''' The MSMQ in these constant names does not appear in their values, so the stored names are,
    ''' for example, TestLogFilePath and Editor.
    ''' </summary>
    Public Const C_sTestAreaRegistryValue_MSMQTestLogFilePath As String = "TestLogFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQEditor As String = "Editor"
    Public Const C_sTestAreaRegistryValue_MSMQSaveFilesToPath As String = "SaveFilesToPath"

    ''' <summary>
    ''' This key sits below C_sTestAreaRegistryKeyPath, whose full text it repeats rather than
    ''' builds on, so renaming the test area key means changing both strings.
    ''' </summary>
    Public Const C_sStressTesterRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea\StressTester\GARVANEXSelector"
    Public Const C_sStressTesterRegistryValue_IAppAdaptorImplementationProgID As String = "IAppAdaptorImplementationProgID"

    ''' <summary>
    ''' Members start at 1, so an enum variable left at its default of 0 matches no member;
    ''' eEnvelopeUnknown is 3, not that default.
    ''' </summary>
    Public Enum eEnvelopeType
        eEnvelopeSYTATIA = 1
        eEnvelopeE3 = 2
        eEnvelopeUnknown = 3
    End Enum
    ''' <summary>
    ''' This enum also starts at 1, so a value of 0 is neither adaptor kind.
    ''' </summary>
    Public Enum eRoutingAdaptorType
        eTransportAdaptor = 1
        eApplicationAdaptor = 2
    End Enum

End Module

' Declares the assembly CLS-compliant and gathers, in one module, the string keys and flag values
' that client-side code uses to name custom parameters, registry values, configuration entries and
' envelope properties. Because these are compile-time constants, each caller compares or looks up
' by text, so changing a value changes the key that every caller reads or writes. Every on/off
' flag here is a string pair of "1" and "0" rather than a Boolean.
Option Strict On
Option Explicit On 

Imports System

Imports BRIRERA.Core
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.XMLSchemaClasses.PipelineComponentConfigurations
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Services.PerfMonitorManager
Imports BRIRERA.Core.Interfaces
Imports BRIRERA.Core.Interfaces.Pipeline
Imports BRIRERA.Core.Interfaces.Routing
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Interfaces.Security


<Assembly: System.CLSCompliant(True)> 

''' <summary>
''' Provide the settings to initialize the client namespace.
''' </summary>
''' <remarks></remarks>
Public Module BRIRERAConstants

    ''' <summary>
    ''' Holds the single apostrophe character, not a double quotation mark.
    ''' </summary>
    Public Const vbQuote As String = "'"

    ''' <summary>
    ''' Constantish.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const C_sBRIRERARootPath As String = "BRIRERARootPath"

    ''' <summary>
    ''' Indication that the adaptor exists at the transport level.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TRANSPORT_ADAPTER As String = "TRANSPORT"

    ''' <summary>
    ''' Indication that the adaptor exists at the application level.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const APPLICATION_ADAPTER As String = "APPLICATION"

    ''' <summary>
    ''' Used to store the company in the envelope.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PROPERTY_CURRENTCOMPANY As String = "MyCompany"

    ''' <summary>
    ''' The flag is stored as text under this property name, so a reader must compare it with the
    ''' "1" or "0" value below rather than convert it to a Boolean.
    ''' </summary>
    Public Const PROPERTY_NeverRouteMessages As String = "NeverRouteMessages"
    Public Const C_sNeverRouteMessagesFlagValueTrue As String = "1"
    Public Const C_sNeverRouteMessagesFlagValueFalse As String = "0"

    ''' <summary>
    ''' Name of a registry value; the key path it sits under is not given in this module.
    ''' </summary>
    Public Const C_sRegistryValue_UseQueuesAndMessageCorrelationManager As String = "UseQueuesAndMessageCorrelationManager"

    ''' <summary>
    ''' Keys that record where a request came from: the computer, its IP address and the user.
    ''' </summary>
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

    ''' <summary>
    ''' Custom parameter used to determine the queue delivery method.
    ''' </summary>
    Public Const C_sCustomParamQueueDeliveryMethod As String = "QueueDeliveryMethod"

    ''' <summary>
    ''' The two accepted values for the QueueDeliveryMethod custom parameter; any other text matches
    ''' neither.
    ''' </summary>
    Public Const C_sCustomParamValueQueueDeliveryExpress As String = "QueueDeliveryMethodExpress"
    Public Const C_sCustomParamValueQueueDeliveryRecoverable As String = "QueueDeliveryMethodRecoverable"

    ''' <summary>
    ''' Same "1"/"0" text convention as the other flags in this module.
    ''' </summary>
    Public Const C_sCustomParamSendResponses As String = "SendResponses"
    Public Const C_sCustomParamSendResponsesValueTrue As String = "1"
    Public Const C_sCustomParamSendResponsesValueFalse As String = "0"

    Public Const C_sBRIRERAContext As String = "BRIRERAContext"
    Public Const C_sCustomParamUniqueID As String = "UniqueID"

    ''' <summary>
    ''' Another "1"/"0" text flag, this time keyed as RunAsyncOnSync.
    ''' </summary>
    Public Const C_sRunAsyncOnSync As String = "RunAsyncOnSync"
    Public Const C_sRunAsyncOnSyncFalse As String = "0"
    Public Const C_sRunAsyncOnSyncTrue As String = "1"

    Public Const C_sPipelineManager_CustomParamRequestQ As String = "BRIRERARequestQ"

    ''' <summary>
    ''' The simple-flow constant holds the text LinearFlowExecution, so stored data will carry that
    ''' word and not "Simple".
    ''' </summary>
    Public Const C_sPipelineManager_ControlFlowExecution As String = "ControlFlowExecution"
    Public Const C_sPipelineManager_SimpleFlowExecution As String = "LinearFlowExecution"

    Public Const C_sDestinationServerWSDL As String = "DestinationServerWSDL"

    Public Const C_sDestinationServerURL As String = "DestinationServerURL"
    ''' <summary>
    ''' Short prefixes that can be tested against the start of a DestinationServerURL value to tell
    ''' the two kinds apart.
    ''' </summary>
    Public Const C_sDestinationServerURLHTTPPrefix As String = "HTTP"
    Public Const C_sDestinationServerURLSOAPPrefix As String = "SOAP"

    Public Const C_sConfiguredClientTransport As String = "Transport"

    ''' <summary>
    ''' Names of the timeout settings only; their units and defaults are not fixed here.
    ''' </summary>
    Public Const C_sSoapRpcTimeout As String = "SoapRpcTimeout"
    Public Const C_sSoapDocumentTimeout As String = "SoapDocumentTimeout"
    Public Const C_sHttpTimeout As String = "HttpTimeout"

    Public Const C_sPipelineManager_ContinueProcessingPipelineCustomParamName As String = "ContinueProcessingPipeline"
    ''' <summary>
    ''' Despite the C_b prefix, these are String constants holding "1" and "0", like the other
    ''' flags.
    ''' </summary>
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameTrue As String = "1"
    Public Const C_bPipelineManager_ContinueProcessingPipelineCustomParamNameFalse As String = "0"

    Public Const C_sPipelineManager As String = "PipelineManager"
    Public Const C_sPipelineManager_PipelineID As String = "PipelineID"
    Public Const C_sOverrideProcessInParallel As String = "OverrideProcessInParallel"

    Public Const C_sAttachments_StorageBasePath As String = "StorageBasePath"

    ''' <summary>
    ''' Role names that tell an attachment processor whether it runs on the server or the client
    ''' side.
    ''' </summary>
    Public Const C_sAttachmentProcessorRoleServer As String = "Server"
    Public Const C_sAttachmentProcessorRoleClient As String = "Client"

    Public Const C_sCustomParamSaveAttachments As String = "SaveAttachments"
    Public Const C_sSaveAttachmentsFalse As String = "0"
    Public Const C_sSaveAttachmentsTrue As String = "1"

    ''' <summary>
    ''' Paths are relative and carry no hive, so the caller picks the root key when opening them.
    ''' </summary>
    Public Const C_sTestAreaRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea"
    Public Const C_sTestAreaRegistryValue_SleepTime As String = "SleepTime"
    Public Const C_sTestAreaRegistryValue_XMLRequestDataFilePath As String = "XMLRequestDataFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQTestLogFilePath As String = "TestLogFilePath"
    Public Const C_sTestAreaRegistryValue_MSMQEditor As String = "Editor"
    Public Const C_sTestAreaRegistryValue_MSMQSaveFilesToPath As String = "SaveFilesToPath"

    ''' <summary>
    ''' This path sits under the TestArea path above, one StressTester level and one selector level
    ''' deeper.
    ''' </summary>
    Public Const C_sStressTesterRegistryKeyPath As String = "SOFTWARE\GARVANEX\BRIRERA\TestArea\StressTester\GARVANEXSelector"
    Public Const C_sStressTesterRegistryValue_IAppAdaptorImplementationProgID As String = "IAppAdaptorImplementationProgID"

    'Only used on the Client Side.
    Public Enum eRoutingAdaptorType
        ''' <summary>
        ''' Members start at 1, so an unset variable of this type holds 0 and matches neither
        ''' adaptor kind.
        ''' </summary>
        eTransportAdaptor = 1
        eApplicationAdaptor = 2
    End Enum

    ''' <summary>
    ''' Numbering also starts at 1, so 0 matches no member, while an unrecognised envelope is meant
    ''' to use the explicit eEnvelopeUnknown value of 3.
    ''' </summary>
    Enum eEnvelopeType
        eEnvelopeSYTATIA = 1
        eEnvelopeE3 = 2
        eEnvelopeUnknown = 3
    End Enum
End Module

Imports System.Xml
Imports System.IO


''' <summary>
''' Status values for messages
''' </summary>
''' <remarks>Flags</remarks>
Public Enum eEnvelopeStatus
    ''' <summary>
    ''' eSuccess is zero, so it is the absence of every other flag, not a bit of its own. Test
    ''' for it with "status = eEnvelopeStatus.eSuccess". The test "(status And eSuccess)
    ''' &lt;&gt; 0" is always False.
    ''' </summary>
    eSuccess = &H0
    ''' <summary>
    ''' Each value from here down is a single bit, so several can be set at once. For example,
    ''' eFailed Or eErrors gives 3, and eErrors Or eWarnings gives 6. Test one flag with
    ''' "(status And eEnvelopeStatus.eWarnings) &lt;&gt; 0".
    ''' </summary>
    eFailed = &H1
    ''' <summary>
    ''' The enum has no Flags attribute, so ToString on a combined value prints the number. A
    ''' value of 6 prints as "6", not as "eErrors, eWarnings".
    ''' </summary>
    eErrors = &H2
    eWarnings = &H4
    ''' <summary>
    ''' This is the highest bit in use. A new status has to take &amp;H10, then &amp;H20, so
    ''' that it cannot overlap an existing flag when values are combined with Or.
    ''' </summary>
    eInconsistentEnvelope = &H8 'Indicates an envelope type and XML did not match
End Enum

''' <summary>
''' An IEnvelope is also an IEnvelopeProvider, so an implementing class has to supply every
''' provider member as well as the ones below. Both interfaces declare PrettyFormatXML with the
''' same two signatures. One method can list both in its Implements clause, and that keeps the
''' output identical through either interface.
''' </summary>
Public Interface IEnvelope
    Inherits IEnvelopeProvider


    ''' <summary>
    ''' Switches the From and To addresses
    ''' </summary>
    ''' <remarks></remarks>
    Sub SwapToAndFromAddresses()

    ''' <summary>
    ''' Sets the internal envelope to the specified envelope provider
    ''' </summary>
    ''' <param name="oEnv"></param>
    ''' <remarks>Takes a IEnvelopeProvider and stores it into the InternalEnvelope object.</remarks>
    Sub SetInternalEnvelope(ByVal oEnv As IEnvelopeProvider)

    ''' <summary>
    ''' Gets the current internal envelope.
    ''' </summary>
    ''' <returns>Returns a IEnvelopeProvider object</returns>
    ''' <remarks></remarks>
    Function GetInternalEnvelope() As IEnvelopeProvider

    ''' <summary>
    ''' Unlike MessageType, this is read-write, so callers can change it after the envelope is
    ''' built.
    ''' </summary>
    Property DefaultEnvelopeType() As String

    ''' <summary>
    ''' Returns the document at the specified index.  bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="tDocumentName"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns></returns>
    ''' <remarks>bCopyDocument DEPRECATED.
    ''' Will return this distinct type as defined in the content.
    ''' Management abilities may be added in the future.</remarks>
    Function GetDocument(ByVal tDocumentName As System.Type, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Gets the requested document. bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="tDocumentName"></param>
    ''' <param name="lIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks>bCopyDocument DEPRECATED.  
    ''' Provides management capabilities in the future.
    ''' Document type is defined by the Document name(github issue #28) not the object.</remarks>
    Function GetDocument(ByVal tDocumentName As System.Type, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Returns the document at the specified index.  bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="tDocumentName"></param>
    ''' <param name="lIndex"></param>
    ''' <param name="lReturnedDocIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks>bCopyDocument DEPRECATED.  
    ''' Will return this distinct type as defined in the content.
    ''' Management abilities may be added in the future.</remarks>
    Function GetDocument(ByVal tDocumentName As System.Type, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument


    ''' <summary>
    ''' Gets the requested document. bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="tDocumentName"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns></returns>
    ''' <remarks>bCopyDocument DEPRECATED or about to be</remarks>
    Function GetDocumentAsObject(ByVal tDocumentName As System.Type, Optional ByVal bCopyDocument As Boolean = False) As Object
    'Return's an object of the type defined in the content.

    ''' <summary>
    ''' Gets the requested document. bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="tDocumentName"></param>
    ''' <param name="lIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns></returns>
    ''' <remarks>bCopyDocument DEPRECATED or about to be</remarks>
    Function GetDocumentAsObject(ByVal tDocumentName As System.Type, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Object
    'Return's an object of the type defined in the content.

    ''' <summary>
    ''' Returns the envelope as a formatted XML string from the specified xml string.
    ''' </summary>
    ''' <param name="oStream"></param>
    ''' <param name="bXMLDOMParseFirst"></param>
    ''' <returns>A pretty formatted XML string</returns>
    ''' <remarks>Formats properly</remarks>
    Function PrettyFormatXML(ByVal oStream As MemoryStream, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
    'This function is here to make sure that what we do here is the same as what another envelope provider would return
    'An envelope provider may decide to use something other than thr XmlDocument to serialize the XML

    ''' <summary>
    ''' Returns the envelope as a formatted XML string from the specified xml string.
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <param name="bXMLDOMParseFirst"></param>
    ''' <returns>A pretty formatted XML string</returns>
    ''' <remarks>Formats properly</remarks>
    Function PrettyFormatXML(ByVal sXML As String, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
    'This function is here to make sure that what we do here is the same as what another envelope provider would return
    'An envelope provider may decide to use something other than thr XmlDocument to serialize the XML

    ''' <summary>
    ''' Gets the message type.
    ''' </summary>
    ''' <value>The message type.</value>
    ''' <returns>Envelope.MessageType</returns>
    ''' <remarks>Is read only to ensure that thr is always just one way to get the message type, otherwise it could cause quite a lot of effort to
    ''' make sure that both or any interfaces are still in sync.</remarks>
    ReadOnly Property MessageType() As String

    ''' <summary>
    ''' Gets or sets the XML.
    ''' </summary>
    ''' <value>The XML.</value>
    ''' <returns>Envelope.XML</returns>
    ''' <exception cref="ArgumentNullException">Thrown if nothing was passed into the XML property when trying to set the envelope's XML</exception>
    Property [XML]() As String

End Interface

''' <summary>
''' Because this inherits ICloneable, every provider must supply Clone() As Object, and callers
''' have to cast the result, e.g. DirectCast(env.Clone(), IEnvelopeProvider). ICloneable does
''' not say whether the copy is deep or shallow, so documents and attachments may be shared
''' between the original and the clone.
''' </summary>
Public Interface IEnvelopeProvider
    Inherits ICloneable

    ''<returns>Envelope</returns>
    ''<remarks>Create a response based on this envelope object and returns the response envelope.  It can only handle one level of coverse, if a sub-conversation 
    ''is required the service needs to be called.</remarks>
    Function CreateResponse() As IEnvelope

    'Namespace used for xml schema detection - This will give the information to understand what kind of object is in the document(s)

    ''<returns>String</returns>
    ''<remarks>Name of the XMLSchema to deserialize objects that correspond to this schema</remarks>
    ReadOnly Property XMLSchemaName() As String


    ''<returns>String</returns>
    ''<remarks>Message context</remarks>
    Property Context() As String

    ''<returns>String</returns>
    ''<remarks>Destination address should be an email address</remarks>
    Property ToAddress() As String

    ''<returns>String</returns>
    ''<remarks>Address Type</remarks>
    Property ToAddressType() As String

    ''<returns>String</returns>
    ''<remarks>Original message sender address for informational purposes</remarks>
    Property FromAddress() As String

    ''<returns>String</returns>
    ''<remarks>Original message sender address type for informational purposes</remarks>
    Property FromAddressType() As String

    '''<returns>String</returns>
    '''<remarks>This ID should be set to the transport stream ID of the message. </remarks>
    Property MessageID() As String

    ''<returns>String</returns>
    ''<remarks>This should identify a message's ID to a conversation it is a part of. The conversation ID is up to the service that created the conversation</remarks>
    Property InternalMessageID() As String


    ''<returns>String</returns>
    ''<remarks>Should be set to "Dev","Stage", "UAT" or "Prod" and the service should make sure that it only responds to request from the proper envelope</remarks>
    Property Environment() As String

    ''<returns>String</returns>
    ''<remarks>This should contain the system name</remarks>
    Property SystemName() As String

    ''<returns>String</returns>
    ''<remarks>This should contain the type of system Example: Billing System</remarks>
    Property SystemType() As String

    ''<returns>String</returns>
    ''<remarks>System version</remarks>
    Property SystemVersion() As String

    ''<returns>String</returns>
    ''<remarks>This should contain the quorum transaction name that is in the envelope. THE QUORUM TRANSACTION NAME SHOULD NOT BE SPECIFIED WITHIN THE CONVERSATION!  THIS IS SET BY THE QUORUM ENGINE!</remarks>
    Property TransactionName() As String

    ''<returns>String</returns>
    ''<remarks>Optional.  The type of communication for the message.  It contains two possible values: "S" for synchronous calls, or "A" for asynchronous calls.  By default and when not specified, the value is "A".</remarks>
    Property CallSynchronizationType() As String

    'XML Document related

    ''<returns>Integer. This is the document index. -1 if it fails</returns>
    ''<remarks>Used to add a document to the envelope. If no index is specified, it takes the last 1 based document index</remarks>
    Function AddDocument(ByVal oEnvDoc As IInlineDocument, Optional ByVal bCopyDocument As Boolean = False) As Long

    ''<returns>Integer. This is the document index. -1 if it fails</returns>
    ''<remarks>Used to add a document to the envelope. If no index is specified, it takes the last 1 based document index</remarks>
    Function AddDocument(ByVal oEnvDoc As IInlineDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long


    ''' <summary>
    ''' Returns the document at the specified index.  bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="lIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks>bCopyDocument DEPRECATED
    ''' Will eventually provide management capabilities.</remarks>
    Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Returns the document at the specified index.  bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="sDocumentName"></param>
    ''' <param name="lIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks>Will return this distinct type as defined in the content.
    ''' Management abilities may be added in the future.</remarks>
    Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Returns the only document in the envelope. If no or more than 1 document is present error 'Object reference not set to an instance of an object.' 
    ''' </summary>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks></remarks>
    Function GetDocument(ByVal sDocumentName As String, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Returns the document at the specified index.  bCopyDocument DEPRECATED
    ''' </summary>
    ''' <param name="lIndex"></param>
    ''' <param name="bCopyDocument"></param>
    ''' <returns>IInlineDocument</returns>
    ''' <remarks>bCopyDocument DEPRECATED.
    ''' Will eventually provide management capabilities.</remarks>
    Function GetDocument(ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument

    ''' <summary>
    ''' Gets the count of all documents in the envelope.
    ''' </summary>
    ''' <returns>Long.  Returns the count of documents in the envelope.</returns>
    ''' <remarks>Helpful when working with Multiple Documents in the envelope.</remarks>
    Function DocumentCount() As Long

    'Attachment related

    Function AddAttachment(ByVal sAttachmentName As String, ByVal sAttachmentPath As String, ByVal lIndex As Long, ByVal sType As String) As Long

    ''' <summary>
    ''' Gets the attachment from the envelope by the specified index.
    ''' </summary>
    ''' <param name="lIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Returns nothing if the index is not in the Attachments collection</remarks>
    Function GetAttachment(ByVal lIndex As Long) As IAttachment

    ''' <summary>
    ''' Gets the attachments present in the envelope object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>This may return a copy of the list used by the underlying envelope and therefore is readonly.</remarks>
    Function GetAttachments() As IList(Of IAttachment)

    ''' <summary>
    ''' Gets a boolean indicating if attachments are present.
    ''' </summary>
    ''' <value>The attachments exist.</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>Returns true if attachments are present within the EnvelopeProvider</remarks>
    ReadOnly Property AttachmentsExist() As Boolean

    ''' <summary>
    ''' Gets the documents within the envelope.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>All documents are stored as IInlineDocument</remarks>
    Function GetDocuments() As IList(Of IInlineDocument)

    ''' <summary>
    ''' This returns the non-generic IList, so every element comes back as Object. Callers must
    ''' cast each item, and the contract does not fix what type that item is.
    ''' </summary>
    Function GetCustomParams() As IList
    'System.Collections Namespace

    'SoftDependencies

    ''' <summary>
    ''' Clears the list of the parameters. ONLY FOR USE BY COMMIT LOGIC - NEVER USE THIS
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearCustomParams()

    ''' <summary>
    ''' Copies a portion of document from one object to another.
    ''' </summary>
    ''' <param name="FromDoc1"></param>
    ''' <param name="tFromDoc1Type"></param>
    ''' <param name="ToDoc2"></param>
    ''' <param name="tTODoc2Type"></param>
    ''' <returns>Boolean.  Returns true on success; otheriwse false.</returns>
    ''' <remarks></remarks>
    Function CopyDocumentSection(ByVal FromDoc1 As Object, ByVal tFromDoc1Type As System.Type, ByRef ToDoc2 As Object, ByVal tTODoc2Type As System.Type) As Boolean

    ''' <summary>
    ''' Sets a parameter within the CustomParams filling in the blanks for the attributes last updated by and last updated date.
    ''' </summary>
    ''' <param name="sParamName"></param>
    ''' <param name="sParamValue"></param>
    ''' <remarks>This method should be used without the Node Name.  The Node Name should only be used to add parameters to a named node tag other than Param</remarks>
    Sub SetCustomParam(ByVal sParamName As String, ByVal sParamValue As String)

    ''' <summary>
    ''' Sets a parameter within the CustomParams filling in the blanks for the attributes last updated by and last updated date.
    ''' </summary>
    ''' <param name="sParamNodeName"></param>
    ''' <param name="sParamName"></param>
    ''' <param name="sParamValue"></param>
    ''' <remarks>This method should be used to the Node Name entry to explicitly mark the parameter.</remarks>
    Sub SetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String, ByVal sParamValue As String)

    ''' <summary>
    '''  Gets the specified parameter from the envelope. 
    ''' </summary>
    ''' <param name="sParamName"></param>
    ''' <returns>String</returns>
    ''' <remarks>No Node Name.  Should be used to get Param defined parameters</remarks>
    Function GetCustomParam(ByVal sParamName As String) As String

    ''' <summary>
    '''  Gets the specified parameter from the envelope. 
    ''' </summary>
    ''' <param name="sParamName"></param>
    ''' <returns>String</returns>
    ''' <remarks>Node Name.  Should be used to get parameters from a custom node other than Param.</remarks>
    Function GetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String) As String

    ''' <summary>
    ''' Returns whether or not an error property exists in the message xml.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Will work on in flight messages</remarks>
    Function IsError() As Boolean

    ''' <summary>
    ''' Returns whether or not an error property exists in the message xml.
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Will work on any message in string format</remarks>
    Function IsError(ByVal sXML As String) As Boolean

    ''' <summary>
    ''' Returns whether or not a warning property exists in the message xml.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>Will work on in flight messages</remarks>
    Function IsWarning() As Boolean

    ''' <summary>
    ''' Returns whether or not an warning property exists in the message xml.
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Will work on any message in string format</remarks>
    Function IsWarning(ByVal sXML As String) As Boolean

    'Status
    ''' <summary>
    ''' Returns the message status enumeration().  
    ''' </summary>
    ''' <returns>EnumOfOptionalStatusValues</returns>
    ''' <remarks>Does not work for custom conversation states.</remarks>
    Function GetMsgStatus() As eEnvelopeStatus

    ''' <summary>
    ''' Returns the message status enumeration(). 
    ''' </summary>
    ''' <returns>EnumOfOptionalStatusValues</returns>
    ''' <remarks>Used primary on custom conversation states.</remarks>
    Function GetMsgStatus(ByVal sXML As String) As eEnvelopeStatus


    ''' <summary>
    ''' Converts the envelope to an XML string.
    ''' </summary>
    ''' <returns>Returns a string</returns>
    ''' <remarks>User has a choice between a variety of formatting options when working with these strings.</remarks>
    Function [ToXML]() As String

    ''' <summary>
    ''' Converts the envelope to an XML string.
    ''' </summary>
    ''' <returns>Returns a string</returns>
    ''' <remarks>This is used for the purpose of debugging as it returns the XML in such a way that TraceVis knows
    ''' no special characters will interfere with the output in the tracing tool</remarks>
    Function [ToString]() As String

    ''' <summary>
    ''' This returns a System.Xml.XmlDocument, so a caller can use the DOM directly instead of
    ''' parsing the string from ToXML again.
    ''' </summary>
    Function ToXMLDocument() As XmlDocument

    ''' <summary>
    ''' Only the abstract Stream type is promised. Check CanSeek before reading Length or
    ''' resetting Position, because not every Stream supports either.
    ''' </summary>
    Function ToStream() As Stream

    ''' <summary>
    ''' This hands back the full IEnvelope without a cast from the caller. Since IEnvelope
    ''' inherits this interface, the result can still be used wherever a provider is expected.
    ''' </summary>
    Function ToBRIRERAEnvelope() As IEnvelope

    ''' <summary>
    ''' Populates the envelope object from an XML string.
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <remarks></remarks>
    Sub FromXML(ByVal sXML As String)

    ''' <summary>
    ''' Populates the envelope object from an XMLDocument
    ''' </summary>
    ''' <param name="oXML"></param>
    ''' <remarks></remarks>
    Sub FromXMLDocument(ByVal oXML As XmlDocument)

    ''' <summary>
    ''' Populates the envelope object from an XML stream.
    ''' </summary>
    ''' <param name="oStream"></param>
    ''' <remarks></remarks>
    Sub FromStream(ByVal oStream As Stream)


    'Object Serialization/Deserialization related
    'Name of the object(parameter) within the Xml Element that contains an encapsulation of the EnvelopeProvider'et
    'Providing us with a consistent way of serializing and deserializing the envelope provider

    'This function should serialize an object into a string to be put into an XMLElement

    ''' <summary>
    ''' Serializes objects into the xml stream. 
    ''' </summary>
    ''' <param name="oObjectToSerialize"></param>
    ''' <returns>Returns an XML formatted string.</returns>
    ''' <remarks></remarks>
    Function Serialize(ByVal oObjectToSerialize As Object) As String


    ''' <summary>
    ''' Deserialize objects from the xml stream. 
    ''' </summary>
    ''' <param name="sXMLStringToDeSerialize"></param>
    ''' <param name="tType"></param>
    ''' <returns></returns>
    ''' <remarks>Returns the specified object of the appropriate type</remarks>
    Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As Type) As Object
    ''' <summary>
    ''' This works on the XmlDocument it is given, not on the envelope's own content, so it can
    ''' format any document the same way this provider does.
    ''' </summary>
    Function GetXMLAsString(ByVal oDoc As XmlDocument) As String

    ''' <summary>
    ''' These two overloads repeat the PrettyFormatXML signatures on IEnvelope exactly. Passing
    ''' a literal Nothing as the first argument is ambiguous between MemoryStream and String and
    ''' will not compile, so pass a typed variable.
    ''' </summary>
    Function PrettyFormatXML(ByVal oStream As MemoryStream, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
    'This function is here to make sure that what we do here is the same as what another envelope provider would return
    'An envelope provider may decide to use something other than thr XmlDocument to serialize the XML

    Function PrettyFormatXML(ByVal sXML As String, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String
    'This function is here to make sure that what we do here is the same as what another envelope provider would return
    'An envelope provider may decide to use something other than thr XmlDocument to serialize the XML

    'Retu's nothing if an xml can not be determined from the XML supplied

    ''' <summary>
    ''' Returns the envelope type (EnvelopeNodeName) from the XML 
    ''' </summary>
    ''' <param name="sXML">The XML.</param>
    ''' <param name="oEnvOut">The environment out - can be used to grt an envelope provider back from the call</param>
    ''' <returns>Envelope.EnvloperType</returns>
    ''' <remarks>Nothing is returned if an XML cannot be determined from the XML supplied</remarks>
    Function GetEnvelopeType(Optional ByVal sXML As String = "", Optional ByRef oEnvOut As IEnvelopeProvider = Nothing) As String

    ''' <summary>
    ''' Returns the registered envelope provider that can read the XML.
    ''' </summary>
    Function GetEnvelopeImplementation(ByVal sXML As String) As IEnvelopeProvider


    'Checks if XML matches the type of thr envelope

    ''' <summary>
    ''' Verifies xml type matches the provider type (Envelope.XMLSchemaName) 
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>A true or false response</returns>
    ''' <remarks></remarks>
    Function IsCorrectEnvelopeType(ByVal sXML As String) As Boolean

    'Checks if XML matches the system name of this envelope - That verifies only thr right envelope would deserialize the message

    ''' <summary>
    ''' Returns the system name from the XML
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Function GetEnvelopeNodeName(Optional ByVal sXML As String = "") As Boolean

    ''' <summary>
    ''' Returns the system name from the XML
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>String</returns>
    ''' <remarks>The envelope is an XML document. Each xml document speaks/is oriented to the right system(audience)</remarks>
    Function GetEnvelopeNameSpace(Optional ByVal sXML As String = "") As Boolean

    'Checks the version tag

    ''' <summary>
    ''' Returns the system version and checks that xml version tag is correct
    ''' </summary>
    ''' <param name="sXML"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Function GetEnvelopeVersion(Optional ByVal sXML As String = "") As Boolean


End Interface

''' <summary>
''' index is a String here, but AddAttachment and GetAttachment take a Long index. Under Option
''' Strict On, matching the two needs an explicit conversion, e.g. CLng(att.index) = 2.
''' </summary>
Public Interface IAttachment

    ''' <summary>
    ''' VB names are case-insensitive, so an implementing class cannot also declare a separate
    ''' member called Index, FileName, Description or Type next to these.
    ''' </summary>
    Property index() As String
    Property filename() As String
    Property description() As String
    Property type() As String

End Interface

''' <summary>
''' The SetDocument overloads are chosen by the declared type of the argument, not by the
''' runtime object. A variable declared As XmlNode that holds an XmlElement goes to the XmlNode
''' overload. A variable declared As Object goes to the Object overload even when it holds a
''' String or a Stream.
''' </summary>
Public Interface IInlineDocument
    'The object manages the serialization/deserialization of the object into the XML structure

    'Retu's an XMLDocument
    '<index>Document#</index>
    '<content>

    Function GetAsXMLDocument(Optional ByVal bCopyDocument As Boolean = False) As XmlDocument 'Must be a custom serialization because XMLDocument contains <?xml+1></xml+1> at the top.
    ''' <summary>
    ''' XmlElement derives from XmlNode, so anything this returns can also be used wherever the
    ''' GetAsXMLNode result is accepted.
    ''' </summary>
    Function GetAsXMLElement(Optional ByVal bCopyDocument As Boolean = False) As XmlElement 'DEPRECATED
    ''' <summary>
    ''' XmlDocument and XmlElement both derive from XmlNode. A caller that needs element-only
    ''' members has to check the runtime type before casting.
    ''' </summary>
    Function GetAsXMLNode(Optional ByVal bCopyDocument As Boolean = False) As XmlNode 'Should eventually return the object

    ''' <summary>
    ''' Here the caller names the target type, so the result can be cast straight to tType.
    ''' </summary>
    Function GetAsObject(ByVal tType As Type, Optional ByVal bCopyDocument As Boolean = False) As Object
    ''' <summary>
    ''' A call written as GetAsObject() with no arguments resolves to this overload. The type of
    ''' the returned object is then left to the implementation.
    ''' </summary>
    Function GetAsObject(Optional ByVal bCopyDocument As Boolean = False) As Object
    ''' <summary>
    ''' This has the same single optional Boolean parameter as the other getters, so
    ''' GetAsString() alone uses the default of False.
    ''' </summary>
    Function GetAsString(Optional ByVal bCopyDocument As Boolean = False) As String
    ''' <summary>
    ''' As with the envelope's ToStream, only Stream is promised. Check CanSeek before seeking
    ''' or reading Length.
    ''' </summary>
    Function GetAsStream(Optional ByVal bCopyDocument As Boolean = False) As Stream

    'Sets the document using a XMLDocument
    Function SetDocument(ByVal oXMLDocument As XmlDocument, Optional ByVal bCopyDocument As Boolean = False) As Long
    'Sets the document using an XMLElement
    Function SetDocument(ByVal oXMLElement As XmlElement, Optional ByVal bCopyDocument As Boolean = False) As Long
    'Sets the document using an XMLNode
    Function SetDocument(ByVal oXMLNode As XmlNode, Optional ByVal bCopyDocument As Boolean = False) As Long
    'Sets the document using the specific type of object
    Function SetDocument(ByVal obj As Object, Optional ByVal bCopyDocument As Boolean = False) As Long
    'Sets the document using a string
    Function SetDocument(ByVal sXMLDoc As String, Optional ByVal bCopyDocument As Boolean = False) As Long
    'Sets the document using a stream
    Function SetDocument(ByVal oStream As Stream, Optional ByVal bCopyDocument As Boolean = False) As Long


    ''' <summary>
    ''' Every class already inherits Object.ToString, so an implementation has to tie its
    ''' override to this member explicitly, as in "Public Overrides Function ToString() As
    ''' String Implements IInlineDocument.ToString". The same applies to ToString on
    ''' IEnvelopeProvider.
    ''' </summary>
    Function [ToString]() As String 'This is used for the purpose of debugging as it returns the XML in such a way that TraceVis knows
    'no special characters will interfere with the output in the tracing tool


End Interface

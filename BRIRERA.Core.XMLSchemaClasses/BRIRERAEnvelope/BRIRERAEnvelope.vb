' Wraps a provider chosen at run time and exposes it through IEnvelopeProvider. Most members
' forward to the inner provider in m_Envelope, and the string properties trim values in both
' directions. GetEnvelopeImplementation picks the inner provider: GetEnvelopeType creates each
' registered class by reflection and keeps the first one whose IsCorrectEnvelopeType accepts the
' XML. The registration list is filled once per instance. Either SetInternalEnvelope or
' GetEnvelopeImplementation must run before any forwarding member, because those members use
' m_Envelope directly. Stream conversion goes through the UTF-8 bytes of the XML text.
Imports System
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Util
Imports System.Collections.Specialized
Imports System.Collections
Imports System.IO


Namespace BRIRERAEnvelope


#Region "Envelope Base Class for all IEnvelope providers"
    ''' <summary>
    ''' Serializable covers the fields too, so the registration list and flags travel with a
    ''' serialized instance; RegisteredEnvelopes is marked Serializable for the same reason.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class EnvelopeBase
        Implements IEnvelopeProvider

        ''' <summary>
        ''' The MustOverride members are left to each concrete provider. Everything from the
        ''' property region onward forwards to m_Envelope instead.
        ''' </summary>
        Public MustOverride Function CreateResponse() As IEnvelope Implements IEnvelopeProvider.CreateResponse
        Public MustOverride Function AddDocument(ByVal oEnvDoc As IInlineDocument, Optional ByVal bCopyDocument As Boolean = False) As Long Implements IEnvelopeProvider.AddDocument
        Public MustOverride Function AddDocument(ByVal oEnvDoc As IInlineDocument, ByVal lDocumentIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As Long Implements IEnvelopeProvider.AddDocument
        ''' <summary>
        ''' GetDocument overloads look up a document by position, by name, or by name plus position.
        ''' bCopyDocument lets the implementer return a copy rather than the stored document.
        ''' </summary>
        Public MustOverride Function GetDocument(ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelopeProvider.GetDocument
        Public MustOverride Function GetDocument(ByVal sDocumentName As String, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelopeProvider.GetDocument
        Public MustOverride Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelopeProvider.GetDocument
        Public MustOverride Function GetDocument(ByVal sDocumentName As String, ByVal lIndex As Long, ByVal lReturnedDocIndex As Long, Optional ByVal bCopyDocument As Boolean = False) As IInlineDocument Implements IEnvelopeProvider.GetDocument
        ''' <summary>
        ''' Attachments are registered by name, file path, index and type string; the meaning of the
        ''' returned Long is left to the implementer.
        ''' </summary>
        Public MustOverride Function AddAttachment(ByVal sAttachmentName As String, ByVal sAttachmentPath As String, ByVal lIndex As Long, ByVal sType As String) As Long Implements IEnvelopeProvider.AddAttachment
        Public MustOverride Function GetAttachment(ByVal lIndex As Long) As IAttachment Implements IEnvelopeProvider.GetAttachment
        Public MustOverride Function GetAttachments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IAttachment) Implements IEnvelopeProvider.GetAttachments
        Public MustOverride Function GetDocuments() As System.Collections.Generic.IList(Of BRIRERA.Core.Interfaces.Envelope.IInlineDocument) Implements IEnvelopeProvider.GetDocuments
        Public MustOverride Function GetCustomParams() As IList Implements IEnvelopeProvider.GetCustomParams
        Public MustOverride Sub ClearCustomParams() Implements IEnvelopeProvider.ClearCustomParams
        ''' <summary>
        ''' Status checks come in pairs: one form reads the given XML text and the other reads the
        ''' envelope itself.
        ''' </summary>
        Public MustOverride Function IsError(ByVal sXML As String) As Boolean Implements IEnvelopeProvider.IsError
        Public MustOverride Function IsWarning(ByVal sXML As String) As Boolean Implements IEnvelopeProvider.IsWarning
        Public MustOverride Function GetMsgStatus(ByVal sXML As String) As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus Implements IEnvelopeProvider.GetMsgStatus
        Public MustOverride Function IsError() As Boolean Implements IEnvelopeProvider.IsError
        Public MustOverride Function IsWarning() As Boolean Implements IEnvelopeProvider.IsWarning
        Public MustOverride Function GetMsgStatus() As BRIRERA.Core.Interfaces.Envelope.eEnvelopeStatus Implements IEnvelopeProvider.GetMsgStatus
        Public MustOverride ReadOnly Property AttachmentsExist() As Boolean Implements IEnvelopeProvider.AttachmentsExist
#Region "Envb Properties and Vars"
        'Create instance of Envelope protected class
        Protected m_Envelope As IEnvelopeProvider = Nothing
        ''' <summary>
        ''' Set by GetEnvelopeImplementation to the type string that the matched provider reports
        ''' for itself.
        ''' </summary>
        Protected m_sEnvelopeType As String

        ''' <summary>
        ''' Holds provider class names and assembly files in two parallel lists.
        ''' GetRegisteredEnvelopeTypes fills them and GetEnvelopeType reads them by shared index.
        ''' </summary>
        Protected m_oRegisteredEnvelopes As New RegisteredEnvelopes
        ''' <summary>
        ''' Guards GetRegisteredEnvelopeTypes so the two entries are added only once. Without it,
        ''' each FromXML or type lookup would append duplicate candidates.
        ''' </summary>
        Protected m_bRegisteredEnvelopeTypesInit As Boolean = False
        ''' <summary>
        ''' Starts non-empty, so the fallback to the first registered entry only applies after
        ''' DefaultEnvelopeType has been set to "".
        ''' </summary>
        Protected m_sDefaultEnvelopeType As String = "BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.BRIRERAEnvelopeProvider"


#End Region
#Region "Constructors and Destructors"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Only the base constructor runs. The XML is not stored or parsed, so callers load content
        ''' afterwards through FromXML, FromXMLDocument or GetEnvelopeImplementation.
        ''' </summary>
        Public Sub New(ByVal sEnvXML As String)
            MyBase.New()
        End Sub

        Public Sub New(ByVal oEnvXMLDoc As System.Xml.XmlDocument)
            MyBase.New()
        End Sub
#End Region

#Region "Initialize and get different evelope implementations "
        ''' <summary>
        ''' Only loads the registration list, and only while no inner provider is set; it never
        ''' creates one. The sEnvXML argument is not read.
        ''' </summary>
        Protected Overridable Sub init(Optional ByVal sEnvXML As String = "")
            If m_Envelope Is Nothing Then
                'Load list of registered evelop types
                GetRegisteredEnvelopeTypes()
            End If
        End Sub

        ''' <summary>
        ''' With no assembly file, the class name is resolved by Type.GetType. Otherwise
        ''' CreateInstanceFrom loads the assembly from the given path and Unwrap returns the real
        ''' object. Any failure is published, logged and yields Nothing.
        ''' </summary>
        Protected Overridable Function CreateObjectByStringName(ByVal sObjectName As String, _
                                    Optional ByVal sAssemblyFile As String = "") As Object
            Try
                Dim o As Object

                If sAssemblyFile = "" Then
                    ' Type.GetType returns Nothing for an unresolvable name, and CreateInstance
                    ' then throws; the Catch below turns that into a Nothing result.
                    o = System.Activator.CreateInstance(System.Type.GetType(sObjectName))
                Else
                    o = System.Activator.CreateInstanceFrom(sAssemblyFile, _
                    sObjectName).Unwrap()
                End If
                If o Is Nothing Then
                    BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, "Could not create object!", "", "")
                    Return Nothing
                End If
                Return o

            Catch ex As Exception
                Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
                BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, ex.ToString, "", "")
            End Try

        End Function

#End Region

#Region "IEnvelope Overiden Methods"


        ''' <summary>
        ''' Swaps the address and its type as a pair, e.g. To "A"/"x" with From "B"/"y" becomes To
        ''' "B"/"y" with From "A"/"x". It works on the inner provider directly, so the values are
        ''' not trimmed.
        ''' </summary>
        Public Overridable Sub SwapToAndFromAddresses()
            Dim sTmp As String
            Dim sTmpType As String

            sTmp = m_Envelope.ToAddress
            sTmpType = m_Envelope.ToAddressType
            m_Envelope.ToAddress = m_Envelope.FromAddress
            m_Envelope.ToAddressType = m_Envelope.FromAddressType

            m_Envelope.FromAddress = sTmp
            m_Envelope.FromAddressType = sTmpType
        End Sub


        ''' <summary>
        ''' After this call every forwarding member acts on oEnv. This is the manual alternative to
        ''' detecting the provider from XML.
        ''' </summary>
        Public Overridable Sub SetInternalEnvelope(ByVal oEnv As IEnvelopeProvider)
            m_Envelope = oEnv
        End Sub

        Public Overridable Function GetInternalEnvelope() As IEnvelopeProvider
            Return m_Envelope
        End Function

        ''' <summary>
        ''' XmlIgnore keeps these forwarding properties out of any XML serialization of a derived
        ''' class; the data itself lives in the inner provider.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property DefaultEnvelopeType() As String
            Get
                Return m_sDefaultEnvelopeType
            End Get
            Set(ByVal value As String)
                m_sDefaultEnvelopeType = value

            End Set

        End Property

        ''' <summary>
        ''' The result is a new Envelope read from this envelope's XML text.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements IEnvelopeProvider.Clone
            ' The copy is a fresh object built only from the ToXML output. Fields of this wrapper
            ' that are not written to that XML, such as the registration list, are not carried
            ' over.
            Dim sXML As String
            Dim oEnvR As New Envelope
            sXML = Me.ToXML
            oEnvR.FromXML(sXML)


            Return oEnvR
        End Function
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable ReadOnly Property XMLSchemaName() As String Implements IEnvelopeProvider.XMLSchemaName
            Get
                Return m_Envelope.XMLSchemaName
            End Get
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property TransactionName() As String Implements IEnvelopeProvider.TransactionName
            Get
                ' The string properties trim on both get and set. Setting " ABC " stores "ABC",
                ' and VB Trim turns a Nothing inner value into "".
                Return Trim(m_Envelope.TransactionName)
            End Get
            Set(ByVal Value As String)
                m_Envelope.TransactionName = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property Context() As String Implements IEnvelopeProvider.Context
            Get
                Return Trim(m_Envelope.Context)
            End Get
            Set(ByVal Value As String)
                m_Envelope.Context = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property ToAddress() As String Implements IEnvelopeProvider.ToAddress
            Get
                Return Trim(m_Envelope.ToAddress)
            End Get
            Set(ByVal Value As String)
                m_Envelope.ToAddress = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property ToAddressType() As String Implements IEnvelopeProvider.ToAddressType
            Get
                Return Trim(m_Envelope.ToAddressType)
            End Get
            Set(ByVal Value As String)
                m_Envelope.ToAddressType = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property FromAddress() As String Implements IEnvelopeProvider.FromAddress
            Get
                Return Trim(m_Envelope.FromAddress)
            End Get
            Set(ByVal Value As String)
                m_Envelope.FromAddress = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property FromAddressType() As String Implements IEnvelopeProvider.FromAddressType
            Get
                Return Trim(m_Envelope.FromAddressType)
            End Get
            Set(ByVal Value As String)
                m_Envelope.FromAddressType = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property MessageID() As String Implements IEnvelopeProvider.MessageID
            Get
                Return Trim(m_Envelope.MessageID)
            End Get
            Set(ByVal Value As String)
                m_Envelope.MessageID = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property InternalMessageID() As String Implements IEnvelopeProvider.InternalMessageID
            Get
                Return Trim(m_Envelope.InternalMessageID)
            End Get
            Set(ByVal Value As String)
                m_Envelope.InternalMessageID = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property Environment() As String Implements IEnvelopeProvider.Environment
            Get
                Return Trim(m_Envelope.Environment)
            End Get
            Set(ByVal Value As String)
                m_Envelope.Environment = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property SystemName() As String Implements IEnvelopeProvider.SystemName
            Get
                Return Trim(m_Envelope.SystemName)
            End Get
            Set(ByVal Value As String)
                m_Envelope.SystemName = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property SystemType() As String Implements IEnvelopeProvider.SystemType
            Get
                Return Trim(m_Envelope.SystemType)
            End Get
            Set(ByVal Value As String)
                m_Envelope.SystemType = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property SystemVersion() As String Implements IEnvelopeProvider.SystemVersion
            Get
                Return Trim(m_Envelope.SystemVersion)
            End Get
            Set(ByVal Value As String)
                m_Envelope.SystemVersion = Trim(Value)
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overridable Property CallSynchronizationType() As String Implements IEnvelopeProvider.CallSynchronizationType
            Get
                ' Unlike the neighbouring properties, this value passes through untrimmed in both
                ' directions.
                Return m_Envelope.CallSynchronizationType
            End Get
            Set(ByVal Value As String)
                m_Envelope.CallSynchronizationType = Value
            End Set
        End Property

        Public Overridable Function CopyDocumentSection(ByVal FromDoc1 As Object, ByVal tFromDoc1Type As Type, ByRef ToDoc2 As Object, ByVal tTODoc2Type As Type) As Boolean Implements IEnvelopeProvider.CopyDocumentSection

            Return m_Envelope.CopyDocumentSection(FromDoc1, tFromDoc1Type, ToDoc2, tTODoc2Type)

        End Function

        Public Overridable Function Serialize(ByVal oObjectToSerialize As Object) As String Implements IEnvelopeProvider.Serialize
            ' Serialization is left entirely to the inner provider, so the XML format depends on
            ' which provider was selected.
            Return m_Envelope.Serialize(oObjectToSerialize)
        End Function

        Public Overridable Function DeSerialize(ByVal sXMLStringToDeSerialize As String, ByVal tType As Type) As Object Implements IEnvelopeProvider.DeSerialize
            Return m_Envelope.DeSerialize(sXMLStringToDeSerialize, tType)
        End Function

        Public Overridable Function DocumentCount() As Long Implements IEnvelopeProvider.DocumentCount
            Return m_Envelope.DocumentCount()
        End Function

        ''' <summary>
        ''' init does not create an inner provider, so m_Envelope must already be set by
        ''' SetInternalEnvelope or GetEnvelopeImplementation before the XML is loaded.
        ''' </summary>
        Public Overridable Sub FromXML(ByVal sXML As String) Implements IEnvelopeProvider.FromXML
            init("")
            m_Envelope.FromXML(sXML)
        End Sub

        Public Overridable Function GetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String) As String Implements IEnvelopeProvider.GetCustomParam
            Return m_Envelope.GetCustomParam(sParamNodeName, sParamName)
        End Function

        Public Overridable Function GetCustomParam(ByVal sParamName As String) As String Implements IEnvelopeProvider.GetCustomParam
            Return m_Envelope.GetCustomParam(sParamName)
        End Function

        Public Overridable Sub SetCustomParam(ByVal sParamNodeName As String, ByVal sParamName As String, ByVal sParamValue As String) Implements IEnvelopeProvider.SetCustomParam
            m_Envelope.SetCustomParam(sParamNodeName, sParamName, sParamValue)
        End Sub

        Public Overridable Sub SetCustomParam(ByVal sParamName As String, ByVal sParamValue As String) Implements IEnvelopeProvider.SetCustomParam
            m_Envelope.SetCustomParam(sParamName, sParamValue)
        End Sub

        ''' <summary>
        ''' Overrides Object.ToString and also satisfies the interface member, so string conversion
        ''' of the wrapper shows the inner provider's text.
        ''' </summary>
        Public Overrides Function ToString() As String Implements IEnvelopeProvider.ToString
            Return m_Envelope.ToString()
        End Function

        Public Overridable Function ToXML() As String Implements IEnvelopeProvider.ToXML
            Return m_Envelope.ToXML()
        End Function

        Public Overridable Function ToXMLDocument() As System.Xml.XmlDocument Implements IEnvelopeProvider.ToXMLDocument
            Return m_Envelope.ToXMLDocument()
        End Function

        Public Overridable Function ToStream() As Stream Implements IEnvelopeProvider.ToStream
            ' The caller gets the MemoryStream rewound to position 0, ready to read. For example,
            ' "<a/>" gives Length 4 and Position 0.
            Dim oStream As New System.IO.MemoryStream()
            Dim bytes() As Byte

            Dim sEnvelopeXML As String
            sEnvelopeXML = ToXML()
            ' GetBytes writes no byte-order mark, and FromStream decodes with the same UTF-8
            ' encoding, so the two round-trip.
            bytes = System.Text.Encoding.UTF8.GetBytes(sEnvelopeXML)
            oStream.Write(bytes, 0, bytes.Length)
            oStream.Position = 0
            Return (oStream)
        End Function

        Public Overridable Function ToBRIRERAEnvelope() As IEnvelope Implements IEnvelopeProvider.ToBRIRERAEnvelope
            ' Returns a separate copy made by Clone, not this instance, so changes to the result
            ' do not reach this envelope.
            Return CType(Clone(), IEnvelope)
        End Function

        ''' <summary>
        ''' Registers two provider class names, each with an empty assembly file so that
        ''' CreateObjectByStringName resolves it by name. Their order sets the probing order in
        ''' GetEnvelopeType.
        ''' </summary>
        Public Overridable Function GetRegisteredEnvelopeTypes() As StringCollection
            If Not m_bRegisteredEnvelopeTypesInit Then

                m_oRegisteredEnvelopes.m_scFullClassNamespace.Add("BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.BRIRERAEnvelopeProvider")
                ' Every class name needs a matching assembly entry at the same index, because
                ' GetEnvelopeType reads the assembly list by position.
                m_oRegisteredEnvelopes.m_scAssemblyName.Add("")

                m_oRegisteredEnvelopes.m_scFullClassNamespace.Add("BRIRERA.Core.XMLSchemaClasses.SYTATIAEnvelope.SYTATIAEnvelope")
                m_oRegisteredEnvelopes.m_scAssemblyName.Add("")

                m_bRegisteredEnvelopeTypesInit = True

                ' If the default was cleared, the first registered class becomes the default.
                If m_sDefaultEnvelopeType = "" Then
                    m_sDefaultEnvelopeType = m_oRegisteredEnvelopes.m_scFullClassNamespace(0)
                End If

            End If

        End Function

        ''' <summary>
        ''' Works in two modes. With no XML, the already set inner provider reports its own type; if
        ''' none is set, the call logs and throws. With XML, each registered provider is tried,
        ''' oEnvOut receives the matching instance, and that instance's own type string is returned.
        ''' </summary>
        Public Overridable Function GetEnvelopeType(Optional ByVal sXML As String = "", Optional ByRef oEnvOut As IEnvelopeProvider = Nothing) As String Implements IEnvelopeProvider.GetEnvelopeType

            ' VB string comparison treats Nothing as equal to "", so a Nothing argument also takes
            ' this branch.
            If sXML = "" Then
                '   GetEnvelopeType iters thru registered envelope types 
                '   to find correct type of envelope. We call instantiatean
                '   envelope using the default registered envelope type
                '   of the envelope that originally called this method
                '   and use the given envelope type.
                If m_Envelope Is Nothing Then
                    BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, "m_Envelope has not been set.!!!", "", "")
                    Throw New Exception("m_Envelope has not been set.!!!")
                End If
                Return m_Envelope.GetEnvelopeType("", Nothing)
            End If
            'Return Envelope type
            'elsewhere call GetEnvelopeImplementaton

            GetRegisteredEnvelopeTypes()

            Dim oEnv As IEnvelopeProvider
            Dim sAssemblyFile As String
            Dim lPos As Long
            Dim sOut As String

            lPos = 0
            Dim s As String
            ' lPos moves in step with the class-name loop so that the assembly list entry at the
            ' same index is picked.
            For Each s In m_oRegisteredEnvelopes.m_scFullClassNamespace
                sAssemblyFile = m_oRegisteredEnvelopes.m_scAssemblyName(lPos)
                oEnv = CType(CreateObjectByStringName(s, sAssemblyFile), IEnvelopeProvider)

                ' The first provider that accepts the XML wins, so earlier registrations take
                ' precedence when several could read the same text.
                If oEnv.IsCorrectEnvelopeType(sXML) Then
                    ' The type string comes from the matched instance itself, which is asked
                    ' without XML.
                    sOut = oEnv.GetEnvelopeType("", Nothing)
                    oEnvOut = oEnv
                    Exit For
                End If
                lPos += 1
            Next

            ' When oEnvOut was passed in as Nothing, it stays Nothing only if no candidate
            ' matched. The exception then includes the full XML text to help diagnosis.
            If oEnvOut Is Nothing Then
                Throw New Exception("None of the registered Envelopes Handlers can read this envelope. Check envelope format for Encoding, XML and Envelope errors. XML=: ==>" & sXML & "<==")
            End If

            Return sOut
        End Function

        ''' <summary>
        ''' Replaces the inner provider with the freshly created match and records its type; every
        ''' later forwarding call uses the new provider. The previous provider is discarded.
        ''' </summary>
        Public Overridable Function GetEnvelopeImplementation(ByVal sXML As String) As IEnvelopeProvider Implements IEnvelopeProvider.GetEnvelopeImplementation
            Dim oEnv As Object
            m_sEnvelopeType = GetEnvelopeType(sXML, oEnv)
            m_Envelope = CType(oEnv, IEnvelopeProvider)
            Return m_Envelope

        End Function

        ''' <summary>
        ''' Answers for the currently selected provider only; probing across all registered formats
        ''' happens in GetEnvelopeType.
        ''' </summary>
        Public Overridable Function IsCorrectEnvelopeType(ByVal sXML As String) As Boolean Implements IEnvelopeProvider.IsCorrectEnvelopeType
            'Leave all envoder type checking to the inheriting envelope coder
            Return m_Envelope.IsCorrectEnvelopeType(sXML)
        End Function

        ''' <summary>
        ''' These three queries return Boolean and are answered entirely by the inner provider.
        ''' </summary>
        Public Overridable Function GetEnvelopeNodeName(Optional ByVal sXML As String = "") As Boolean Implements IEnvelopeProvider.GetEnvelopeNodeName
            Return m_Envelope.GetEnvelopeNodeName(sXML)
        End Function 'GetEnvelopeNodeName

        Public Overridable Function GetEnvelopeNameSpace(Optional ByVal sXML As String = "") As Boolean Implements IEnvelopeProvider.GetEnvelopeNameSpace
            Return m_Envelope.GetEnvelopeNameSpace(sXML)
        End Function 'GetEnvelopeNameSpace

        Public Overridable Function GetEnvelopeVersion(Optional ByVal sXML As String = "") As Boolean Implements IEnvelopeProvider.GetEnvelopeVersion
            Return m_Envelope.GetEnvelopeVersion(sXML)
        End Function 'GetEnvelopeVersion

        ' Utility methods that should be superseeded
        ' by inherited classes:
        Public Overridable Function GetXMLAsString(ByVal oDoc As System.Xml.XmlDocument) As String Implements IEnvelopeProvider.GetXMLAsString
            ' A new XMLUtil is created on each call, so these helpers keep no state between calls.
            Dim xmlu As New XMLUtil
            Return xmlu.GetXMLAsString(oDoc)
        End Function

        Public Overridable Function PrettyFormatXML(ByVal oStream As System.IO.MemoryStream, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String Implements IEnvelopeProvider.PrettyFormatXML
            Dim xmlu As New XMLUtil
            Return xmlu.PrettyFormatXML(oStream, bXMLDOMParseFirst)
        End Function
        Public Overridable Function PrettyFormatXML(ByVal sXML As String, Optional ByVal bXMLDOMParseFirst As Boolean = True) As String Implements IEnvelopeProvider.PrettyFormatXML
            Dim xmlu As New XMLUtil
            Return xmlu.PrettyFormatXML(sXML, bXMLDOMParseFirst)
        End Function

        ''' <summary>
        ''' The buffer is sized from Length less Position, so the stream must support both. Reading
        ''' starts at the current position and goes on until the buffer is full or the stream ends.
        ''' The bytes are decoded as UTF-8 to match ToStream. An empty stream gives a zero-length
        ''' buffer, and FromXML receives "".
        ''' </summary>
        Public Overridable Sub FromStream(ByVal oStream As System.IO.Stream) Implements IEnvelopeProvider.FromStream
            ' The upper bound is the remaining byte count minus one. With Length 10 and Position 4
            ' the bound is 5, giving 6 bytes; with nothing left the bound is -1, giving an empty
            ' array.
            Dim bytes(oStream.Length - oStream.Position - 1) As Byte
            Dim sXML As String
            Dim iRead, iCount As Integer
            Do
                ' Read may return fewer bytes than requested, so each pass continues at offset
                ' iRead with only the unfilled space as the count.
                iCount = oStream.Read(bytes, iRead, bytes.Length - iRead)
                iRead += iCount
            Loop While iCount > 0 AndAlso iRead < bytes.Length
            sXML = System.Text.Encoding.UTF8.GetString(bytes)

            ' Calls through Me, so an override of FromXML in a derived class takes part in stream
            ' loading.
            Me.FromXML(sXML)
        End Sub

        Public Overridable Sub FromXMLDocument(ByVal oXML As System.Xml.XmlDocument) Implements BRIRERA.Core.Interfaces.Envelope.IEnvelopeProvider.FromXMLDocument
            ' Unlike FromXML, init is not called first; the inner provider must already be set.
            m_Envelope.FromXMLDocument(oXML)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Pairs each provider class name with an assembly file at the same index. An empty assembly
    ''' entry means the class is resolved by name alone.
    ''' </summary>
    <Serializable()> _
    Public Class RegisteredEnvelopes
        Sub New()

        End Sub
        Public m_scFullClassNamespace As New StringCollection(), m_scAssemblyName As New StringCollection()
    End Class

#End Region

End Namespace

' Defines a SOAP client for the ProcessMsgSync and ProcessMsgASync web operations, the
' BRIRERAMessage body it carries (an envelope element plus byte-array attachments), and the
' completion event types. It also defines a sender built on a client of this kind. The client
' takes its URL from the argument, then the BRIRERASoapXmlDocumentUrlkey setting, then a localhost
' default. It turns on default credentials only for localhost URLs on port 1024 or above, and
' tracks whether a caller has since chosen credentials explicitly. Its async methods start calls
' with InvokeAsync and raise a completion event through a callback created on first use.
' BRIRERASoapXmlDocTransportWse3Sender wraps the envelope element and attachments into a
' BRIRERAMessage and sends it through BRIRERASoapXmlDocTransportWse with the configured proxy and
' SoapDocumentTimeout. It records the call's duration on the base context and, when synchronous,
' rebuilds an envelope and its attachments from the reply.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="BRIRERASoapXmlDocTransportSoap", [Namespace]:="http://brirera.example/BRIRERA/wsdl/")>  _
Public Class BRIRERASoapXmlDocTransport
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' This callback and the next are created on the first async call of their operation and then
    ''' reused, so every completion of that operation goes through one handler.
    ''' </summary>
    Private ProcessMsgSyncOperationCompleted As System.Threading.SendOrPostCallback

    Private ProcessMsgASyncOperationCompleted As System.Threading.SendOrPostCallback

    ''' <summary>
    ''' This is False only while the constructor alone turned default credentials on for a local
    ''' URL. The Url setter uses it to undo that choice, and any assignment through
    ''' UseDefaultCredentials fixes it at True.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean

    ''' <remarks/>
    Public Sub New(Optional ByVal sURL As String = "")
        MyBase.New()
        ' In Visual Basic, a Nothing string also equals "". So a missing argument and an empty
        ' argument both fall back to the BRIRERASoapXmlDocumentUrlkey app setting, and then to the
        ' localhost address.
        If sURL = "" Then 'then is not passed then read, and default if not in the config
            Dim sKey As String = System.Configuration.ConfigurationManager.AppSettings("BRIRERASoapXmlDocumentUrlkey")
            ' A present setting is used as is, even when empty; only an absent key falls through
            ' to the localhost default.
            If sKey IsNot Nothing Then
                Me.Url = sKey
            Else
                Me.Url = "http://localhost/BRIRERACoreTransportsSOAP/BRIRERASoapXmlDocTransport.asmx"
            End If
        Else
            Me.Url = sURL
        End If
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            ' This goes through the shadowed setter, which marks the flag True, so the next line
            ' must reset it afterwards; swapping the two lines would leave it True.
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub

    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            If (Me.IsLocalFileSystemWebService(MyBase.Url) = true _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false) _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' This writes through MyBase so the flag stays False.
                MyBase.UseDefaultCredentials = false
            End If
            MyBase.Url = value
        End Set
    End Property

    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property

    '''<remarks/>
    Public Event ProcessMsgSyncCompleted As ProcessMsgSyncCompletedEventHandler

    '''<remarks/>
    Public Event ProcessMsgASyncCompleted As ProcessMsgASyncCompletedEventHandler

    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://brirera.example/BRIRERA/wsdl/ProcessMsgSync", RequestNamespace:="http://brirera.example/BRIRERA/wsdl/", ResponseNamespace:="http://brirera.example/BRIRERA/wsdl/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function ProcessMsgSync(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.brirera.example/BRIRERA", IsNullable:=true)> ByVal Request As BRIRERAMessage) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.brirera.example/BRIRERA", IsNullable:=true)> BRIRERAMessage
        ' Invoke blocks until the SOAP reply arrives. Element 0 of the wrapped result is the
        ' returned BRIRERAMessage, which may be Nothing.
        Dim results() As Object = Me.Invoke("ProcessMsgSync", New Object() {Request})
        Return CType(results(0),BRIRERAMessage)
    End Function

    '''<remarks/>
    Public Overloads Sub ProcessMsgSyncAsync(ByVal Request As BRIRERAMessage)
        Me.ProcessMsgSyncAsync(Request, Nothing)
    End Sub

    '''<remarks/>
    Public Overloads Sub ProcessMsgSyncAsync(ByVal Request As BRIRERAMessage, ByVal userState As Object)
        If (Me.ProcessMsgSyncOperationCompleted Is Nothing) Then
            Me.ProcessMsgSyncOperationCompleted = AddressOf Me.OnProcessMsgSyncOperationCompleted
        End If
        ' InvokeAsync returns without waiting. The callback later receives
        ' InvokeCompletedEventArgs holding the results, error, cancellation and userState.
        Me.InvokeAsync("ProcessMsgSync", New Object() {Request}, Me.ProcessMsgSyncOperationCompleted, userState)
    End Sub

    Private Overloads Sub OnProcessMsgSyncOperationCompleted(ByVal arg As Object)
        ' ProcessMsgSyncCompletedEvent is the backing field Visual Basic creates for the event. It
        ' is Nothing when no handler is attached, so such completions, errors included, are
        ' dropped.
        If (Not (Me.ProcessMsgSyncCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent ProcessMsgSyncCompleted(Me, New ProcessMsgSyncCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://brirera.example/BRIRERA/wsdl/ProcessMsgASync", RequestNamespace:="http://brirera.example/BRIRERA/wsdl/", ResponseNamespace:="http://brirera.example/BRIRERA/wsdl/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub ProcessMsgASync(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.brirera.example/BRIRERA", IsNullable:=true)> ByVal Request As BRIRERAMessage)
        ' This uses the blocking Invoke and ignores its result, because this operation declares no
        ' return value.
        Me.Invoke("ProcessMsgASync", New Object() {Request})
    End Sub

    '''<remarks/>
    Public Overloads Sub ProcessMsgASyncAsync(ByVal Request As BRIRERAMessage)
        Me.ProcessMsgASyncAsync(Request, Nothing)
    End Sub

    '''<remarks/>
    Public Overloads Sub ProcessMsgASyncAsync(ByVal Request As BRIRERAMessage, ByVal userState As Object)
        If (Me.ProcessMsgASyncOperationCompleted Is Nothing) Then
            Me.ProcessMsgASyncOperationCompleted = AddressOf Me.OnProcessMsgASyncOperationCompleted
        End If
        Me.InvokeAsync("ProcessMsgASync", New Object() {Request}, Me.ProcessMsgASyncOperationCompleted, userState)
    End Sub

    Private Overloads Sub OnProcessMsgASyncOperationCompleted(ByVal arg As Object)
        If (Not (Me.ProcessMsgASyncCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Plain AsyncCompletedEventArgs is enough because this operation exposes no result.
            RaiseEvent ProcessMsgASyncCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    '''<remarks/>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        ' This cancels only the pending call that was started with the same userState object.
        MyBase.CancelAsync(userState)
    End Sub

    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A string that is not an absolute URI makes the Uri constructor throw, and the exception
        ' surfaces from the constructor or from the Url setter.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

'''<remarks/>
<System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.brirera.example/BRIRERA")>  _
Public Class BRIRERAMessage

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("EnvelopeXML", IsNullable:=false)> _
    Public EnvelopeXML As System.Xml.XmlElement

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Attachment", IsNullable:=false)> _
    Public Attachments As List(Of Byte()) = New List(Of Byte())
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ProcessMsgSyncCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' Holds the whole result array from the invocation; Result exposes element 0.
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As BRIRERAMessage
        Get
            Me.RaiseExceptionIfNecessary
            ' RaiseExceptionIfNecessary throws when the call failed or was cancelled, so
            ' results(0) is read only after success.
            Return CType(Me.results(0),BRIRERAMessage)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub ProcessMsgASyncCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
Public Delegate Sub ProcessMsgSyncCompletedEventHandler(ByVal sender As Object, ByVal e As ProcessMsgSyncCompletedEventArgs)

''' <summary>
''' Sends the envelope over SOAP as an BRIRERAMessage, with its attachments, applying the configured
''' proxy and the SoapDocumentTimeout setting.
''' </summary>
Public Class BRIRERASoapXmlDocTransportWse3Sender

    Inherits ProxyAwareSender
    ''' <summary>
    ''' The message context object
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_oContext As BRIRERA.Core.Services.BaseContext

    ''' <summary>
    ''' The constructor replaces this instance, and the replacement is the manager used for
    ''' attachments.
    ''' </summary>
    Protected m_oAttMgr As New BRIRERA.Core.Adaptors.Transport.Send.AttachmentManagerSend

    Public Sub New()
        m_oAttMgr = New BRIRERA.Core.Adaptors.Transport.Send.AttachmentManagerSend
        ' The context is fetched once per sender and passed to every attachment call, while
        ' execution times go to the context from GetBaseContext.
        m_oContext = BRIRERA.Core.Services.ContextManager.getContextManager(False).GetContext("")
    End Sub

    Public Overrides Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)
        ' There is no Try in this method, so failures from base processing, the settings or
        ' message building reach the caller directly.
        MyBase.ProcessMsgAsync(oEnv)

        Dim oSoapClient As New BRIRERA.Core.Adaptors.Transport.Send.BRIRERASoapXmlDocTransportWse(m_sUrl)
        oSoapClient.SetPolicy("ClientPolicy")
        ' Passing the Proxy property ByRef lets Visual Basic copy the proxy chosen by
        ' SetProxyServerSettings back onto the client.
        MyBase.SetProxyServerSettings(oSoapClient.Proxy)

        ' Integer.Parse throws if SoapDocumentTimeout is missing or not a whole number, before
        ' anything is sent.
        oSoapClient.Timeout = Integer.Parse(System.Configuration.ConfigurationManager.AppSettings("SoapDocumentTimeout"))
        Dim oBRIRERAMsg As New BRIRERAMessage
        ' Only the root element of the envelope's document travels in the message body.
        oBRIRERAMsg.EnvelopeXML = oEnv.ToXMLDocument.DocumentElement
        'Send the attachments if any
        m_oAttMgr.SendAttachments(oBRIRERAMsg, oEnv, m_oContext)
        Dim oTimer As New BRIRERA.Core.Util.Timer()
        ' InvokeAsync returns at once, so this duration covers only starting the call, not the
        ' round trip. A failed call is published when it completes.
        AddHandler oSoapClient.ProcessMsgSyncCompleted, AddressOf OnProcessMsgSyncCompleted
        oTimer.StartTimer()
        oSoapClient.ProcessMsgSyncAsync(oBRIRERAMsg)
        oTimer.StopTimer()
        Dim oContext As Services.BaseContext _
                        = MyBase.GetBaseContext()
        oContext.m_sExecutionTime = oTimer.Duration
    End Sub

    ''' <summary>
    ''' Only errors are acted on; a successful reply is dropped.
    ''' </summary>
    Private Sub OnProcessMsgSyncCompleted(ByVal sender As Object, ByVal e As ProcessMsgSyncCompletedEventArgs)
        If e.Error IsNot Nothing Then Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(e.Error)
    End Sub


    Public Overrides Function ProcessMsgSync(ByVal oEnv As Interfaces.Envelope.IEnvelope) As Interfaces.Envelope.IEnvelope

        ' This is declared outside the Try so the Catch can log it; if the failure came before a
        ' reply, it is Nothing and logs as empty.
        Dim sResponse As String
        Dim oBRIRERAMsg As New BRIRERAMessage
        Try

            ' Here base processing sits inside the Try, so its failures are also published, logged
            ' and rethrown.
            MyBase.ProcessMsgSync(oEnv)

            Dim oSoapClient As New BRIRERASoapXmlDocTransportWse(m_sUrl)
            ' No SetPolicy call is made on this client, unlike in ProcessMsgAsync.
            oSoapClient.Timeout = Integer.Parse(System.Configuration.ConfigurationManager.AppSettings("SoapDocumentTimeout"))

            MyBase.SetProxyServerSettings(oSoapClient.Proxy)

            oBRIRERAMsg.EnvelopeXML = oEnv.ToXMLDocument.DocumentElement
            'Send the attachments if any
            m_oAttMgr.SendAttachments(oBRIRERAMsg, oEnv, m_oContext)
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER)) Then
                BRIRERA.Core.Services.Logger.LogMsg(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER, "Request XML==>" & oEnv.XML & "<==", "", "")
            End If

            Dim oTimer As New BRIRERA.Core.Util.Timer()
            oTimer.StartTimer()
            ' This call blocks, so here the timer covers the whole round trip.
            Dim oResBRIRERAMsg As BRIRERAMessage = oSoapClient.ProcessMsgSync(oBRIRERAMsg)
            oTimer.StopTimer()
            Dim oContext As Services.BaseContext _
                            = MyBase.GetBaseContext()
            oContext.m_sExecutionTime = oTimer.Duration

            ' A reply with no message or no EnvelopeXML raises NullReferenceException here, which
            ' goes through the Catch like any other failure.
            sResponse = oResBRIRERAMsg.EnvelopeXML.OuterXml
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER)) Then
                BRIRERA.Core.Services.Logger.LogMsg(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_DATAXFER, "Response XML==>" & sResponse & "<==", "", "")
            End If

            If sResponse = "" Then
                Throw New Exception("Received an empty string instead of an envelope.")
            End If
            'Test for attachments
            Dim oEnvRes As New BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope()
            oEnvRes.XML = sResponse
            ' The reply XML is loaded first, so the attachment manager works with a parsed
            ' envelope alongside the reply message.
            Me.m_oAttMgr.ReceiveAttachments(oResBRIRERAMsg, oEnvRes, m_oContext)

            Return oEnvRes


        Catch ex As Exception
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
            ' Each of the three error logs checks ShouldLog separately, so the request is logged
            ' here even when data-transfer logging is off.
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR)) Then
                BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, ex.ToString(), "", "")
            End If
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR)) Then
                BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, "Request XML==>" & oEnv.XML & "<==", "", "")
            End If
            If (BRIRERA.Core.Services.Logger.ShouldLog(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR)) Then
                BRIRERA.Core.Services.Logger.LogError(BRIRERA.Core.Interfaces.Logging.LogDefs.eLogLevel.eLOG_ERROR, "Response XML==>" & sResponse & "<==", "", "")
            End If
            ' Throw without an operand rethrows the original exception with its stack trace.
            Throw

        Finally
        End Try
    End Function

End Class

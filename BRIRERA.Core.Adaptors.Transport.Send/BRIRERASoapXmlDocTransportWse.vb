' Client proxy for the BRIRERA SOAP XML document transport service, built on the WSE 3
' WebServicesClientProtocol. Each of its two operations has a blocking call and an event-based
' call: ProcessMsgSync returns a BRIRERAMessage, and ProcessMsgASync returns nothing. For a
' localhost endpoint on port 1024 or above, the constructor turns on default credentials but
' leaves them marked as not explicit. That lets the shadowed Url setter turn them off again if the
' endpoint later moves elsewhere, while setting UseDefaultCredentials directly marks them explicit
' and stops that switch.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports Microsoft.Web.Services3

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Web.Services.WebServiceBindingAttribute(Name:="BRIRERASoapXmlDocTransportSoap", [Namespace]:="http://BRIRERA.vendor.example/BRIRERA/wsdl/")> _
Public Class BRIRERASoapXmlDocTransportWse
    Inherits Microsoft.Web.Services3.WebServicesClientProtocol


    ''' <summary>
    ''' Created on the first call to the matching *Async method and reused for every later call.
    ''' </summary>
    Private ProcessMsgSyncOperationCompleted As System.Threading.SendOrPostCallback

    Private ProcessMsgASyncOperationCompleted As System.Threading.SendOrPostCallback

    ''' <summary>
    ''' While False, the Url setter may turn default credentials off; once True, it leaves them
    ''' alone.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean

    ''' <summary>
    ''' The URL comes from the argument, then the BRIRERASoapXmlDocumentUrlkey app setting, then the
    ''' localhost default. An empty app setting is used as it is, because only Nothing falls
    ''' through.
    ''' </summary>
    Public Sub New(Optional ByVal sURL As String = "")
        MyBase.New()
        If sURL = "" Then
            '
            Dim sURLKey As String = System.Configuration.ConfigurationManager.AppSettings.Item("BRIRERASoapXmlDocumentUrlkey")
            '
            If Not sURLKey Is Nothing Then
                Me.Url = sURLKey
            Else
                ' default
                Me.Url = "http://localhost/BRIRERACoreTransportsSOAP/BRIRERASoapXmlDocTransport.asmx"
            End If
        Else
            Me.Url = sURL
        End If

        If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
            ' The shadowed setter marks the choice explicit, so the next line clears the flag
            ' again to keep credentials automatic for a later move to a remote URL.
            Me.UseDefaultCredentials = True
            Me.useDefaultCredentialsSetExplicitly = False
        Else
            ' Remote endpoints count as explicitly configured, so later Url changes never alter
            ' the credential setting.
            Me.useDefaultCredentialsSetExplicitly = True
        End If
    End Sub

    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set(ByVal value As String)
            If (Me.IsLocalFileSystemWebService(MyBase.Url) = True _
                        AndAlso Me.useDefaultCredentialsSetExplicitly = False _
                        AndAlso Me.IsLocalFileSystemWebService(value) = False) Then
                MyBase.UseDefaultCredentials = False
            End If
            MyBase.Url = value
        End Set
    End Property

    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set(ByVal value As Boolean)
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = True
        End Set
    End Property

    Public Event ProcessMsgSyncCompleted As ProcessMsgSyncCompletedEventHandler

    Public Event ProcessMsgASyncCompleted As ProcessMsgASyncCompletedEventHandler

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BRIRERA.vendor.example/BRIRERA/wsdl/ProcessMsgSync", RequestNamespace:="http://BRIRERA.vendor.example/BRIRERA/wsdl/", ResponseNamespace:="http://BRIRERA.vendor.example/BRIRERA/wsdl/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function ProcessMsgSync(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.vendor.example/BRIRERA", IsNullable:=True)> ByVal Request As BRIRERAMessage) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.vendor.example/BRIRERA", IsNullable:=True)> BRIRERAMessage
        ' Invoke serialises the request into the SOAP body named by the method attribute, blocks
        ' for the reply and returns the response elements; the first is the BRIRERAMessage result.
        Dim results() As Object = Me.Invoke("ProcessMsgSync", New Object() {Request})
        Return CType(results(0), BRIRERAMessage)
    End Function

    Public Overloads Sub ProcessMsgSyncAsync(ByVal Request As BRIRERAMessage)
        Me.ProcessMsgSyncAsync(Request, Nothing)
    End Sub

    Public Overloads Sub ProcessMsgSyncAsync(ByVal Request As BRIRERAMessage, ByVal userState As Object)
        If (Me.ProcessMsgSyncOperationCompleted Is Nothing) Then
            Me.ProcessMsgSyncOperationCompleted = AddressOf Me.OnProcessMsgSyncOperationCompleted
        End If
        ' Returns at once; userState identifies this call for CancelAsync and comes back in the
        ' completion event.
        Me.InvokeAsync("ProcessMsgSync", New Object() {Request}, Me.ProcessMsgSyncOperationCompleted, userState)
    End Sub

    Private Sub OnProcessMsgSyncOperationCompleted(ByVal arg As Object)
        ' Raises only when a handler is attached, passing on the result, error, cancel flag and
        ' user state.
        If (Not (Me.ProcessMsgSyncCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent ProcessMsgSyncCompleted(Me, New ProcessMsgSyncCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BRIRERA.vendor.example/BRIRERA/wsdl/ProcessMsgASync", RequestNamespace:="http://BRIRERA.vendor.example/BRIRERA/wsdl/", ResponseNamespace:="http://BRIRERA.vendor.example/BRIRERA/wsdl/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub ProcessMsgASync(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.vendor.example/BRIRERA", IsNullable:=True)> ByVal Request As BRIRERAMessage)
        ' Invoke still waits for the HTTP reply, so this blocks although no result is read.
        Me.Invoke("ProcessMsgASync", New Object() {Request})
    End Sub

    Public Overloads Sub ProcessMsgASyncAsync(ByVal Request As BRIRERAMessage)
        Me.ProcessMsgASyncAsync(Request, Nothing)
    End Sub

    Public Overloads Sub ProcessMsgASyncAsync(ByVal Request As BRIRERAMessage, ByVal userState As Object)
        If (Me.ProcessMsgASyncOperationCompleted Is Nothing) Then
            Me.ProcessMsgASyncOperationCompleted = AddressOf Me.OnProcessMsgASyncOperationCompleted
        End If
        Me.InvokeAsync("ProcessMsgASync", New Object() {Request}, Me.ProcessMsgASyncOperationCompleted, userState)
    End Sub

    Private Sub OnProcessMsgASyncOperationCompleted(ByVal arg As Object)
        If (Not (Me.ProcessMsgASyncCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' No result exists, so plain AsyncCompletedEventArgs carry only error, cancel flag and
            ' user state.
            RaiseEvent ProcessMsgASyncCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Cancels a pending *Async call started with the same userState object.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub

    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing) _
                    OrElse (url Is String.Empty)) Then
            Return False
        End If
        ' New Uri throws UriFormatException for a relative or malformed string, so such a URL
        ' fails here instead of returning False.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024) _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return True
        End If
        Return False
    End Function
End Class

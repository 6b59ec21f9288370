' Stand-in for the BRIRERA server's HTTP and SOAP transports (BRIRERASoapXmlDocTransport.asmx),
' which are not part of this code. It answers every request envelope with the envelope's own
' CreateResponse carrying the request's documents; a SOAP ProcessMsgSync also gets the request's
' attachment entries and binaries back, and ProcessMsgASync an empty response.
' Start: mono BRIRERAServer.exe http://127.0.0.1:PORT/
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope

Module Server
    Sub Main(ByVal args() As String)
        BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath = AppDomain.CurrentDomain.BaseDirectory
        Dim oListener As New HttpListener
        oListener.Prefixes.Add(args(0).TrimEnd("/"c) & "/")
        oListener.Start()
        Console.WriteLine("BRIRERA stand-in server listening on " & args(0))
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Try
                Dim sBody As String = New StreamReader(oContext.Request.InputStream, Encoding.UTF8).ReadToEnd()
                If oContext.Request.Headers("SOAPAction") Is Nothing Then
                    Reply(oContext, Respond(New Envelope(sBody)).XML)
                Else
                    Reply(oContext, AnswerSoap(sBody))
                End If
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                oContext.Response.StatusCode = 500
                Reply(oContext, ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The request's response envelope, carrying the request's documents.
    ''' </summary>
    Function Respond(ByVal oRequest As Envelope) As Envelope
        Dim oResponse = CType(oRequest.CreateResponse(), Envelope)
        For lIndex As Long = 0 To oRequest.DocumentCount - 1
            oResponse.AddDocument(oRequest.GetDocument(lIndex))
        Next
        Return oResponse
    End Function

    Function AnswerSoap(ByVal sBody As String) As String
        Dim oSoap As New XmlDocument
        oSoap.LoadXml(sBody)
        Dim oCall As XmlElement = CType(oSoap.SelectSingleNode("/*[local-name()='Envelope']/*[local-name()='Body']/*"), XmlElement)
        Dim oResult As XmlElement = oSoap.CreateElement(oCall.LocalName & "Response", oCall.NamespaceURI)
        If oCall.LocalName = "ProcessMsgSync" Then
            Dim oRequest As XmlElement = CType(oCall.SelectSingleNode("*[local-name()='Request']"), XmlElement)
            Dim oEnvelopeXML As XmlElement = CType(oRequest.SelectSingleNode("*[local-name()='EnvelopeXML']"), XmlElement)
            Dim oEnv As New Envelope(oEnvelopeXML.InnerXml)
            Dim oResponse As Envelope = Respond(oEnv)
            For Each oAttachment In oEnv.GetAttachments()
                oResponse.AddAttachment(oAttachment.description, oAttachment.filename, CLng(oAttachment.index), oAttachment.type)
            Next
            Dim oRequestResult As XmlElement = oSoap.CreateElement("ProcessMsgSyncResult", oRequest.NamespaceURI)
            oEnvelopeXML.InnerXml = oResponse.ToXMLDocument().DocumentElement.OuterXml
            While oRequest.HasChildNodes
                oRequestResult.AppendChild(oRequest.FirstChild)
            End While
            oResult.AppendChild(oRequestResult)
        End If
        oCall.ParentNode.ReplaceChild(oResult, oCall)
        Return oSoap.OuterXml
    End Function

    Sub Reply(ByVal oContext As HttpListenerContext, ByVal sText As String)
        Dim baBody() As Byte = Encoding.UTF8.GetBytes(sText)
        oContext.Response.ContentType = "text/xml; charset=utf-8"
        oContext.Response.ContentLength64 = baBody.Length
        oContext.Response.OutputStream.Write(baBody, 0, baBody.Length)
        oContext.Response.Close()
    End Sub
End Module

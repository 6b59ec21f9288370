Imports System.IO
Imports System.Net
Imports System.Text

Namespace Global.BRIRERA.Core.HTTPClient

    ''' <summary>
    ''' Posts text over HttpWebRequest and keeps the reply text. lgRequest is exposed so that the
    ''' caller can set Proxy and Timeout between Open and send.
    ''' </summary>
    Public Class XMLHttpRequest
        Implements IDisposable

        ''' <summary>
        ''' Each Open replaces this request, so Proxy and Timeout set on it apply to one send only,
        ''' and send throws NullReferenceException until Open has run.
        ''' </summary>
        Public lgRequest As HttpWebRequest
        Protected m_sResponseText As String = ""

        Public Sub Open(ByVal sMethod As String, ByVal sUrl As String, ByVal bAsync As Boolean, ByVal sUser As String, ByVal sPassword As String)
            lgRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
            lgRequest.Method = sMethod
            lgRequest.ContentType = "text/xml; charset=utf-8"
            ' With an empty user name no credentials are sent, and sPassword is ignored.
            If sUser <> "" Then lgRequest.Credentials = New NetworkCredential(sUser, sPassword)
        End Sub

        Public Sub send(ByVal sBody As String)
            Dim baBody() As Byte = Encoding.UTF8.GetBytes(sBody)
            ' The length is the UTF-8 byte count, not the character count, so "é" counts as 2. It
            ' is set before the request stream is opened.
            lgRequest.ContentLength = baBody.Length
            Using oStream As Stream = lgRequest.GetRequestStream()
                oStream.Write(baBody, 0, baBody.Length)
            End Using
            ' GetResponse throws WebException for error status codes, which leaves the previous
            ' reply text unchanged.
            Using oResponse As WebResponse = lgRequest.GetResponse()
                Using oReader As New StreamReader(oResponse.GetResponseStream(), Encoding.UTF8)
                    m_sResponseText = oReader.ReadToEnd()
                End Using
            End Using
        End Sub

        Public Function GetResponseText() As String
            ' This is "" until a send completes.
            Return m_sResponseText
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            lgRequest = Nothing
        End Sub
    End Class

End Namespace

' Moves attachment bytes between files on disk and a BRIRERAMessage's Attachments list. Sending
' reads each file the envelope names and appends its bytes in envelope order. Receiving pairs the
' message's byte arrays with the envelope's attachments by position, saves each under receive
' path, message ID and index, and replaces the attachment's filename with the saved path.
Imports System.IO
Imports BRIRERA.Core.Util


Public Class AttachmentManagerBase

    ''' <summary>
    ''' DirectoryInfo.Create does nothing if the folder already exists, and FileMode.Create replaces
    ''' any existing file; closing the writer also closes the stream.
    ''' </summary>
    Protected Overridable Function SaveAttachment(ByRef oSoapMTOMAttachment() As Byte, ByRef sPath As String, ByRef sFileName As String, ByRef sFullPath As String) As Boolean
        Dim writer As BinaryWriter
        Dim directoryInfo As New DirectoryInfo(sPath)
        directoryInfo.Create()

        Dim filestream As New FileStream(sFullPath, FileMode.Create)

        writer = New BinaryWriter(filestream)
        writer.Write(oSoapMTOMAttachment)
        writer.Close()

    End Function

    ''' <summary>
    ''' Each file, named by its trimmed filename, is read whole into memory, so Request.Attachments
    ''' ends up in GetAttachments order, the positional order ReceiveAttachments pairs against.
    ''' </summary>
    Public Overridable Function SendAttachments(ByVal Request As BRIRERAMessage, ByRef oBRIRERAEnvelope As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope) As Boolean
        If Not oBRIRERAEnvelope.AttachmentsExist Then
            Exit Function
        End If

        For Each oEAtt As BRIRERA.Core.Interfaces.Envelope.IAttachment In oBRIRERAEnvelope.GetAttachments
            Dim AttachmentAsBinary() As Byte
            AttachmentAsBinary = System.IO.File.ReadAllBytes(oEAtt.filename.Trim)
            Request.Attachments.Add(AttachmentAsBinary)
        Next
    End Function

    Public Overridable Function ReceiveAttachments(ByVal Request As BRIRERAMessage, ByRef oEnv As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope, ByRef sMessageID As String) As Boolean
        If Not oEnv.AttachmentsExist Then
            Exit Function
        End If

        If Request Is Nothing Then
            Throw New System.Exception("Request is Nothing")
        End If

        Dim i As Integer = 0

        ' Pairing below is by index, so e.g. 3 envelope entries against 2 byte arrays throws here
        ' before any file is written.
        If oEnv.GetAttachments.Count <> Request.Attachments.Count Then
            Throw New System.Exception("Attachments Error: The number of attachments in the BRIRERAEnvelope must match the actual number of DIME attachments in the SoapEnvelope")
        End If

        For Each oEnvAtt As BRIRERA.Core.Interfaces.Envelope.IAttachment In oEnv.GetAttachments
            Dim sFullPath As String
            Dim sFileName As String
            Dim sPath As String
            '
            ' get the fullpath to the attachment file
            '
            GetFileSavePathForAttachment(sMessageID, oEnvAtt, sPath, sFileName, sFullPath)
            '
            ' save the attachment to disk
            SaveAttachment(Request.Attachments.Item(i), sPath, sFileName, sFullPath)
            '
            ' add the attachment filename to the attachment objects in the envelope
            '
            oEnvAtt.filename = sFullPath
            i += 1
            ' VB locals declared in a loop body without an initializer keep their value into the
            ' next pass, so they are cleared here.
            sFullPath = ""
            sPath = ""
            sFileName = ""
        Next
    End Function

    ''' <summary>
    ''' Builds &lt;AttachmentsReceivePath&gt;\&lt;messageID&gt;\&lt;index&gt;\&lt;name&gt;, where
    ''' name is the trimmed description or, when blank, the index; e.g. C:\Recv, ab.7, index 2 and
    ''' no description give sPath C:\Recv\ab.7\2 and sFullPath C:\Recv\ab.7\2\2.
    ''' </summary>
    Protected Overridable Function GetFileSavePathForAttachment(ByVal sMessageID As String, ByRef oEnvAtt As BRIRERA.Core.Interfaces.Envelope.IAttachment, ByRef sPath As String, ByRef sFileName As String, ByRef sFullPath As String) As Boolean
        ' build the file path for the attachment
        Dim sAttachment As String
        Dim sBasePath As String

        Dim sRootPath As String

        sBasePath = Utils.ExpandRelativePath(System.Configuration.ConfigurationManager.AppSettings("AttachmentsReceivePath").Trim)
        sRootPath = sBasePath

        sBasePath = Path.Combine(sBasePath, sMessageID.Trim)

        With oEnvAtt
            sBasePath = Path.Combine(sBasePath, .index.Trim)

            sPath = sBasePath

            If .description.Trim.Length > 0 Then
                sAttachment += .description.Trim
            Else
                sAttachment += .index.Trim
            End If
        End With

        ' Index and description come from the envelope, so both the folder and the file path are
        ' checked; a description like ..\..\x, or a rooted index that Path.Combine returns as it
        ' is, would otherwise resolve outside the root.
        If Not IsWithinFolder(sRootPath, sBasePath) OrElse Not IsWithinFolder(sRootPath, sBasePath + "\" + sAttachment) Then
            Throw New System.Exception("Attachments Error: The attachment path must lie within the attachments receive folder")
        End If

        sFileName = sAttachment
        sFullPath = sBasePath + "\" + sAttachment
        Return True
    End Function

    ''' <summary>
    ''' GetFullPath resolves . and .. before comparing; the trailing separator stops a sibling like
    ''' C:\Recv2 matching root C:\Recv. Case is ignored, and an empty root means the current
    ''' directory.
    ''' </summary>
    Private Shared Function IsWithinFolder(ByVal sRoot As String, ByVal sCandidate As String) As Boolean
        If sRoot Is Nothing OrElse sRoot.Length = 0 Then
            sRoot = "."
        End If
        Dim sRootFull As String = Path.GetFullPath(sRoot)
        If Not sRootFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sRootFull &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(sCandidate).StartsWith(sRootFull, System.StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class AttachmentManagerSend
    Inherits AttachmentManagerBase

    Public Overloads Function ReceiveAttachments(ByVal Request As BRIRERAMessage, ByVal oEnv As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope, ByRef oBRIRERAContext As BRIRERA.Core.Services.BaseContext) As Boolean
        Dim sMessageID As String

        ' E.g. message ID ab and session ID 7 give the folder name ab.7.
        sMessageID = oBRIRERAContext.m_sMessageID.Trim & "." & oBRIRERAContext.m_sSessionID.Trim

        Return MyBase.ReceiveAttachments(Request, oEnv, sMessageID)
    End Function

    Public Overloads Function SendAttachments(ByVal Request As BRIRERAMessage, ByRef oEnv As BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope.Envelope, ByRef oBRIRERAContext As BRIRERA.Core.Services.BaseContext) As Boolean
        Return MyBase.SendAttachments(Request, oEnv)
    End Function
End Class

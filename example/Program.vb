Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Core.XMLSchemaClasses.Management.CIMRetrieveLogsRQ
Imports BRIRERA.Core.Adaptors.Transport.RequestHandlerProxy
Imports System.Messaging

''' <summary>
''' Asks a BRIRERA server for the logs of the given hosts and prints its response envelope.
''' Usage: BRIRERAExample.exe URL HTTP|SOAP|MSMQ [HOST ...]
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: BRIRERAExample.exe URL HTTP|SOAP|MSMQ [HOST ...]")
            Return 2
        End If
        ' The host application's part: where relative BRIRERA paths start.
        BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath = AppDomain.CurrentDomain.BaseDirectory

        Dim oRequest As New CIMRetrieveLogsRQ With {.MessageID = Guid.NewGuid.ToString, .EndTimestamp = BRIRERA.Core.Util.Timer.NowAsString, .Host = args.Skip(2).ToArray}
        Dim oEnv As New Envelope
        oEnv.FromAddress = "APP:BRIRERAExample"
        oEnv.MessageID = oRequest.MessageID
        oEnv.AddDocument(New InlineDocument(oRequest))

        ' The administrator's part for a queue: Mono's RabbitMQ provider knows only the queues that
        ' this process has created.
        Dim bQueue As Boolean = args(1).ToUpper = "MSMQ"
        Dim sQueue As String = args(0).Substring(args(0).IndexOf(":") + 1)
        If bQueue AndAlso Not MessageQueue.Exists(sQueue) Then MessageQueue.Create(sQueue)

        Dim oResponse As IEnvelope
        Try
            oResponse = New Sender(args(0), args(1)).ProcessMsgSync(oEnv)
        Catch ex As Exception
            Console.Error.WriteLine("No response came back from " & args(0) & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine(oResponse.PrettyFormatXML(oResponse.XML))
        Console.WriteLine("Status: " & oResponse.GetMsgStatus.ToString)
        ' The queue provider's connection threads would keep the process running after Main.
        If bQueue Then Environment.Exit(0)
        Return 0
    End Function
End Module

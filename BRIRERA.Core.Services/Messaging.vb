' Sends string messages to MSMQ queues named by path and reads them back. GetNextMsgFromQueue
' removes the next message and decodes it with the XML formatter. PeekNextMsgFromQueue leaves the
' message in place and returns its raw body bytes as UTF-8 text. AddMsgToQueue opens a queue for
' each call and sends one message, while AddMsgToQueueQLeaveOpen calls it once with the queue left
' open and keeps that queue for later sends. Read failures are logged and give an empty string or
' Nothing, but a missing queue on send is published and rethrown.
Imports BRIRERA.Core.Util
Imports BRIRERA.Core.Interfaces.Services
Imports Microsoft.ApplicationBlocks.ConfigurationManagement
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports BRIRERA.Core.Interfaces.Logging
Imports System.Messaging

#Region "Messaging"

Public Class Messaging

    ''' <summary>
    ''' Set after the first AddMsgToQueueQLeaveOpen call that opens its queue; later calls reuse m_mq
    ''' and ignore their sQPath.
    ''' </summary>
    Dim m_bLogQInit As Boolean = False
    ''' <summary>
    ''' Queue from the first successful AddMsgToQueueQLeaveOpen call; every later send on this
    ''' instance goes through it.
    ''' </summary>
    Dim m_mq As MessageQueue


    ''' <summary>
    ''' Blocks until a message arrives, because Receive is called without a timeout; returns Nothing
    ''' when the path does not exist and "" when receiving fails.
    ''' </summary>
    Public Function GetNextMsgFromQueue(ByRef sQPath As String) As String

        Dim sMsg As String
        Dim mqQ As MessageQueue

        Try

            If Not System.Messaging.MessageQueue.Exists(sQPath) Then
                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "The queue " & sQPath & " does not exist!")
                Exit Function
            End If

            ' a new instance of the class MessageQueue is created ... 
            mqQ = New System.Messaging.MessageQueue(sQPath)

            Dim message As System.Messaging.Message

            Dim oFormatter As XmlMessageFormatter
            Try
                ' A queue's default formatter is an XmlMessageFormatter; naming System.String as
                ' its only target type lets message.Body deserialize the body as a string.
                oFormatter = mqQ.Formatter
                oFormatter.TargetTypeNames = New String() {"System.String,mscorlib"}

                message = mqQ.Receive()

                sMsg = message.Body

                Return sMsg

            Catch ex As MessageQueueException

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex.ToString)
                Return ""
            Catch ex2 As InvalidOperationException

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex2.ToString)
                Return ""
            End Try

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex.ToString)
            Return ""
        Finally
            ' Runs on every exit path, including the early Exit Function, where mqQ is still
            ' Nothing.
            If mqQ IsNot Nothing Then mqQ.Close()
        End Try

    End Function


    ''' <summary>
    ''' Reads without removing the message, so repeated calls return the same message until
    ''' something receives it.
    ''' </summary>
    Public Function PeekNextMsgFromQueue(ByRef sQPath As String) As String

        Dim mqQ As MessageQueue
        Dim sMsg As String

        Try
            If Not System.Messaging.MessageQueue.Exists(sQPath) Then
                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "The queue " & sQPath & " does not exist!")
                Exit Function
            End If


            ' a new instance of the class MessageQueue is created ... 
            mqQ = New System.Messaging.MessageQueue()
            mqQ.Path = sQPath


            Dim objTimeOutDefined As New TimeSpan(0, 0, 0, 0, 1000) ' 1,0 sec timeout ... 

            Dim message As System.Messaging.Message


            Try
                ' If nothing arrives within the one-second wait, Peek throws a
                ' MessageQueueException, which the handler below logs and turns into "".
                message = mqQ.Peek(objTimeOutDefined)
                ' Reading BodyStream bypasses the formatter, so the result is the body bytes as
                ' the sender serialized them (XML text for a string sent with the default
                ' formatter), not the deserialized string.
                Dim oBodyStream As System.IO.MemoryStream = message.BodyStream
                sMsg = System.Text.Encoding.UTF8.GetString(oBodyStream.ToArray())
                Return sMsg

            Catch ex As MessageQueueException

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex.ToString)
                Return ""
            Catch ex2 As InvalidOperationException

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex2.ToString)
                Return ""
            End Try

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex.ToString)
            Return ""
        Finally
            If mqQ IsNot Nothing Then mqQ.Close()
        End Try

    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and every path returns Nothing.
    ''' </summary>
    Public Function AddMsgToQueueQLeaveOpen(ByVal sQPath As String, ByVal sMsg As String, Optional ByVal sMsgLabel As String = "BRIRERA.Util", Optional ByVal bExpress As Boolean = False)
        If Not m_bLogQInit Then
            m_mq = AddMsgToQueue(sQPath, sMsg, sMsgLabel, True, True)
            ' A failed first send returns Nothing, so the next call tries to open the queue again.
            m_bLogQInit = m_mq IsNot Nothing

        Else
            ' Exceptions from this send are not caught here and reach the caller.
            m_mq.Send(sMsg, sMsgLabel)
        End If
    End Function

    ''' <summary>
    ''' Returns the queue after a successful send; unless bLeaveQOpen is True, the Finally block has
    ''' already called Close on it.
    ''' </summary>
    Public Function AddMsgToQueue(ByVal sQPath As String, ByVal sMsg As String, Optional ByVal sMsgLabel As String = "BRIRERA.Util", Optional ByVal bExpress As Boolean = False, Optional ByVal bLeaveQOpen As Boolean = False) As System.Messaging.MessageQueue

        Dim mqQ As MessageQueue
        Try
            If Not System.Messaging.MessageQueue.Exists(sQPath) Then
                ' The outer handler publishes and rethrows this, so on the send path a missing
                ' queue reaches the caller, unlike in the read methods.
                Throw New System.Exception("The queue " & sQPath & " does not exist!")
            End If

            ' a new instance of the class MessageQueue is created ... 
            mqQ = New System.Messaging.MessageQueue()
            mqQ.Path = sQPath

            Try
                mqQ.Send(sMsg, sMsgLabel)
                Return mqQ


            Catch ex As MessageQueueException

                ' Send failures are logged, the queue is closed and Nothing is returned.
                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex.ToString)
                mqQ.Close()
                Return Nothing
            Catch ex2 As InvalidOperationException

                Logger.LogError(LogDefs.eLogLevel.eLOG_ERROR, "QueuePath=" & sQPath & " ." & ex2.ToString)
                mqQ.Close()
                Return Nothing
            End Try
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw
        Finally
            ' With bLeaveQOpen True the queue stays open so AddMsgToQueueQLeaveOpen can keep it in
            ' m_mq; on the send-failure paths it was already closed above.
            If bLeaveQOpen = False Then
                If mqQ IsNot Nothing Then mqQ.Close()
            End If
        End Try

    End Function

End Class

#End Region

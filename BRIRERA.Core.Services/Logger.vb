' Static entry points for logging: each resolves the singleton ContextManager, takes the current
' thread's context through GetExistingContext, and hands the message to that context's Log, which
' reaches LogManager. Conditional attributes decide at each call site whether a call is compiled
' in at all.
Imports System.Text
Imports System.Diagnostics
Imports BRIRERA.Core.Interfaces.Logging

Public Class Logger


    Public Shared sm_lGlobalLogMask As Long = &HFFFFFFFFFFFFFFFF&
    ''' <summary>
    ''' Calls to StartMethod and EndMethod are dropped from callers built without the DEBUG symbol.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")> Public Shared Sub StartMethod()

        ContextManager.getContextManager.GetExistingContext.Log(LogDefs.eLogLevel.eLOG_TRACE, "StartMethod")

    End Sub

    <Diagnostics.Conditional("DEBUG")> Public Shared Sub EndMethod()

        ContextManager.getContextManager.GetExistingContext.Log(LogDefs.eLogLevel.eLOG_TRACE, "EndMethod")

    End Sub

    ''' <summary>
    ''' Kept when the calling code defines DEBUG or RELEASE; with neither, the call and the
    ''' evaluation of its arguments vanish.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG"), Diagnostics.Conditional("RELEASE")> Public Shared Sub LogMsg(ByVal eLoglevel As LogDefs.eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "")

        ContextManager.getContextManager.GetExistingContext.Log(eLoglevel, sLogMessage, sLogSummary, sLogXML)

    End Sub
    <Diagnostics.Conditional("DEBUG"), Diagnostics.Conditional("RELEASE")> Public Shared Sub LogTiming(ByVal eLoglevel As LogDefs.eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "")

        ContextManager.getContextManager.GetExistingContext.Log(eLoglevel, sLogMessage, sLogSummary, sLogXML)
    End Sub


    ''' <summary>
    ''' Filters with LogManager's global mask through the context, not with this class's own mask
    ''' field.
    ''' </summary>
    Public Shared Function ShouldLog(ByVal eLoglevel As LogDefs.eLogLevel) As Boolean
        Return ContextManager.getContextManager.GetExistingContext.ShouldLog(eLoglevel)
    End Function

    ''' <summary>
    ''' Not conditional, so it runs in every build; the verbose stack trace is appended to the XML
    ''' argument.
    ''' </summary>
    Public Shared Sub LogError(ByVal eLoglevel As LogDefs.eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "")
        ContextManager.getContextManager.GetExistingContext.Log(eLoglevel, sLogMessage, sLogSummary, sLogXML + Logger.GetStackTrace(True))
    End Sub

    Public m_oContext As BaseContext

    Shared Sub New()

    End Sub

    ''' <summary>
    ''' Walks every frame from 0, which is this method, writing one line per frame ended by CRLF. If
    ''' anything throws, the empty Catch lets the function return Nothing.
    ''' </summary>
    Public Shared Function GetStackTrace(Optional ByVal bVerbose As Boolean = True) As String

        Dim nTrace As Integer

        Try
            SyncLock GetType(Logger)
                Dim sbStack As New StringBuilder
                Dim st As New StackTrace

                While nTrace < st.FrameCount

                    Dim sf As StackFrame = st.GetFrame(nTrace)
                    If bVerbose Then
                        sbStack.Append(String.Format("Method: {0} Line Number: {1}", sf.GetMethod.DeclaringType.Namespace & "." & sf.GetMethod.DeclaringType.Name & "::" & sf.GetMethod.Name, sf.GetFileLineNumber))
                    Else
                        sbStack.Append(sf.GetMethod.DeclaringType.Namespace & "." & sf.GetMethod.DeclaringType.Name & "::" & sf.GetMethod.Name)
                    End If
                    sbStack.Append(vbCrLf)
                    nTrace = nTrace + 1
                End While
                Return sbStack.ToString
            End SyncLock

        Catch

        End Try

    End Function

End Class

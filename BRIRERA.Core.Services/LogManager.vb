' Turns a log call into one LogDetail entry written to the trace listeners, after filtering by a
' process-wide bit mask. BaseContext creates one manager per context and passes every Log call to
' it. Errors inside Log are published through ExceptionManager and not rethrown, so logging does
' not break the caller.
Imports System.Diagnostics

Imports BRIRERA.Core.Util
Imports System.Threading
Imports System.EnterpriseServices
Imports BRIRERA.Core.Interfaces.Logging
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Public Class LogManager
    Implements ILogWriter

    ''' <summary>
    ''' Without a suffix this hex literal is the Long -1, with all 64 bits set, so every level with
    ''' a nonzero value passes ShouldLog; clearing bits silences the matching levels.
    ''' </summary>
    Public Shared sm_lGlobalLogMask As Long = &HFFFFFFFFFFFFFFFF
    Public Shared sm_bInit As Boolean = False

    Public m_bInit As Boolean = False

    Public m_lTxnLogMask As Long = &HFFFFFFFFFFFFFFFFL

    Protected m_eLogLevel As LogDefs.eLogLevel
    Protected m_oContext As BaseContext

    Protected m_oTimer As BRIRERA.Core.Util.Timer
    Protected m_oDetail As LogDetail = New LogDetail

    Public Sub New(ByRef oContext As BaseContext)
        m_oContext = oContext
        init()
    End Sub

    Shared Sub New()
        SharedInit()
    End Sub

    Overridable Sub init()
        If Not m_bInit Then
            m_oTimer = New BRIRERA.Core.Util.Timer
            m_bInit = True
        End If

    End Sub

    Shared Sub SharedInit()
        If Not sm_bInit Then
            SyncLock GetType(Logger)
                sm_bInit = True
            End SyncLock
        End If
    End Sub

    Overridable Sub Log(ByVal eLoglevel As LogDefs.eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "") Implements ILogWriter.Log
        Try
            ' ShouldLog reads the level from this field, so it has to be set before the check.
            m_eLogLevel = eLoglevel
            If Not ShouldLog() Then Return
            Dim oDetail As New LogDetail

            With oDetail
                .sTimestamp = BRIRERA.Core.Util.Timer.NowAsString
                .eLoglevel = eLoglevel
                .sLogMessage = sLogMessage
                .sLogMessageSummary = sLogSummary
                .sXML = sLogXML
                .sProcessID = Process.GetCurrentProcess.Id
                .sThreadID = Thread.CurrentThread.ManagedThreadId
                .sComputerName = System.Environment.MachineName
                GetSourceCodeDetails(.sSourceCodeMethodDetails, .sSourceCodeLocationDetails)
            End With

            ' The entry goes to the trace listeners.
            System.Diagnostics.Trace.WriteLine(oDetail.ToString)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
        End Try


    End Sub


    Overridable Function ShouldLog() As Boolean

        If 0 = (sm_lGlobalLogMask And m_eLogLevel) Then Return False

        Return True

    End Function

    Protected Sub GetSourceCodeDetails(ByRef sSourceCodeMethodDetails As String, ByRef sSourceCodeLocationDetails As String)
        ' Frames count from here: 0 is this method, 1 LogManager.Log, 2 BaseContext.Log, 3 the
        ' Logger method, 4 its caller, so the entry names the code that called Logger; a call
        ' entering at another depth reports a different frame.
        Dim sf As New System.Diagnostics.StackFrame(4, True)
        sSourceCodeMethodDetails = sf.GetMethod.DeclaringType.Namespace & "." & sf.GetMethod.DeclaringType.Name & "::" & sf.GetMethod.Name
        sSourceCodeLocationDetails = sf.GetFileLineNumber & " - Column number: " & sf.GetFileColumnNumber & " - File Name" & sf.GetFileName

    End Sub

End Class

Option Strict On
Imports System
Imports System.Configuration
Imports BRIRERA.Core.Interfaces
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Interfaces.Logging.LogDefs


''' <summary>
''' Implementation of a concrete LogWriter class for the ClientAdapter/Namespace.
''' </summary>
''' <remarks></remarks>
Public Class ClientLogManager
    Inherits LogManager
    Public Shared sm_bInitClient As Boolean = False
    Protected m_oClientContext As ClientContext

    Shared Sub New()
        ' Runs from both constructors; the flag makes every call after the first return at
        ' once.
        SharedInitClient()
    End Sub

    Public Sub New(ByRef oContext As BaseContext)
        MyBase.New(oContext)
        SharedInitClient()
    End Sub

    ''' <summary>
    ''' Calls the base class init as well as adding other global vars
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub init()
        If Not m_bInit Then
            MyBase.init()

            m_bInit = True
        End If
    End Sub
    Public Shared Sub SharedInitClient()
        ' The flag is read outside the lock, so two threads can both run SharedInit; only the
        ' mask read is guarded.
        If Not sm_bInitClient Then
            '<MUST CALL BASE CLASS SHARED CONSTRUCTOR>
            SharedInit()
            SyncLock GetType(ClientLogManager)
                ' -1 marks the mask as not yet read. CLng throws on non-numeric text, and a
                ' mask of 0 turns all logging off.
                If sm_lGlobalLogMask = -1 Then
                    '<get from the env>
                    sm_lGlobalLogMask = CLng(ConfigurationManager.AppSettings("BRIRERA.ClientLogLevel"))
                End If
                sm_bInitClient = True
            End SyncLock
        End If
    End Sub
            
    Public Overrides Sub Log(ByVal eMsgLogLevel As eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "")
        Try
            ' ShouldLog reads the level from this field, so it must be set before the check.
            m_eLogLevel = eMsgLogLevel
            Dim oLog As LogDetail
            oLog = New LogDetail

            '// call shouldlog
            If Not Me.ShouldLog Then
                'No, don't log
                Exit Sub
            End If

            '// create the log object
            With oLog
                .eLoglevel = eMsgLogLevel
                .sLogMessage = sLogMessage
                .sLogMessageSummary = sLogSummary
                .sXML = sLogXML
                .sProcessID = CStr(System.Diagnostics.Process.GetCurrentProcess.Id)
                .sThreadID = CStr(System.Threading.Thread.CurrentThread.ManagedThreadId)
                .sComputerName = System.Environment.MachineName
                GetSourceCodeDetails(.sSourceCodeMethodDetails, .sSourceCodeLocationDetails)
            End With

            '//   write to the NT Event Log
            If Not System.Diagnostics.EventLog.SourceExists("BRIRERA.NET ClientLogManager") Then
                System.Diagnostics.EventLog.CreateEventSource("BRIRERA.NET ClientLogManager", ".BRIRERA.NET Client")
            End If
            Dim oEventLog As System.Diagnostics.EventLog
            oEventLog = New System.Diagnostics.EventLog
            oEventLog.Source = "BRIRERA.NET ClientLogManager"
            ' FATAL and ERROR go in as Error entries and WARN as Warning; any other level,
            ' INFO among them, takes the default Information type.
            If oLog.eLoglevel = eLogLevel.eLOG_FATAL Or oLog.eLoglevel = eLogLevel.eLOG_ERROR Then
                System.Diagnostics.EventLog.WriteEntry("BRIRERA.NET ClientLogManager", oLog.ToString, System.Diagnostics.EventLogEntryType.Error)
            ElseIf oLog.eLoglevel = eLogLevel.eLOG_WARNING Then
                System.Diagnostics.EventLog.WriteEntry("BRIRERA.NET ClientLogManager", oLog.ToString, System.Diagnostics.EventLogEntryType.Warning)
            Else
                System.Diagnostics.EventLog.WriteEntry("BRIRERA.NET ClientLogManager", oLog.ToString)
            End If

            '// also write to the trace listeners .. For now, add direct call
            System.Diagnostics.Trace.WriteLine(oLog.ToString)
        Catch oEX As Exception
            ' Failures are published and swallowed, so Log never throws to its caller.
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(oEX)
            Exit Sub
        Finally
        End Try
    End Sub

    Overrides Function ShouldLog() As Boolean
        ' Levels act as bit flags: with mask 6 (binary 110), level 4 gives 4 and is logged,
        ' while level 1 gives 0 and is skipped.
        If 0 = (sm_lGlobalLogMask And m_eLogLevel) Then
            Return False
        End If
        Return True
    End Function

End Class

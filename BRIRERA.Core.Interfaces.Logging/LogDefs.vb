' Defines the log level and error-kind enums and a record class for one log entry that renders
' itself as a tagged string. The log level values are distinct powers of two, so several levels
' can be combined into one mask. A LogDetail carries its fields as plain strings, and its ToString
' output wraps them in element tags.
Imports System.Enum

Public Module LogDefs
    ''' <summary>
    ''' Two error kinds with explicit values starting at 1, so zero is left as an unset value.
    ''' </summary>
    Public Enum eErrorHandlingType
        eInfrastructure = 1
        eLogic = 2
    End Enum

    ''' <summary>
    ''' Each value sets a single bit, so levels combine with Or and are tested with And. For
    ''' example, eLOG_ERROR Or eLOG_SQL gives 4 + 1024 = 1028, and (1028 And eLOG_SQL) &lt;&gt; 0 is
    ''' true.
    ''' </summary>
    Public Enum eLogLevel
        eLOG_FATAL = 1
        eLOG_SEVERE = 2
        eLOG_ERROR = 4
        eLOG_WARNING = 8
        eLOG_INFO = 16
        eLOG_TRACE = 32
        eLOG_DEBUG = 64
        eLOG_END = 128
        eLOG_PERFORMANCE = 256
        eLOG_NAVIGATION = 512
        eLOG_SQL = 1024
        eLOG_DATAXFER = 2048
        eLOG_CONSDEST = 4096
        eLOG_REFCOUNT = 8192
        eLOG_TIMING = 16384
        eLOG_RALGITCOOKIE = 32768
        eLOG_XMLRALSTRING = 65536
        eLOG_RALGITCOOKIE_VERBOSE = 131072
        eLOG_TRACKERROR = 262144
        eLOG_TRANSACTIONCOUNT = 524288
        eLOG_TRANSACTIONSTART = 1048576
        eLOG_TRANSACTIONFINISH = 2097152
    End Enum

End Module

''' <summary>
''' Holds one entry's data in public fields that callers fill in before passing the entry to a
''' writer.
''' </summary>
Public Class LogDetail
    Public eLoglevel As eLogLevel
    Public sTimestamp As String
    Public sProcessID As String
    Public sThreadID As String
    Public sComputerName As String
    Public sMessageID As String
    Public sInternalMessageID As String
    Public sActivityID As String
    Public sStatus As String
    Public sLogMessage As String
    Public sLogMessageSummary As String
    Public sXML As String
    Public sSourceCodeMethodDetails As String
    Public sSourceCodeLocationDetails As String
    Public sResolveName As String
    Public sContext As String
    Public sRequestSourceHost As String
    Public sExecutionTime As String

    Public Overrides Function ToString() As String
        ' Writes fields in a fixed tag order; a field left as Nothing is concatenated as an empty
        ' string, giving an empty element.
        Return "<LogEntry>" _
            & "<Timestamp>" & sTimestamp & "</Timestamp>" _
            & "<PID>" & sProcessID & "</PID>" _
            & "<TID>" & sThreadID & "</TID>" _
            & "<ComputerName>" & sComputerName & "</ComputerName>" _
            & "<RequestSourceHost>" & sRequestSourceHost & "</RequestSourceHost>" _
            & "<InternalMessageID>" & sInternalMessageID & "</InternalMessageID>" _
            & "<MessageID>" & sMessageID & "</MessageID>" _
            & "<ActivityID>" & sActivityID & "</ActivityID>" _
            & "<Status>" & sStatus & "</Status>" _
            & "<ResolveName>" & sResolveName & "</ResolveName>" _
            & "<Context>" & sContext & "</Context>" _
            & "<Method>" & sSourceCodeMethodDetails & "</Method>" _
            & "<LogText>" & sLogMessage & "</LogText>" _
            & "<Location>" & sSourceCodeLocationDetails & "</Location>" _
            & "<LogXml>" & sXML & "</LogXml>" _
            & "</LogEntry>"

    End Function

End Class

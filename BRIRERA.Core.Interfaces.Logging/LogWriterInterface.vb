Imports BRIRERA.Core.Interfaces.Logging.LogDefs

''' <summary>
''' Interface for Log Writers that write passed in LogDetail elements.
''' </summary>
Public Interface IDetailLogWriter
    ''' <summary>
    ''' Passed ByRef, so an implementation can replace the caller's LogDetail reference, not
    ''' only change its fields.
    ''' </summary>
    Sub Log(ByRef oLogDetails As LogDetail)
    Sub LogRequestStart(ByRef oLogDetails As LogDetail)
    Sub LogRequestFinish(ByRef oLogDetails As LogDetail)


End Interface

''' <summary>
''' Interface for Log Writers that will take a string and write to the log
''' </summary>
Public Interface IStringLogWriter
    ''' <summary>
    ''' ByRef here lets an implementation reassign the caller's string variable.
    ''' </summary>
    Sub Log(ByRef sLogString As String)
    Sub LogRequestStart(ByRef sLogString As String)
    Sub LogRequestFinish(ByRef sLogString As String)
End Interface

''' <summary>
''' Interface for Log Writers that will take elements of data about a log entry, and write out to the log
''' </summary>
Public Interface ILogWriter
    ''' <summary>
    ''' Summary and XML default to empty strings when omitted.
    ''' </summary>
    Sub Log(ByVal eLoglevel As eLogLevel, _
             ByVal sLogMessage As String, _
            Optional ByVal sLogSummary As String = "", _
            Optional ByVal sLogXML As String = "")
End Interface

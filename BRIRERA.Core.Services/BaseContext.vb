' Holds the identifiers of one request or message and passes every log call to its own LogManager,
' which init creates with this context as owner. ShouldLog applies the same shared LogManager mask
' that the manager uses, so callers can check a level before building an expensive message.
Option Strict On
Option Explicit On

Imports BRIRERA.Core.Interfaces.Logging

Public Class BaseContext
    Implements ILogWriter
    Public m_sSessionID As String         ' Unique for each request
    Public m_sMessageID As String         ' Unique for each message (used to associate with a message)
    Public m_sInternalMessageID As String
    Public m_sResolveName As String
    Public m_sContext As String


    Public m_sExecutionTime As String

    Private m_oLogManager As LogManager

    Public Sub New()
        init()
    End Sub

    Public Sub New(ByRef sSessionID As String)
        init()
    End Sub

    Overridable Sub Log(ByVal eLoglevel As LogDefs.eLogLevel, ByVal sLogMessage As String, Optional ByVal sLogSummary As String = "", Optional ByVal sLogXML As String = "") Implements ILogWriter.Log
        GetLogManager.Log(eLoglevel, sLogMessage, sLogSummary, sLogXML)
    End Sub

    Overridable Function GetLogManager() As ILogWriter
        Return m_oLogManager
    End Function

    ''' <summary>
    ''' Each constructor calls this; a subclass that overrides it must still create the LogManager,
    ''' or GetLogManager returns Nothing and Log throws NullReferenceException.
    ''' </summary>
    Protected Overridable Sub init()
        m_oLogManager = New LogManager(Me)
    End Sub

    Overridable Function ShouldLog(ByVal eLoglevel As LogDefs.eLogLevel) As Boolean
        If 0 = (LogManager.sm_lGlobalLogMask And eLoglevel) Then Return False
        Return True
    End Function

    Protected Overridable Sub uninit()

    End Sub

End Class

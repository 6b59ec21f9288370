' Base message processor implementing IProcessMsg: the async and sync handlers are empty
' overridable hooks for subclasses, and GetContext supplies a server context that is fetched once
' and then reused.
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.ProcessMsg
Imports BRIRERA.Core.Interfaces.ServerContext
Imports BRIRERA.Core.Services
Imports System.EnterpriseServices

Public Class BRIRERAComponent

    Implements BRIRERA.Core.Interfaces.ProcessMsg.IProcessMsg

    ''' <summary>
    ''' Cached server context, still Nothing until the first GetContext call, then returned
    ''' unchanged by later calls.
    ''' </summary>
    Private m_oServerContext As IServerContext

    Public Overridable Sub ProcessMsgAsync(ByVal oEnvRq As IEnvelope) Implements IProcessMsg.ProcessMsgAsync

    End Sub

    Public Overridable Function ProcessMsgSync(ByVal oEnvRq As Core.Interfaces.Envelope.IEnvelope) As Core.Interfaces.Envelope.IEnvelope Implements Core.Interfaces.ProcessMsg.IProcessMsg.ProcessMsgSync
        
    End Function

    Public Overridable Function GetContext() As Core.Interfaces.ServerContext.IServerContext
        Dim sAddInData As String = ""

        ' If the context manager returns Nothing, the field stays Nothing and the next call asks
        ' again.
        If m_oServerContext Is Nothing Then
            m_oServerContext = ContextManager.getContextManager(True).GetExistingContext(sAddInData)
        End If

        Return m_oServerContext
    End Function

End Class

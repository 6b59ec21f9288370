' The COM+ counterpart of BRIRERAComponent: it has the same overridable async and sync hooks but
' does not implement IProcessMsg, and GetContext looks the context up on every call.
Imports BRIRERA.Core.Interfaces.Envelope
Imports BRIRERA.Core.Interfaces.ServerContext
Imports BRIRERA.Core.Services
Imports System.EnterpriseServices

''' <summary>
''' Supported lets an instance join a caller's transaction when one exists without starting one of
''' its own.
''' </summary>
<EventTrackingEnabled(True), Transaction(TransactionOption.Supported)> Public Class BRIRERAServicedComponent
    Inherits ServicedComponent

    Public Overridable Sub ProcessMsgAsync(ByVal oEnvRq As IEnvelope)

    End Sub

    Public Overridable Function ProcessMsgSync(ByVal oEnvRq As Core.Interfaces.Envelope.IEnvelope) As Core.Interfaces.Envelope.IEnvelope

    End Function

    Public Overridable Function GetContext() As Core.Interfaces.ServerContext.IServerContext
        Dim sAddInData As String = ""

        ' Unlike BRIRERAComponent, nothing is cached: each call asks the context manager afresh.
        Dim oServerContext As IServerContext = ContextManager.getContextManager(True).GetExistingContext(sAddInData)

        Return oServerContext
    End Function

End Class

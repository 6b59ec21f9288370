' Both overrides have empty bodies and skip the base class, so ProcessMsgSync returns Nothing and
' ProcessMsgAsync sends nothing.
Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Exceptions
Imports BRIRERA.Core.Interfaces.Envelope


Public Class MSSQLSender

    Inherits BaseSend

    Public Sub New()

    End Sub


    Public Overrides Function ProcessMsgSync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope) As BRIRERA.Core.Interfaces.Envelope.IEnvelope


    End Function

    Public Overrides Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)

    End Sub

End Class

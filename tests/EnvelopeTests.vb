Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope

Public Class EnvelopeTests
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub WrittenEnvelopeReadsBackWithItsMessageID()
        Dim oEnv As New Envelope
        oEnv.MessageID = "msg-1"
        Dim oRead As New Envelope(oEnv.ToXML())
        Assert.Equal("msg-1", oRead.MessageID)
    End Sub
End Class

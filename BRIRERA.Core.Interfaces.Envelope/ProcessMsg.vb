Namespace Global.BRIRERA.Core.Interfaces.ProcessMsg

    ''' <summary>
    ''' Processing of an envelope, with or without a response envelope.
    ''' </summary>
    Public Interface IProcessMsg
        Sub ProcessMsgAsync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope)
        Function ProcessMsgSync(ByVal oEnv As BRIRERA.Core.Interfaces.Envelope.IEnvelope) As BRIRERA.Core.Interfaces.Envelope.IEnvelope
    End Interface

    ''' <summary>
    ''' The same processing on envelope XML text; the response comes back through sXMLrs.
    ''' </summary>
    Public Interface IProcessMsgIfByRef
        Sub ProcessMsgASync(ByRef sXMLrq As String)
        Sub ProcessMsgSync(ByRef sXMLrq As String, ByRef sXMLrs As String)
    End Interface

End Namespace

''' <summary>
''' Does the host application's part before a test: the BRIRERA root path is the test folder.
''' </summary>
Module Host
    Sub Start()
        BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    ''' <summary>
    ''' Collects what is written to the trace listeners while it is attached.
    ''' </summary>
    Class TraceCapture
        Inherits System.Diagnostics.TraceListener
        Implements IDisposable
        Public Text As New System.Text.StringBuilder

        Sub New()
            System.Diagnostics.Trace.Listeners.Add(Me)
        End Sub
        Public Overrides Sub Write(ByVal message As String)
            Text.Append(message)
        End Sub
        Public Overrides Sub WriteLine(ByVal message As String)
            Text.AppendLine(message)
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            System.Diagnostics.Trace.Listeners.Remove(Me)
        End Sub
    End Class
End Module

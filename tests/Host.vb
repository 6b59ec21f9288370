''' <summary>
''' Does the host application's part before a test: the BRIRERA root path is the test folder.
''' </summary>
Module Host
    Sub Start()
        BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath = AppDomain.CurrentDomain.BaseDirectory
    End Sub
End Module

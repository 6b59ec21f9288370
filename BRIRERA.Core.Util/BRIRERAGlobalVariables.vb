' One shared root path, which ExpandRelativePath combines with relative paths.
Imports System
Imports Microsoft.Win32

Public Class BRIRERAGlobalVariables

    Public Shared m_sBRIRERARootPath As String

End Class

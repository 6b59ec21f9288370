''' <summary>
''' Public Const values are copied into referencing assemblies at compile time, so callers must be
''' rebuilt to see a change.
''' </summary>
Public Class Version
    Public Const _AssemblyVersion As String = "2.0.0.0"
    Public Const Company As String = "Norreren IT"
    Public Const Name As String = "BRIRERA.NET Application Adaptors"
    Public Const ApplicationAdaptorAssemblyKeyFile As String = "StrongNameKeys\Private\BRIRERAKey.snk"
    Public Const Copyright As String = "Copyright Norreren IT 2003"
    Public Const Trademark As String = "BRIRERA.NET Application Adaptor"
    Public Const Title As String = "BRIRERA.NET Application Adaptor"
    Public Const Description As String = "BRIRERA.NET Application Adaptor"
End Class

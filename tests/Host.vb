''' <summary>
''' Does the host application's part before a test: the BRIRERA root path is the test folder.
''' </summary>
Module Host
    Sub Start()
        BRIRERA.Core.Util.BRIRERAGlobalVariables.m_sBRIRERARootPath = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    ''' <summary>
    ''' Runs fCall in a new application domain whose .config is this one with the given
    ''' appSettings entries added (or, with sConfig set, the whole .config given).
    ''' </summary>
    Function RunWithAppSettings(ByVal sSettings As String, ByVal fCall As Func(Of Boolean), Optional ByVal sConfig As String = Nothing) As Boolean
        Dim sFile As String = IO.Path.GetTempFileName()
        If sConfig Is Nothing Then sConfig = IO.File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile).Replace("<appSettings>", "<appSettings>" & sSettings)
        IO.File.WriteAllText(sFile, sConfig)
        Dim oSetup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sFile}
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Settings", Nothing, oSetup)
        Try
            Dim oRunner = CType(oDomain.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner)
            Return oRunner.Run(fCall.Method.DeclaringType.AssemblyQualifiedName, fCall.Method.Name)
        Finally
            AppDomain.Unload(oDomain)
        End Try
    End Function

    Class Runner
        Inherits MarshalByRefObject
        Function Run(ByVal sType As String, ByVal sMethod As String) As Boolean
            Start()
            Return CBool(Type.GetType(sType).GetMethod(sMethod).Invoke(Nothing, Nothing))
        End Function
    End Class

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

Option Strict On
Imports BRIRERA.Core.Interfaces
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Services.Logging
Imports BRIRERA.Core.XMLSchemaClasses

''' <summary>
''' Defines context information.
''' </summary>
''' <remarks></remarks>
Public Class ClientContext
    Inherits BaseContext
    
    ''' <summary>
    ''' Created once per context in init and returned by GetLogManager.
    ''' </summary>
    Private m_oLogManager As ClientLogManager        
    Public m_oStatus As BRIRERA.Core.XMLSchemaClasses.ErrorXML.ErrorXML
    Protected m_bInit As Boolean
    
    ''' <summary>
    ''' Creates a new instance of the ClientContext class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        init()
    End Sub
    
    ''' <summary>
    ''' Sets the data items for the new instance.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub init()
        Try
            ' The flag makes repeat calls no-ops, so the base init and log manager creation
            ' run once per instance.
            If Not m_bInit Then
                MyBase.init()

                If m_oLogManager Is Nothing Then
                    ' Passing Me binds the log manager to this context.
                    m_oLogManager = New ClientLogManager(Me)
                End If

                ' Set last, so a failure above leaves the flag false and a later call retries.
                m_bInit = True
            End If
        Catch ex As Exception
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
            ' Rethrows after publishing, so a failed init also fails the constructor.
            Throw
        End Try
    End Sub

    Overrides Function GetLogManager() As BRIRERA.Core.Interfaces.Logging.ILogWriter
        Return m_oLogManager
    End Function
End Class

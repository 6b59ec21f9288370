' Keeps one process-wide context manager, chosen from configuration, and a shared table of
' BaseContext objects keyed by a string, usually the managed thread id. getContextManager reads
' the config section, builds the server or client implementation through BRIRERAClassFactory, and
' caches it, so later calls return the cached object. Callers then ask that object for a context,
' and a lookup miss creates, stores and returns a new one. Every table access locks on the
' ContextManager type, and nested calls take the same lock again, which the re-entrant monitor
' allows.
Imports System.Threading
Imports BRIRERA.Core.Util

Public Class ContextManager
    Implements IContext

    ''' <summary>
    ''' Shared by every instance, so contexts stored through one manager are visible to all of them;
    ''' the first constructor creates it.
    ''' </summary>
    Protected Shared m_oHashTable As Hashtable
    Public Shared sm_oContextManager As IContext
    Public Shared bSingletonAlreadyCreated As Boolean
    Private Shared m_oCfgData As CustomConfigurationData
    ''' <summary>
    ''' Either this flag or the argument to getContextManager selects the server implementation, but
    ''' only while the singleton does not exist yet.
    ''' </summary>
    Protected Shared m_bIsServerContextmanager As Boolean = False

    'Need this protected so that they are singleton
    Protected Sub New()
        Init()
    End Sub

    Public Shared Property IsServerContextmanager() As Boolean
        Get
            Return m_bIsServerContextmanager
        End Get
        Set(ByVal value As Boolean)
            m_bIsServerContextmanager = value
        End Set
    End Property

    Public Shared Function getContextManager(Optional ByVal bServerContextManager As Boolean = False) As ContextManager
        ' The flag is read and set under the lock, so two threads starting together get one
        ' instance. The lock is re-entrant, so the inner SyncLocks do not block.
        SyncLock GetType(ContextManager)
            If bSingletonAlreadyCreated = False Then
                GetConfigData()
                If bServerContextManager = True Or m_bIsServerContextmanager = True Then
                    m_bIsServerContextmanager = True
                    SyncLock GetType(ContextManager)
                        ' False makes the factory use the expanded path as given instead of
                        ' joining it to the application base directory. The created object must
                        ' derive from ContextManager, or the CType on return throws
                        ' InvalidCastException.
                        sm_oContextManager = CType(BRIRERAClassFactory.CreateObjectByStringName(m_oCfgData.ContextManager.ServerContextManagerObjectImplementation.ObjectName, BRIRERA.Core.Util.Utils.ExpandRelativePath(m_oCfgData.ContextManager.ServerContextManagerObjectImplementation.AssemblyPath, ""), False), IContext)
                    End SyncLock
                Else
                    SyncLock GetType(ContextManager)
                        sm_oContextManager = CType(BRIRERAClassFactory.CreateObjectByStringName(m_oCfgData.ContextManager.ClientContextManagerObjectImplementation.ObjectName, BRIRERA.Core.Util.Utils.ExpandRelativePath(m_oCfgData.ContextManager.ClientContextManagerObjectImplementation.AssemblyPath, ""), False), IContext)
                    End SyncLock
                End If
                bSingletonAlreadyCreated = True
                Return CType(sm_oContextManager, ContextManager)
            End If
            Return CType(sm_oContextManager, ContextManager)
        End SyncLock
    End Function

    Private Function Init()
        GetConfigData()
        If m_oHashTable Is Nothing Then
            m_oHashTable = New Hashtable
        End If
    End Function

    ''' <summary>
    ''' Remove before Add makes this a replace: Remove ignores a missing key, while Add alone throws
    ''' on an existing one. A Nothing context becomes a new BaseContext, and because the parameter
    ''' is ByRef the caller's variable receives it.
    ''' </summary>
    Function SetContext(ByRef sContextKey As String, Optional ByRef oContext As BaseContext = Nothing)
        If oContext Is Nothing Then
            oContext = New BaseContext
        End If
        SyncLock GetType(ContextManager)
            m_oHashTable.Remove(sContextKey)
            m_oHashTable.Add(sContextKey, oContext)
        End SyncLock
    End Function

    'Return a new context object
    Protected Overridable Function GetNewContext(ByRef sMessageID As String) As BaseContext
        Dim oContext As BaseContext

        If oContext Is Nothing Then
            oContext = New BaseContext
            oContext.m_sSessionID = System.Guid.NewGuid.ToString
            ' Use the contextkey as the message guid, if it has been supplied
            If sMessageID = "" Then
                oContext.m_sMessageID = System.Guid.NewGuid.ToString
            Else
                oContext.m_sMessageID = sMessageID
            End If
            SetContext(sMessageID, oContext)
        End If

        Return oContext
    End Function

    Overridable Function GetContext(ByRef sMessageID As String) As BaseContext Implements IContext.GetContext
        SyncLock GetType(ContextManager)
            Dim oContext As BaseContext

            ' GetExistingContext already creates and stores a context for this thread when none
            ' exists.
            oContext = Me.GetExistingContext(Thread.CurrentThread.ManagedThreadId.ToString)

            If oContext Is Nothing Then
                oContext = New BaseContext
                oContext.m_sSessionID = System.Guid.NewGuid.ToString
                'Use the contextkey as the message guid, if it has been supplied

                If sMessageID = "" Then
                    oContext.m_sMessageID = System.Guid.NewGuid.ToString
                Else
                    oContext.m_sMessageID = sMessageID
                End If

                Me.SetContext(Thread.CurrentThread.ManagedThreadId.ToString, oContext)
            End If
            Return oContext
        End SyncLock

    End Function


    'This one returns a new context if one does not exist for the thread id, and has to be executed from
    'within the same thread. Only for single-threaded applications and simple console application implementation
    Overridable Function GetExistingContext(Optional ByRef sContextKey As String = "") As BaseContext Implements IContext.GetExistingContext
        SyncLock GetType(ContextManager)
            Dim sKeyStr As String = sContextKey
            Dim oContext As BaseContext

            ' Example: on managed thread 7 with no key, the key becomes "7"; on a miss
            ' GetNewContext builds a context whose message ID is "7", since the key is not empty,
            ' stores it under "7" and returns it, so this method does not return Nothing.
            If sKeyStr = "" Then
                sKeyStr = Thread.CurrentThread.ManagedThreadId.ToString
            End If
            oContext = CType(m_oHashTable.Item(sKeyStr), BaseContext)

            If oContext Is Nothing Then
                oContext = Me.GetNewContext(sKeyStr)
            End If

            Return oContext
        End SyncLock

    End Function

    Public Overridable Function Start() As BaseContext
        ' Do any startup stuff here.
    End Function

    Public Overridable Sub Finish()

    End Sub

    Function RemoveContext(ByRef sContextKey As String)
        SyncLock GetType(ContextManager)
            m_oHashTable.Remove(sContextKey)
        End SyncLock
    End Function

    ''' <summary>
    ''' Replaces the shared configuration on every call, including each construction; a Nothing
    ''' result becomes an ApplicationException, so no caller proceeds without configuration.
    ''' </summary>
    Protected Shared Function GetConfigData()
        Dim sConfigKey As String = "BRIRERA.Core.Services"

        m_oCfgData = CType(Microsoft.ApplicationBlocks.ConfigurationManagement.ConfigurationManager.Read(sConfigKey), CustomConfigurationData)

        If m_oCfgData Is Nothing Then
            Throw New ApplicationException("no config on provider.")
        End If


    End Function
End Class

Option Explicit On

Imports System


''' <summary>
''' Manages the context information.
''' Assumptions:
'''   1. Synchronous calls will be filtered through the Client's MarshalByRef (Contextbound) class.
'''   2. Async calls from the Client to the Router should not go into the MSMQ.
''' </summary>
''' <remarks>This class will not receive or handle any async enqueued calls to the Client Adaptor.  Any and all asynch calls to the ClientAdaptor will be handled by a contextbound proxy class.</remarks>
Public Class ClientContextManager
    Inherits ContextManager

    ''' <summary>
    ''' Construct the object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns the only context we intend to iterate through.
    ''' </summary>
    ''' <param name="bOnlyGetNewContetIfNoneExist"></param>
    ''' <param name="sContextKey">This param is not honored.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function GetExistingContext(ByVal bOnlyGetNewContetIfNoneExist As Boolean, Optional ByRef sContextKey As String = "") As BaseContext
        ' The lock is the type object, shared by every instance; Monitor is reentrant, so the
        ' nested lookups below can take it again on the same thread.
        SyncLock GetType(ClientContextManager)
            Dim oBaseContext As ClientContext

            ' Returns the first entry the hashtable enumerates, whatever thread or key it
            ' belongs to; with several contexts which one comes back is arbitrary, and an
            ' empty table returns Nothing.
            If bOnlyGetNewContetIfNoneExist = True Then
                'We need to iterate.
                'I cheat by never really iterating through it.
                'We have only one context and all we want it to return is the existing context.
                '  This is all part of the multi-threaded iteration.
                Dim oContextEnum As System.Collections.IDictionaryEnumerator                    
                oContextEnum = m_oHashTable.GetEnumerator

                While oContextEnum.MoveNext
                    oBaseContext = CType(oContextEnum.Value, ClientContext)
                    Exit While
                End While
            Else
                'Ignore sContextKey and get the one and only one context.
                oBaseContext = CType(GetExistingContext(sContextKey), ClientContext)

            End If
            Return oBaseContext
        End SyncLock
    End Function

    ''' <summary>
    ''' Gets the Context object based on MessageID.
    ''' </summary>
    ''' <param name="sContextKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetExistingContext(Optional ByRef sContextKey As String = "") As BaseContext
        SyncLock GetType(ClientContextManager)
            Dim oBaseContext As ClientContext
            Dim sKey As String

            ' An empty key means the current thread's managed ID, e.g. "12", so each thread
            ' gets its own context.
            If sContextKey = "" Then
                sKey = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString
            Else
                sKey = sContextKey
            End If

            oBaseContext = CType(m_oHashTable(sKey), ClientContext)
            If oBaseContext Is Nothing Then
                ' A missing key creates a context and stores it under that same key, so the
                ' next lookup finds it.
                oBaseContext = CType(GetNewContext(sKey), ClientContext)
            End If
            Return oBaseContext
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns a clean Context object.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetNewContext(ByRef sMessageID As String) As BaseContext
        SyncLock GetType(ClientContextManager)
            Dim oCurrentContext As ClientContext
            oCurrentContext = New ClientContext
            ' Every new context gets its own session GUID, whatever message ID is passed.
            oCurrentContext.m_sSessionID = System.Guid.NewGuid.ToString

            If sMessageID = "" Then
                oCurrentContext.m_sMessageID = System.Guid.NewGuid.ToString
            Else
                oCurrentContext.m_sMessageID = sMessageID

            End If

            ' Stored under the key exactly as passed, not under a generated message ID; an
            ' empty key stays empty.
            SetContext(sMessageID, oCurrentContext)
            Return oCurrentContext
        End SyncLock
    End Function

    ''' <summary>
    ''' Gets the current context or creates a new one if none exists.
    ''' </summary>
    ''' <param name="sMessageID">MessageID if new to be used when creating the new context.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetContext(ByRef sMessageID As String) As BaseContext
        'I really don't want to use the threadID as the key...
        '  But it's better than nothing.
        ' Keyed by thread ID, not by sMessageID; the message ID is only copied into the
        ' context.
        Dim oContext As ClientContext = CType(GetExistingContext(System.Threading.Thread.CurrentThread.ManagedThreadId.ToString), ClientContext)

        If oContext Is Nothing Then
            oContext = New ClientContext
            SetContext(System.Threading.Thread.CurrentThread.ManagedThreadId.ToString, oContext)

        End If

        ' Each call overwrites the session and message IDs, so code still holding this
        ' thread's context sees the new values.
        oContext.m_sSessionID = System.Guid.NewGuid.ToString

        If sMessageID = "" Then
            oContext.m_sMessageID = System.Guid.NewGuid.ToString
        Else
            oContext.m_sMessageID = sMessageID
        End If

        Return oContext
    End Function

    Function GetContextForRequest(ByRef sEnvXML As String) As ClientContext
        SyncLock GetType(ClientContextManager)
            ' The envelope is parsed inside the type lock, so a large envelope holds up every
            ' other context lookup.
            Dim oEnvelope As New XMLSchemaClasses.BRIRERAEnvelope.Envelope(sEnvXML)
            GetContextForRequest = CType(sm_oContextManager.GetContext(oEnvelope.MessageID), ClientContext)
        End SyncLock
    End Function

    Function GetContextForRequest(ByRef oEnv As XMLSchemaClasses.BRIRERAEnvelope.Envelope) As ClientContext
        SyncLock GetType(ClientContextManager)
            GetContextForRequest = CType(sm_oContextManager.GetContext(oEnv.MessageID), ClientContext)
        End SyncLock
    End Function

    Function GetContextForRequest(ByRef oStream As System.IO.Stream) As ClientContext
        SyncLock GetType(ClientContextManager)
            Dim oEnvelope As New XMLSchemaClasses.BRIRERAEnvelope.Envelope

            oEnvelope.FromStream(oStream)
            GetContextForRequest = CType(sm_oContextManager.GetContext(oEnvelope.MessageID), ClientContext)
        End SyncLock
    End Function
End Class

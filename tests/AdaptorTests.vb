Imports BRIRERA.Core.Services
Imports BRIRERA.Core.Interfaces.Logging
Imports BRIRERA.Core.Interfaces.ServerContext
Imports BRIRERA.Core.XMLSchemaClasses.BRIRERAEnvelope
Imports BRIRERA.Adaptors.Application

''' <summary>
''' xUnit builds a new instance for each test and disposes it afterwards, so the constructor and
''' Dispose bracket every test: the first sets up a server context manager, and the second puts back
''' the manager and flag that the two fields saved.
''' </summary>
Public Class AdaptorTests
    Implements IDisposable

    ''' <summary>
    ''' Empty subclasses, so each GetContext call below runs only the code these adaptors inherit
    ''' from BRIRERAComponent or BRIRERAServicedComponent.
    ''' </summary>
    Private Class OrderAdaptor
        Inherits BRIRERAComponent
    End Class

    Private Class ServicedOrderAdaptor
        Inherits BRIRERAServicedComponent
    End Class

    ''' <summary>
    ''' Field initializers run before the constructor body, so these hold the process's manager and
    ''' flag as they were before this test changed them.
    ''' </summary>
    Private ReadOnly m_oClientManager As IContext = ContextManager.sm_oContextManager
    Private ReadOnly m_bCreated As Boolean = ContextManager.bSingletonAlreadyCreated

    ''' <summary>
    ''' The process keeps the first context manager it created, and contexts are kept per thread
    ''' by all managers together; these tests need the server manager and a fresh thread context.
    ''' </summary>
    Public Sub New()
        Host.Start()
        ContextManager.bSingletonAlreadyCreated = False
        ' Contexts are keyed by the thread's managed id as a string, so removing that key makes
        ' the test's first GetContext start with no context for this thread.
        ContextManager.getContextManager(True).RemoveContext(Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Sub

    ''' <summary>
    ''' Undoes the constructor: it drops this thread's context first, then restores the saved
    ''' manager and flag. Tests run one at a time, so the next test sees the process as it was.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ContextManager.getContextManager().RemoveContext(Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        ContextManager.IsServerContextmanager = False
        ContextManager.sm_oContextManager = m_oClientManager
        ContextManager.bSingletonAlreadyCreated = m_bCreated
    End Sub

    <Fact>
    Public Sub AdaptorsGetTheServerContextOfTheirThread()
        Dim oAdaptor As New OrderAdaptor
        Dim oContext As IServerContext = oAdaptor.GetContext()
        ' The configured manager is expected to hand out the stub ServerContext class, checked by
        ' its full type name.
        Assert.Equal("BRIRERA.Stubs.ServerContext.ServerContext", oContext.GetType.FullName)
        ' A second call returns the same instance, so the context is kept for the thread rather
        ' than rebuilt on each call.
        Assert.Same(oContext, oAdaptor.GetContext())
        Dim oServiced As New ServicedOrderAdaptor
        Assert.Same(oContext, oServiced.GetContext())
        Assert.Same(ContextManager.getContextManager(), ContextManager.getContextManager(False))
        Using oTrace As New TraceCapture
            ' The warning is expected to show up in the captured trace text, wrapped in a LogText
            ' element.
            Logger.LogMsg(LogDefs.eLogLevel.eLOG_WARNING, "adaptor entry")
            Assert.Contains("<LogText>adaptor entry</LogText>", oTrace.Text.ToString)
        End Using

        ContextManager.getContextManager().RemoveContext(Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        ' After the thread's context is removed, the plain adaptor still returns the context it
        ' got before, while the serviced adaptor gets a different one; the test pins down this
        ' difference between the two base classes.
        Assert.Same(oContext, oAdaptor.GetContext())
        Assert.NotSame(oContext, oServiced.GetContext())
    End Sub

    <Fact>
    Public Sub PipelineTransitionDataHoldsEmptyCollections()
        ' A fresh context's transition data starts with empty collections in both the handler and
        ' the XSLT pipelines.
        Dim oData As IPipelineTransitionData = New OrderAdaptor().GetContext().PipelineTransitionData
        Dim oRq As EnvelopeCol = oData.HandlerPipeline.m_oHorizontal.m_oRqEnvelopesCol
        Assert.Equal(0, oRq.Count)
        Assert.Equal(0, oData.XSLTPipeline.m_oVertical.m_oRsXMLNodeCol.Count)
        Dim oFirst As New Envelope, oSecond As New Envelope
        oRq.Add(oFirst)
        oRq.Insert(1, oSecond)
        ' After Add and Insert(1), the list holds oFirst and oSecond, so valid insert positions
        ' are 0 to 2. Index 5 and index -1 lie outside that range, and the count check below
        ' expects both inserts to be ignored without throwing.
        oRq.Insert(5, New Envelope)
        oRq.Insert(-1, New Envelope)
        Assert.Equal(2, oRq.Count)
        Assert.Same(oSecond, oRq(1))
        ' The indexer setter replaces the item rather than inserting one: the count stays 2 and
        ' oSecond now sits at both positions.
        oRq(0) = oSecond
        Assert.Equal(2, oRq.Count)
        Assert.Same(oSecond, oRq(0))
        oData.XSLTPipeline.m_oHorizontal.m_oRqXMLNodeCol.Add("<x/>")

        ' ClearCollections is expected to install new collections rather than empty the old ones.
        ' The oRq reference still holds its two items, while the context's new list is empty.
        oData.ClearCollections()
        Assert.NotSame(oRq, oData.HandlerPipeline.m_oHorizontal.m_oRqEnvelopesCol)
        Assert.Equal(0, oData.HandlerPipeline.m_oHorizontal.m_oRqEnvelopesCol.Count)
        Assert.Equal(0, oData.XSLTPipeline.m_oHorizontal.m_oRqXMLNodeCol.Count)
        Assert.Equal(2, oRq.Count)
    End Sub
End Class

''' <summary>
''' Gives pipelines and XSLT managers the shared context through a property instead of a
''' constructor.
''' </summary>
Public Interface IServerContextAware

    '- need to intialise a server context object or some other way to pass a reference to the server context object
    Property serverContext() As IServerContext

End Interface

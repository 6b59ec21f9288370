Imports BRIRERA.Core.Interfaces.Envelope

''' <summary>
''' Cache entries are keyed by resolve name plus context. ByRef lets implementations change the
''' caller's variables.
''' </summary>
Public Interface IPipeline
    Inherits IServerContextAware

    '- store: for fast retrieval later
    Function SetToCache(ByRef sResolveName As String, ByRef sContext As String, ByRef oValue As Object) As Boolean

    '- get an object from the cache
    Function GetFromCache(ByRef sResolveName As String, ByRef sContext As String) As Object

    '- Removed the cached objects
    Function ClearCache()


End Interface

''' <summary>
''' Declares how callers get a BaseContext, by message ID or existing key.
''' </summary>
Public Interface IContext

    Function GetContext(ByRef sMessageID As String) As BaseContext
    Function GetExistingContext(Optional ByRef sContextKey As String = "") As BaseContext

End Interface

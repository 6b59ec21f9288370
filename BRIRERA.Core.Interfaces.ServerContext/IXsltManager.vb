Public Interface IXsltManager
    Inherits IServerContextAware

    '// Use the IXsltEngine instance supplied at construction to do
    '// the transformation as per IXsltEngine behaviour.
    Function Transform(ByRef sResolveName As String, ByRef sContext As String, ByRef sXmlToTransform As String, ByRef sTransformResult As String) As Boolean

    ''' <summary>
    ''' Takes a stylesheet path directly instead of a resolve name and context. The result comes
    ''' back through sTransformResult.
    ''' </summary>
    Function Transform(ByRef sXslPath As String, ByRef sXmlToTransform As String, ByRef sTransformResult As String) As Boolean

    Function ModuleName() As String

End Interface

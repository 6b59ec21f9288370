' Holds the envelopes and XML strings handed between pipeline stages. An IPipelineTransitionData
' owns one HandlerPipeline and one XSLTPipeline, and each of those owns a horizontal and a
' vertical group, each split into a request side and a response side. The constructors create
' every collection up front, so a new instance has none set to Nothing. ClearCollections resets
' the eight leaf collections by swapping in new empty ones.
Imports BRIRERA.Core.Interfaces
Imports BRIRERA.Core.XMLSchemaClasses
Imports BRIRERA.Core.Interfaces.Envelope


#Region "Pipeline Classes"

Public Class IPipelineTransitionData
    Protected m_oHandlerPipeline As HandlerPipeline
    Protected m_oXSLTPipeline As XSLTPipeline

    Public Sub New()
        m_oHandlerPipeline = New HandlerPipeline
        m_oXSLTPipeline = New XSLTPipeline

    End Sub

    ''' <summary>
    ''' Replaces the collections rather than calling Clear on them, so a caller still holding an old
    ''' collection keeps its contents. The pipeline objects themselves are kept, and a Nothing
    ''' pipeline assigned through a setter would make this throw.
    ''' </summary>
    Public Function ClearCollections()

        Me.m_oHandlerPipeline.m_oVertical.m_oRqEnvelopesCol = New EnvelopeCol
        Me.m_oHandlerPipeline.m_oVertical.m_oRsEnvelopesCol = New EnvelopeCol

        Me.m_oHandlerPipeline.m_oHorizontal.m_oRqEnvelopesCol = New EnvelopeCol
        Me.m_oHandlerPipeline.m_oHorizontal.m_oRsEnvelopesCol = New EnvelopeCol

        Me.m_oXSLTPipeline.m_oHorizontal.m_oRqXMLNodeCol = New System.Collections.Specialized.StringCollection
        Me.m_oXSLTPipeline.m_oHorizontal.m_oRsXMLNodeCol = New System.Collections.Specialized.StringCollection

        Me.m_oXSLTPipeline.m_oVertical.m_oRqXMLNodeCol = New System.Collections.Specialized.StringCollection
        Me.m_oXSLTPipeline.m_oVertical.m_oRsXMLNodeCol = New System.Collections.Specialized.StringCollection

    End Function

    ''' <summary>
    ''' Assigning here replaces the whole handler pipeline, and later calls to ClearCollections
    ''' reset the replacement.
    ''' </summary>
    Public Property HandlerPipeline() As HandlerPipeline
        Get

            Return m_oHandlerPipeline
        End Get
        Set(ByVal Value As HandlerPipeline)
            m_oHandlerPipeline = Value
        End Set
    End Property
    Public Property XSLTPipeline() As XSLTPipeline
        Get

            Return m_oXSLTPipeline
        End Get
        Set(ByVal Value As XSLTPipeline)

            m_oXSLTPipeline = Value
        End Set
    End Property


End Class

Public Class HandlerPipeline

    Public m_oHorizontal As HandlerPipelineEnvelopeCollection
    Public m_oVertical As HandlerPipelineEnvelopeCollection


    Public Sub New()
        m_oHorizontal = New HandlerPipelineEnvelopeCollection
        m_oVertical = New HandlerPipelineEnvelopeCollection
    End Sub


End Class

Public Class XSLTPipeline

    Public m_oHorizontal As XSLTPipelineDataCollection
    Public m_oVertical As XSLTPipelineDataCollection


    Public Sub New()
        m_oHorizontal = New XSLTPipelineDataCollection
        m_oVertical = New XSLTPipelineDataCollection
    End Sub

End Class

Public Class HandlerPipelineEnvelopeCollection
    Public m_oRqEnvelopesCol As EnvelopeCol
    Public m_oRsEnvelopesCol As EnvelopeCol

    Public Sub New()
        m_oRqEnvelopesCol = New EnvelopeCol
        m_oRsEnvelopesCol = New EnvelopeCol

    End Sub
End Class

Public Class XSLTPipelineDataCollection

    Public m_oRqXMLNodeCol As System.Collections.Specialized.StringCollection
    Public m_oRsXMLNodeCol As System.Collections.Specialized.StringCollection

    Public Sub New()
        m_oRqXMLNodeCol = New System.Collections.Specialized.StringCollection
        m_oRsXMLNodeCol = New System.Collections.Specialized.StringCollection
    End Sub

End Class

''' <summary>
''' Typed list of IEnvelope built on CollectionBase, which also supplies Count, Clear and RemoveAt.
''' </summary>
Public Class EnvelopeCol
    Inherits CollectionBase

    Public Sub Add(ByVal item As IEnvelope)
        List.Add(item)
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal item As IEnvelope)
        ' Out-of-range indexes are ignored without error. An index equal to Count appends: with 3
        ' items, Insert(3, x) puts x last, while Insert(4, x) does nothing.
        If index > Me.Count Or index < 0 Then Exit Sub
        List.Insert(index, item)
    End Sub

    Default Public Property Item(ByVal index As Integer) As IEnvelope
        Get
            ' Unlike Insert, an out-of-range index here throws from the underlying list.
            Return CType(List.Item(index), IEnvelope)
        End Get
        Set(ByVal Value As IEnvelope)
            List.Item(index) = Value
        End Set
    End Property
End Class
#End Region

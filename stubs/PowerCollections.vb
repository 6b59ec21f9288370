' Stand-in for Wintellect.PowerCollections (not served by any registry): Algorithms.TypedAs only,
' a typed read-through view of a non-generic list.
Namespace Wintellect.PowerCollections

    Public NotInheritable Class Algorithms
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Always wraps the list, even Nothing or a list that already is an IList(Of T), unlike
        ''' PowerCollections, which returns null for null and hands back an already typed list
        ''' unwrapped.
        ''' </summary>
        Public Shared Function TypedAs(Of T)(ByVal list As IList) As IList(Of T)
            Return New TypedList(Of T)(list)
        End Function

        Private Class TypedList(Of T)
            Implements IList(Of T)

            Private ReadOnly m_oList As IList

            Public Sub New(ByVal list As IList)
                m_oList = list
            End Sub

            Default Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
                Get
                    Return CType(m_oList(index), T)
                End Get
                Set(ByVal value As T)
                    m_oList(index) = value
                End Set
            End Property

            Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
                Get
                    Return m_oList.Count
                End Get
            End Property

            Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
                Get
                    Return m_oList.IsReadOnly
                End Get
            End Property

            Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
                Return m_oList.IndexOf(item)
            End Function

            Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
                m_oList.Insert(index, item)
            End Sub

            Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
                m_oList.RemoveAt(index)
            End Sub

            Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add
                m_oList.Add(item)
            End Sub

            Public Sub Clear() Implements ICollection(Of T).Clear
                m_oList.Clear()
            End Sub

            Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
                Return m_oList.Contains(item)
            End Function

            Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
                For i As Integer = 0 To m_oList.Count - 1
                    array(arrayIndex + i) = Me(i)
                Next
            End Sub

            Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
                If Not m_oList.Contains(item) Then Return False
                m_oList.Remove(item)
                Return True
            End Function

            Public Iterator Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
                For Each o As Object In m_oList
                    Yield CType(o, T)
                Next
            End Function

            Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
                Return GetEnumerator()
            End Function
        End Class
    End Class

End Namespace

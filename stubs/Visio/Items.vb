' Part of the stand-in for Visio and Office, not the products: the collections of its object model.
Namespace VisioStandIn
    ''' <summary>A collection of the object model: Count, Item from 1, and For Each over a copy.</summary>
    Public MustInherit Class Items(Of T)
        Implements IEnumerable(Of T)

        Friend ReadOnly _list As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return _list(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _list.ToList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace

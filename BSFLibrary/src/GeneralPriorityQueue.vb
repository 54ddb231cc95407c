' This class behaves like a general queue. Moreover, the elements of type K can be sorted using specific criterion.
Public Class GeneralPriorityQueue(Of K As IComparable(Of K), V)
    Implements IEnumerable(Of V)
    ''' <summary>
    ''' Keys are kept ascending, so the smallest key is always dequeued first whatever the queue
    ''' type.
    ''' </summary>
    Private _list As SortedList(Of K, List(Of V))
    Private _count As Integer
    Private _type As QueueTypeEnum

#Region "Declarations"
    ''' <summary>Dar estado a la cola</summary>
    ''' <param name="priority">clave en la cola</param>
    ''' <param name="value">valor a insertar en la cola</param>
    Public Event OnEnqueue(ByVal priority As K, ByVal value As V)
    Public Event OnDequeue(ByVal item As QueueItem(Of K, V))
#End Region


#Region "Operations"

    ''' <summary>constructor de la cola</summary>
    Public Sub New()
        Me.New(QueueTypeEnum.FIFO)
    End Sub
    ''' <summary>constructor de la cola</summary>
    ''' <param name="type">tipo de cola</param>
    Public Sub New(ByVal type As QueueTypeEnum)
        _count = 0
        _type = type
        _list = New SortedList(Of K, List(Of V))
    End Sub
    ''' <summary>encolar una llave y un tag en cola</summary>
    ''' <param name="priority">llave en la cola</param><param name="value">tag a insertar en la cola</param>
    Public Sub Enqueue(ByVal priority As K, ByVal value As V)
        Dim index As Integer = -1
        If _list.Count > 0 Then
            index = _list.IndexOfKey(priority)
        Else
            index = -1
        End If
        If index = -1 Then
            Dim aux As New List(Of V)
            aux.Add(value)
            _list.Add(priority, aux)
        Else
            _list(priority).Add(value)
            ' The bucket is re-sorted on every add, so within one key FIFO takes the smallest
            ' value and LIFO the largest, not the first or last inserted. The sort is stable:
            ' values that compare equal keep the order they came in.
            _list(priority) = _list(priority).OrderBy(Function(item) item).ToList
        End If
        _count = _count + 1
        RaiseEvent OnEnqueue(priority, value)
    End Sub
    ''' <summary>Saca el proximo elemento de la cola </summary> <returns>Queue proximo elemento de la cola</returns>
    Public Function Dequeue() As QueueItem(Of K, V)
        Dim nextItem As QueueItem(Of K, V) = Nothing

        If _list.Count > 0 Then
            Dim key As K = _list.Keys(0)

            If _list(key).Count > 0 Then

                Dim index As Integer = 0
                Dim val As V = Nothing

                If _type = QueueTypeEnum.LIFO Then
                    index = _list(key).Count - 1
                End If

                val = _list(key)(index)

                nextItem = New QueueItem(Of K, V)(key, val)
                _list(key).Remove(val)
                _count = _count - 1
                ' An emptied bucket is dropped, so Keys(0) is always a key that still has values.
                If _list(key).Count = 0 Then
                    _list.Remove(key)
                End If
                ' The event is raised after the count changes, so handlers see the new Count.
                RaiseEvent OnDequeue(nextItem)
            End If

        End If

        ' Returns Nothing when the queue is empty.
        Return nextItem
    End Function

#End Region

#Region "helpers"
    Private Function GetValues() As List(Of V)
        Dim values As New List(Of V)
        For Each key In _list.Keys
            For Each value In _list(key)
                values.Add(value)
            Next
        Next
        Return values
    End Function
    Private Function GetValues(ByVal key As K) As List(Of V)
        Dim values As New List(Of V)
        For Each value In _list(key)
            values.Add(value)
        Next
        Return values
    End Function
#End Region

#Region "Properties"

    ''' <summary>
    ''' This is the list's own key view, not a copy, so it reflects later changes.
    ''' </summary>
    Public ReadOnly Property Keys As IList(Of K)
        Get
            Return _list.Keys
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each call, ordered by key.
    ''' </summary>
    Public ReadOnly Property Values As IList(Of V)
        Get
            Return GetValues()
        End Get
    End Property

    ''' <summary>
    ''' Throws KeyNotFoundException for a key that is not present.
    ''' </summary>
    Public ReadOnly Property Values(ByVal key As K) As IList(Of V)
        Get
            Return GetValues(key)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _count
        End Get
    End Property
#End Region

#Region "IEnumerable interfaces"
    Private Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of V) Implements System.Collections.Generic.IEnumerable(Of V).GetEnumerator
        Return GetValues().GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetValues.GetEnumerator
    End Function
#End Region


End Class

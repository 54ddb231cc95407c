''' <summary> Queue implementation FIFO / LIFO </summary>
Public Class Queue
    ''' <summary>
    ''' Counts arrivals through the OnEnqueue handler and is never decremented, so it totals every
    ''' item ever enqueued.
    ''' </summary>
    Private _in As Integer
    ''' <summary>
    ''' Sum of (removal time − entry time) over removed items only; items still waiting add nothing.
    ''' </summary>
    Private _waitingTime As Double

#Region "Declarations"

    ''' <summary>
    ''' Declared WithEvents so OnEnqueue reaches the handler below. It is keyed by priority1, and
    ''' each value pairs priority2 with the entry time. Within one priority1 bucket items are sorted
    ''' by priority2 through QueueItem.CompareTo, so FIFO takes the smallest priority2 first and
    ''' LIFO the largest.
    ''' </summary>
    Private WithEvents _priorityQueue As GeneralPriorityQueue(Of Double, QueueItem(Of Double, Double))


#End Region

#Region "Operations"
    ''' <summary>constructor de la cola</summary>
    Public Sub New()
        Me.New(QueueTypeEnum.FIFO)
    End Sub
    ''' <summary>constructor de la cola</summary>
    ''' <param name="type">tipo de cola</param>
    Public Sub New(ByVal type As QueueTypeEnum)
        _in = 0
        _waitingTime = 0
        _priorityQueue = New GeneralPriorityQueue(Of Double, QueueItem(Of Double, Double))(type)
    End Sub
    ''' <summary>encolar una llave y un tag en cola</summary>
    ''' <param name="priority1">llave en la cola</param><param name="priority2">llave en la cola</param> <param name="time">tag a insertar en la cola</param>
    Public Sub Enqueue(ByVal priority1 As Double, ByVal priority2 As Double, ByVal time As Double)
        _priorityQueue.Enqueue(priority1, New QueueItem(Of Double, Double)(priority2, time))
    End Sub
    ''' <summary>Saca el proximo elemento de la cola </summary> <returns>Queue proximo elemento de la cola</returns>
    Public Function Dequeue(ByVal time As Double) As QueueItem(Of Double, QueueItem(Of Double, Double))
        Dim nextItem As QueueItem(Of Double, QueueItem(Of Double, Double)) = Nothing
        If _priorityQueue.Count > 0 Then
            nextItem = _priorityQueue.Dequeue()
            If Not nextItem Is Nothing Then
                ' Example: an item entered at 2.0 and removed at time 5.0 adds 3.0 to the total
                ' waiting time.
                _waitingTime = _waitingTime + (time - nextItem.Value.Value)
            End If

        End If

        Return nextItem
    End Function

    Private Sub _priorityQueue_OnEnqueue(ByVal priority As Double, ByVal value As QueueItem(Of Double, Double)) Handles _priorityQueue.OnEnqueue
        _in = _in + 1
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property [In]() As Integer
        Get
            Return _in
        End Get
    End Property

    Public ReadOnly Property Now() As Integer
        Get
            Return _priorityQueue.Count
        End Get
    End Property

    Public ReadOnly Property [Out]() As Integer
        Get
            ' Arrivals minus those still queued equals the items removed; e.g. 7 in and 2 waiting
            ' gives 5 out.
            Return _in - Now
        End Get
    End Property

    Public Function AverageLen(ByVal time As Double) As Double
        ' Arrivals times mean stay over the elapsed time, rounded to four places; e.g. In=4,
        ' AverageStay=2.5 and time=10 give 1.0.
        Return Math.Round([In] * Me.AverageStay / time, 4)
    End Function

    Public ReadOnly Property AverageStay() As Double
        Get
            ' A zero total covers the case with no removals, where Out is 0, so the division is
            ' skipped; e.g. waits of 3 and 1 with Out=2 give 2.0.
            If _waitingTime > 0 Then
                Return Math.Round(_waitingTime / [Out], 4)
            Else
                Return 0
            End If

        End Get
    End Property
#End Region


End Class

''' <summary>
''' Immutable key/value pair whose ordering depends on the key alone, which lets lists of these be
''' sorted inside GeneralPriorityQueue buckets.
''' </summary>
Public Class QueueItem(Of K As IComparable(Of K), V)
    Implements IComparable(Of QueueItem(Of K, V))
    Private _key As K
    Private _value As V

#Region "Operations"

    Public Sub New(ByVal key As K, ByVal value As V)
        _key = key
        _value = value

    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Key() As K
        Get
            Return _key
        End Get
    End Property
    Public ReadOnly Property Value() As V
        Get
            Return _value
        End Get
    End Property
#End Region

#Region "IComparable Interface"
    ''' <summary>
    ''' Values are ignored, so two items with equal keys compare as 0 and keep their insertion order
    ''' under the stable bucket sort.
    ''' </summary>
    Public Function CompareTo(ByVal other As QueueItem(Of K, V)) As Integer Implements IComparable(Of QueueItem(Of K, V)).CompareTo
        Return Me.Key.CompareTo(other.Key)
    End Function
#End Region

End Class

' Saves every single queue of the model
Public Class QueueList
    Implements IEnumerable(Of String)

#Region "Declarations"
    ''' <summary>
    ''' Keys are always stored lower-cased, so every lookup lower-cases the name first, and names
    ''' that differ only in case refer to one queue.
    ''' </summary>
    Private _dictionary As Dictionary(Of String, Queue)
#End Region

#Region "Operations"

    Public Sub New()
        _dictionary = New Dictionary(Of String, Queue)
    End Sub

    Public Sub Initialize(ByVal name As String)
        name = name.ToLower
        If Not _dictionary.ContainsKey(name) Then
            ' Every queue created here is FIFO; a repeated name raises rather than replacing the
            ' existing queue.
            _dictionary.Add(name, New Queue(QueueTypeEnum.FIFO))
        Else
            Throw New Exception(String.Format("There is already a queue named '{0}'.", name))
        End If
    End Sub

    Public Function Exists(ByVal name As String) As Boolean
        Return _dictionary.ContainsKey(name.ToLower)
    End Function

    Public Sub Insert(ByVal name As String, ByVal priority1 As Double, ByVal priority2 As Double, ByVal time As Double)
        name = name.ToLower
        If _dictionary.ContainsKey(name) Then
            ' All three numbers are rounded to BSFSimulation.DecimalDigits, so stored entry times
            ' match removal times, which are rounded the same way in Remove.
            time = Math.Round(time, BSFSimulation.DecimalDigits)
            priority1 = Math.Round(priority1, BSFSimulation.DecimalDigits)
            priority2 = Math.Round(priority2, BSFSimulation.DecimalDigits)
            _dictionary(name).Enqueue(priority1, priority2, time)
        Else
            Throw New Exception(String.Format("There is no queue named '{0}'.", name))
        End If
    End Sub

    Public Function Remove(ByVal name As String, ByVal time As Double) As QueueItem(Of Double, QueueItem(Of Double, Double))
        Dim nextItem As QueueItem(Of Double, QueueItem(Of Double, Double)) = Nothing
        name = name.ToLower

        If _dictionary.ContainsKey(name) Then
            time = Math.Round(time, BSFSimulation.DecimalDigits)
            nextItem = _dictionary(name).Dequeue(time)
            ' Queue.Dequeue returns Nothing on an empty queue, and here that becomes an exception.
            ' Size and Item differ: they return 0 and Nothing for an unknown name.
            If nextItem Is Nothing Then
                Throw New Exception(String.Format("You are trying to remove a queue that is already empty. The queue '{0}' is empty.", name))
            End If
        Else
            Throw New Exception(String.Format("There is no queue named '{0}'.", name))
        End If

        Return nextItem
    End Function

    Public Function Size(ByVal name As String) As Integer
        name = name.ToLower
        Dim result As Integer
        If _dictionary.ContainsKey(name) Then
            ' An unknown name leaves result at its default 0, the same as an empty queue.
            result = _dictionary(name).Now
        End If
        Return result
    End Function

    Default Public ReadOnly Property Item(ByVal name As String) As Queue
        Get
            name = name.ToLower
            Dim found As Queue = Nothing
            If _dictionary.ContainsKey(name) Then
                found = _dictionary(name)
            End If
            Return found
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        ' Enumerates the lower-cased names, not the Queue objects; use Item to reach each queue.
        Return _dictionary.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _dictionary.Keys.GetEnumerator
    End Function

#End Region

End Class

''' <summary>
''' Keeps a prioritized waiting line whose values are entry times, counting arrivals and summing
''' waits as items leave; it mirrors Queue with a single priority level. ResourceList maps
''' lower-cased names to Resource instances and rounds times and priorities to
''' BSFSimulation.DecimalDigits before passing them on. Within one priority the entry times are kept
''' sorted ascending, so FIFO returns the earliest entry and LIFO the latest, whatever order they
''' were inserted in. Removing from an empty or unknown resource raises, while Size and Item give 0
''' or Nothing for an unknown name.
''' </summary>
Public Class Resource
    ''' <summary>
    ''' Incremented only by the OnEnqueue handler, so it counts every arrival and never goes down.
    ''' </summary>
    Private _in As Integer
    ''' <summary>
    ''' Accumulates (removal time − entry time) for removed items; waits still in progress are not
    ''' included.
    ''' </summary>
    Private _waitingTime As Double

#Region "Declarations"

    ''' <summary>
    ''' WithEvents lets the queue's OnEnqueue event reach the handler that updates _in.
    ''' </summary>
    Private WithEvents _priorityQueue As GeneralPriorityQueue(Of Double, Double)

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
        _priorityQueue = New GeneralPriorityQueue(Of Double, Double)(type)
    End Sub
    ''' <summary>encolar una llave y un tag en cola</summary>
    ''' <param name="priority">llave en la cola</param><param name="value">tag a insertar en la cola</param>
    Public Sub Enqueue(ByVal priority As Double, ByVal value As Double)
        _priorityQueue.Enqueue(priority, value)
    End Sub
    ''' <summary>Saca el proximo elemento de la cola </summary> <returns>Queue proximo elemento de la cola</returns>
    Public Function Dequeue(ByVal time As Double) As QueueItem(Of Double, Double)
        Dim nextItem As QueueItem(Of Double, Double) = Nothing
        If _priorityQueue.Count > 0 Then
            nextItem = _priorityQueue.Dequeue()
            If Not nextItem Is Nothing Then
                ' The dequeued value is the entry time given to Enqueue; e.g. an entry at 1.5
                ' removed at 4.0 adds 2.5.
                _waitingTime = _waitingTime + (time - nextItem.Value)
            End If

        End If

        Return nextItem
    End Function


    Private Sub _priorityQueue_OnEnqueue(ByVal priority As Double, ByVal tag As Double) Handles _priorityQueue.OnEnqueue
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
            ' Items removed so far: arrivals less those still waiting.
            Return _in - Now
        End Get
    End Property

    Public Function AverageLen(ByVal time As Double) As Double
        ' Arrivals times mean stay divided by elapsed time; e.g. 6 arrivals, a stay of 0.5 and
        ' time 3 give 1.0.
        Return Math.Round([In] * AverageStay / time, 4)
    End Function

    Public ReadOnly Property AverageStay() As Double
        Get
            ' With no removals Out is 0 and the total stays 0, so this branch avoids dividing by
            ' zero.
            If _waitingTime > 0 Then
                Return Math.Round(_waitingTime / [Out], 4)
            Else
                Return 0
            End If


        End Get
    End Property
#End Region


End Class


Public Class ResourceList
    Implements IEnumerable(Of String)

#Region "Declarations"
    Private _dictionary As Dictionary(Of String, Resource)
#End Region

#Region "Operations"

    Public Sub New()
        _dictionary = New Dictionary(Of String, Resource)
    End Sub

    Public Sub Initialize(ByVal name As String)
        name = name.ToLower
        If Not _dictionary.ContainsKey(name) Then
            ' New resources are always FIFO; a duplicate name raises rather than replacing the
            ' existing resource.
            _dictionary.Add(name, New Resource(QueueTypeEnum.FIFO))
        Else
            Throw New Exception(String.Format("There is already a resource named '{0}'.", name))
        End If
    End Sub

    Public Function Exists(ByVal name As String) As Boolean
        Return _dictionary.ContainsKey(name.ToLower)
    End Function

    Public Sub Insert(ByVal name As String, ByVal priority As Double, ByVal time As Double)
        name = name.ToLower
        If _dictionary.ContainsKey(name) Then
            ' The entry time is rounded here, and the removal time is rounded the same way in
            ' Remove, so waits are differences of equally rounded values.
            time = Math.Round(time, BSFSimulation.DecimalDigits)
            priority = Math.Round(priority, BSFSimulation.DecimalDigits)
            _dictionary(name).Enqueue(priority, time)
        Else
            Throw New Exception(String.Format("There is non item with the name '{0}'.", name))
        End If
    End Sub

    Public Function Remove(ByVal name As String, ByVal time As Double) As QueueItem(Of Double, Double)
        Dim nextItem As QueueItem(Of Double, Double) = Nothing
        name = name.ToLower
        If _dictionary.ContainsKey(name) Then
            time = Math.Round(time, BSFSimulation.DecimalDigits)
            nextItem = _dictionary(name).Dequeue(time)
            ' Resource.Dequeue returns Nothing when empty, and that is turned into an exception
            ' here.
            If nextItem Is Nothing Then
                Throw New Exception(String.Format("You are trying to remove a resource that is already empty. The '{0}' is empty.", name))
            End If
        Else
            Throw New Exception(String.Format("There is no resource named '{0}'.", name))
        End If

        Return nextItem
    End Function

    Public Function Size(ByVal name As String) As Integer
        name = name.ToLower
        Dim result As Integer
        If _dictionary.ContainsKey(name) Then
            ' An unknown name falls through with result at its default 0.
            result = _dictionary(name).Now
        End If
        Return result
    End Function

    Default Public ReadOnly Property Item(ByVal name As String) As Resource
        Get
            name = name.ToLower
            Dim found As Resource = Nothing
            If _dictionary.ContainsKey(name) Then
                found = _dictionary(name)
            End If
            Return found
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return _dictionary.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _dictionary.Keys.GetEnumerator
    End Function

#End Region

End Class

' This class works like a queue of events
Public Class FutureEvents
    ''' <summary>
    ''' Incremented before each use, so the first event gets ID 1; the IDs key the history and
    ''' travel through the queue as Double values.
    ''' </summary>
    Private _nextID As Integer
    ''' <summary>
    ''' Keyed by execution time with event IDs as values. Under the default FIFO order each time's
    ''' bucket is sorted ascending, so events sharing a time come out in ID order, which is also
    ''' insertion order.
    ''' </summary>
    Private _futureEvents As GeneralPriorityQueue(Of Double, Double)


#Region "Declarations"
    ''' <summary>
    ''' Keeps every inserted event, including those already removed; nothing is ever deleted from
    ''' it.
    ''' </summary>
    Private _history As Dictionary(Of Integer, [Event])
#End Region


#Region "Operations"
    ' Constructor

    Public Sub New()
        _nextID = 0
        _futureEvents = New GeneralPriorityQueue(Of Double, Double)
        _history = New Dictionary(Of Integer, [Event])
    End Sub

    Public Sub Insert(ByVal eventName As String, ByVal executeAt As Double)
        Dim futureEvent As [Event] = Nothing
        _nextID = _nextID + 1

        ' Event.Time holds the rounded time, but the queue below is keyed by the raw executeAt, so
        ' two times that round to the same value still order by their unrounded difference.
        futureEvent = New [Event](_nextID, eventName, Math.Round(executeAt, BSFSimulation.DecimalDigits))
        _history.Add(_nextID, futureEvent)

        _futureEvents.Enqueue(executeAt, _nextID)

    End Sub

    Public Function Remove() As [Event]
        Dim futureEvent As [Event] = Nothing

        If _futureEvents.Count > 0 Then
            Dim queueItem As QueueItem(Of Double, Double) = _futureEvents.Dequeue()

            ' The queue value is the ID stored as a Double; CInt turns it back into the history
            ' key. The flag is set on the instance held in History, so History shows it as
            ' executed.
            _history(CInt(queueItem.Value)).Executed = True

            futureEvent = _history(CInt(queueItem.Value))

        Else
            ' An empty queue raises instead of returning Nothing, so a caller that must not throw
            ' has to check Size first.
            Throw New Exception("You are trying to remove a queue that is already empty. The queue 'FutureEvents' is empty.")
        End If

        Return futureEvent
    End Function

    Public Function Size() As Integer
        Return _futureEvents.Count
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property History As Dictionary(Of Integer, [Event])
        Get
            Return _history
        End Get
    End Property
#End Region

    Public Class [Event]
#Region "Declarations"
        Private _id As Integer
        Private _name As String
        Private _time As Double
        Private _executed As Boolean
#End Region


#Region "Operations"
        ' Constructor
        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal time As Double)
            _id = id
            _name = name
            _time = time
            _executed = False
        End Sub


        Public Overrides Function ToString() As String
            Return String.Format("{0} @ {1}", Name, Time)
        End Function

#End Region

#Region "Properties"
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Time As Double
            Get
                Return _time
            End Get
        End Property

        Public ReadOnly Property ID As Integer
            Get
                Return _id
            End Get
        End Property

        Public Property Executed As Boolean
            Get
                Return _executed
            End Get
            Set(ByVal value As Boolean)
                _executed = value
            End Set
        End Property

#End Region

    End Class

End Class

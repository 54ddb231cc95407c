''' <summary>
''' One simulation run, as the generated code drives it: its queues, resources and future events,
''' and the report window on them.
''' </summary>
Public Class BSFSimulation
    ''' <summary>The digits that times and priorities are rounded to.</summary>
    Public Shared Property DecimalDigits As Integer

    Private _queues As New QueueList
    Private _resources As New ResourceList
    Private _futureEvents As New FutureEvents

    Public ReadOnly Property Queues As QueueList
        Get
            Return _queues
        End Get
    End Property

    Public ReadOnly Property Resources As ResourceList
        Get
            Return _resources
        End Get
    End Property

    Public ReadOnly Property FutureEvents As FutureEvents
        Get
            Return _futureEvents
        End Get
    End Property

    ''' <summary>Shows the report for this simulation at that time and returns when it is closed.</summary>
    Public Sub Report(ByVal time As Double)
        Using report As New frmReport(Me, CInt(time))
            report.ShowDialog()
        End Using
    End Sub
End Class

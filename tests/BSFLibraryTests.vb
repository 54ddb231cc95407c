Imports System.Threading.Tasks
Imports BSFLibrary

''' <summary>The simulation run-time and its report (jobs 12 and 13), as the generated code calls them.</summary>
Public Class BSFLibraryTests

    <Fact>
    Public Sub SimulationRunsAndReports()
        ' Init, then the main loop of the generated code: each event seizes the teller or waits in line.
        Dim sim As New BSFSimulation()
        ' DecimalDigits is shared by every instance, so each test sets it before use; 0 makes the
        ' report below show whole numbers such as 6 and 15.
        BSFSimulation.DecimalDigits = 0
        sim.Queues.Initialize("Line")
        sim.Resources.Initialize("Teller")
        ' With service lasting 5, arrivals at 0, 1 and 2 give departures at 5, 10 and 15, with the
        ' second and third customers waiting in Line.
        For Each arrival In {0, 1, 2}
            sim.FutureEvents.Insert("Arrival", arrival)
        Next
        Dim executeEvent As FutureEvents.Event = sim.FutureEvents.Remove()
        ' The loop stops at the first event later than 10 and leaves that event in executeEvent,
        ' so it is taken from the calendar but never handled.
        Do While executeEvent.Time <= 10
            Dim simTime = executeEvent.Time
            If executeEvent.Name = "Arrival" Then
                ' Size counts the units now seized, so below 1 means the teller is free; this run
                ' treats the teller as a single unit.
                If sim.Resources.Size("Teller") < 1 Then
                    sim.Resources.Insert("Teller", 0, simTime)
                    sim.FutureEvents.Insert("Departure", simTime + 5)
                Else
                    ' The arrival time is passed as the second argument as well as the time of
                    ' entry, as the generated code does.
                    sim.Queues.Insert("Line", simTime, 0, simTime)
                End If
            Else
                ' Each departure frees the teller before looking at the line, so a waiting
                ' customer can seize it at the same instant.
                sim.Resources.Remove("Teller", simTime)
                If sim.Queues.Size("Line") > 0 Then
                    ' Trace: at 5 the customer who came at 1 leaves the line after 4, and at 10
                    ' the one who came at 2 leaves after 8, so AvgStay is (4+8)/2 = 6.
                    sim.Queues.Remove("Line", simTime)
                    sim.Resources.Insert("Teller", 0, simTime)
                    sim.FutureEvents.Insert("Departure", simTime + 5)
                End If
            End If
            executeEvent = sim.FutureEvents.Remove()
        Loop
        Assert.Equal("Departure @ 15", executeEvent.ToString)

        Using s As New Session
            ' Report blocks until its window closes, so it runs on the UI thread through Task.Run
            ' while this thread drives the window; shown finishes only after btnClose.
            Dim shown = Task.Run(Sub() s.UI(Sub() sim.Report(10)))
            Dim report = s.WaitFor("frmReport")
            ' Each row's cells are joined with "|"; the teller's AvgStay of 5 comes from the two
            ' finished services, 0 to 5 and 5 to 10.
            Assert.Equal({"line|Queue|2|2|0|6|1.2", "teller|Resource|3|2|1|5|1.5"}, s.Rows(report, "grdStatistics"))
            Assert.Equal({"1|Arrival|0", "2|Arrival|1", "3|Arrival|2", "4|Departure|5", "5|Departure|10", "6|Departure|15"}, s.Rows(report, "grdHistory"))
            Dim colors = s.UI(Function() Session.Find(Of DataGridView)(report, "grdHistory").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.DefaultCellStyle.BackColor).ToArray)
            ' Only the sixth row, the departure at 15 that was taken from the calendar but lay
            ' past the end time, is painted red.
            Assert.Equal(Drawing.Color.Red, colors(5))
            Assert.True(colors.Take(5).All(Function(c) c <> Drawing.Color.Red))

            Dim statistics = ExportCsv(s, report)
            Assert.Equal({"""Name"",""Type"",""IN"",""OUT"",""Now"",""AvgStay"",""AvgLen""", """line"",""Queue"",""2"",""2"",""0"",""6"",""1.2""",
                          """teller"",""Resource"",""3"",""2"",""1"",""5"",""1.5"""}, statistics)
            ' Export writes whichever grid's tab is selected, so moving to the second tab exports
            ' the history instead of the statistics.
            s.UI(Sub() Session.Find(Of TabControl)(report, "TabControl1").SelectedIndex = 1)
            Dim history = ExportCsv(s, report)
            Assert.Equal("""Event ID"",""EventName"",""ExecutedAt""", history(0))
            Assert.Equal("""6"",""Departure"",""15""", history(6))

            ' A file that cannot be written is reported, and the window stays usable.
            Dim failed = s.BeginClick(report, "btnExport")
            s.AnswerFileDialog("/proc/report.csv")
            Assert.Contains("/proc/report.csv", s.Answer())
            failed.Wait()
            ' After the failed export the cursor must be back to Default, or the window would stay
            ' in its busy state.
            Assert.Equal(Cursors.Default, s.UI(Function() report.Cursor))

            s.Click(report, "btnClose")
            Assert.True(shown.Wait(10000))
        End Using
    End Sub

    Private Shared Function ExportCsv(ByVal s As Session, ByVal report As Form) As String()
        ' A new GUID in the "N" format gives each export its own file, so reading it back cannot
        ' pick up an older export.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".csv")
        ' The click is started without waiting because it blocks on the file dialog and then on
        ' the message box, which the next two calls answer.
        Dim export = s.BeginClick(report, "btnExport")
        s.AnswerFileDialog(path)
        Assert.Equal("File successfully exported.", s.Answer())
        ' Waiting for the click to end before reading makes sure the export has finished writing
        ' the file.
        export.Wait()
        Return IO.File.ReadAllLines(path)
    End Function

    <Fact>
    Public Sub PriorityQueueOrder()
        For Each type In {QueueTypeEnum.FIFO, QueueTypeEnum.LIFO}
            Dim queue As New GeneralPriorityQueue(Of Double, String)(type)
            queue.Enqueue(2, "late")
            queue.Enqueue(1, "b")
            queue.Enqueue(1, "c")
            queue.Enqueue(1, "a")
            Dim order As New List(Of String)
            Do While queue.Count > 0
                ' Dequeue gives an entry whose Value is the stored string; the key decides the
                ' order between entries.
                order.Add(queue.Dequeue().Value)
            Loop
            ' The lowest key leaves first; inside a key the values are kept sorted.
            Assert.Equal(If(type = QueueTypeEnum.FIFO, {"a", "b", "c", "late"}, {"c", "b", "a", "late"}), order.ToArray)
            ' Dequeue on an empty queue gives Nothing rather than throwing.
            Assert.Null(queue.Dequeue())
        Next

        ' Customers with equal priorities leave in the order they came, however many wait.
        BSFSimulation.DecimalDigits = 0
        Dim line As New QueueList
        line.Initialize("Line")
        For arrival As Integer = 1 To 40
            line.Insert("Line", 0, 0, arrival)
        Next
        ' The Value of each removed entry holds the arrival time that was given as the last
        ' argument of Insert, so 40 removals must give 1 to 40 in order.
        Assert.Equal(Enumerable.Range(1, 40).Select(Function(i) CDbl(i)).ToArray, Enumerable.Range(1, 40).Select(Function(i) line.Remove("Line", 50).Value.Value).ToArray)
    End Sub

    <Fact>
    Public Sub QueueAndResourceStatistics()
        BSFSimulation.DecimalDigits = 1
        Dim queues As New QueueList
        queues.Initialize("Line")
        ' Names are matched without regard to case, so "line" and "LINE" both reach the queue made
        ' as "Line".
        queues.Insert("line", 1, 0, 2.04)
        queues.Insert("LINE", 1, 0, 3)
        queues.Remove("Line", 4.01)
        Dim line = queues("Line")
        Assert.Equal({2, 1, 1}, {line.In, line.Out, line.Now})
        Assert.Equal(2.0, line.AverageStay)
        Assert.Equal(0.4, line.AverageLen(10))
        Assert.Equal(1, queues.Size("Line"))
        ' Size gives 0 for an unknown name, where Insert and Remove throw.
        Assert.Equal(0, queues.Size("Nowhere"))
        ' The messages show the name in lower case whatever case was passed in.
        Assert.Equal("There is already a queue named 'line'.", Assert.Throws(Of Exception)(Sub() queues.Initialize("Line")).Message)
        Assert.Equal("There is no queue named 'nowhere'.", Assert.Throws(Of Exception)(Sub() queues.Insert("Nowhere", 1, 0, 0)).Message)
        queues.Remove("Line", 5)
        Assert.Equal("You are trying to remove a queue that is already empty. The queue 'line' is empty.", Assert.Throws(Of Exception)(Sub() queues.Remove("Line", 6)).Message)

        Dim resources As New ResourceList
        resources.Initialize("Teller")
        resources.Insert("Teller", 0, 1)
        resources.Insert("Teller", 0, 2)
        resources.Remove("teller", 4)
        Dim teller = resources("Teller")
        Assert.Equal({2, 1, 1}, {teller.In, teller.Out, teller.Now})
        ' The teller unit seized at 1 and freed at 4 gives the one finished stay of 3.
        Assert.Equal(3.0, teller.AverageStay)
        Assert.Equal(0.75, teller.AverageLen(8))
        Assert.Equal("There is non item with the name 'desk'.", Assert.Throws(Of Exception)(Sub() resources.Insert("Desk", 0, 0)).Message)
        Assert.Equal("There is no resource named 'desk'.", Assert.Throws(Of Exception)(Sub() resources.Remove("Desk", 0)).Message)
        resources.Remove("Teller", 5)
        Assert.Equal("You are trying to remove a resource that is already empty. The 'teller' is empty.", Assert.Throws(Of Exception)(Sub() resources.Remove("Teller", 6)).Message)
    End Sub

    <Fact>
    Public Sub CalendarGivesEventsInTimeOrder()
        BSFSimulation.DecimalDigits = 0
        Dim calendar As New FutureEvents
        calendar.Insert("B", 5)
        calendar.Insert("A", 2.6)
        calendar.Insert("C", 5)
        calendar.Insert("D", 2.4)
        ' ToString rounds the time to DecimalDigits places: 2.6 shows as 3 and 2.4 as 2.
        Dim order = Enumerable.Range(1, 4).Select(Function(i) calendar.Remove().ToString).ToArray
        ' Times are shown rounded, but the order keeps their full precision.
        Assert.Equal({"D @ 2", "A @ 3", "B @ 5", "C @ 5"}, order)
        ' Each removed event stays in History and is marked as executed.
        Assert.Equal(4, calendar.History.Count)
        Assert.True(calendar.History.Values.All(Function(e) e.Executed))
        Assert.Equal("You are trying to remove a queue that is already empty. The queue 'FutureEvents' is empty.", Assert.Throws(Of Exception)(Function() calendar.Remove()).Message)
    End Sub

    <Fact>
    Public Sub DistributionsDrawFromTheSeedStream()
        Dim seed As Integer = 1
        Assert.Equal(CDec(3127 / 32768), Random.Unif(0, 1, seed))
        Assert.Equal(3127, seed)
        Dim first As Integer = 42, second As Integer = 42
        Assert.Equal(Random.Norm(10, 2, first), Random.Norm(10, 2, second))
        Assert.Equal(first, second)
        For i As Integer = 1 To 50
            Dim t = Random.Tria(1, 2, 4, first)
            Assert.InRange(t, 1D, 4D)
            Assert.True(Random.Expo(3, first) >= 0)
            Assert.True(Random.Pois(2, first) >= 0)
            Assert.InRange(Random.Unif(5, 6, first), 5D, 6D)
        Next
        Dim zero As Integer = 0
        Assert.Equal("The seed must be a number different of zero.", Assert.Throws(Of Exception)(Function() Random.Unif(0, 1, zero)).Message)
        Assert.Equal("The Lambda must be a number different of zero.", Assert.Throws(Of Exception)(Function() Random.Expo(0, first)).Message)
        Assert.Equal("The seed must be a number different of zero.", Assert.Throws(Of Exception)(Function() Random.Pois(0, first)).Message)
    End Sub
End Class

''' <summary>Drawings built in the stand-in through the typed commands, as a user builds them.</summary>
Partial Public NotInheritable Class Session

    ''' <summary>Drops a master on the active page and gives the new shape's ID.</summary>
    Public Function Drop(ByVal stencil As String, ByVal master As String) As Integer
        Return CInt(Run("drop " & stencil & " " & master).Split(" "c)(0))
    End Function

    Public Sub SetCells(ByVal id As Integer, ByVal ParamArray cellsAndFormulas As String())
        For i As Integer = 0 To cellsAndFormulas.Length - 1 Step 2
            Run(String.Format("set {0} {1} {2}", id, cellsAndFormulas(i), cellsAndFormulas(i + 1)))
        Next
    End Sub

    ''' <summary>Connects each shape to the next with an Arrow.</summary>
    Public Sub Connect(ByVal ParamArray ids As Integer())
        For i As Integer = 0 To ids.Length - 2
            Run(String.Format("connect {0} {1}", ids(i), ids(i + 1)))
        Next
    End Sub

    Public Sub Branch(ByVal decide As Integer, ByVal [to] As Integer, ByVal side As String)
        Run(String.Format("connect {0} {1} Arrow ({2})", decide, [to], side))
    End Sub

    Public Function Shape(ByVal id As Integer) As Microsoft.Office.Interop.Visio.Shape
        Return UI(Function() Visio.ActivePage.Shapes.ItemFromID(id))
    End Function

    Public Function Cell(ByVal id As Integer, ByVal name As String) As String
        Return UI(Function() Shape(id).Cells(name).Formula)
    End Function

    ''' <summary>Makes a new simulation through the New Simulation dialog.</summary>
    Public Sub NewSimulation(ByVal name As String, ByVal events As String(), ByVal queues As String(), ByVal ParamArray resources As String())
        Dim run = Begin("click New Simulation")
        Dim dlg = WaitFor("NewSimulation")
        UI(Sub()
               Find(Of TextBox)(dlg, "txtName").Text = name
               For Each e In events
                   Find(Of DataGridView)(dlg, "grdEvents").Rows.Add(e)
               Next
               For Each q In queues
                   Find(Of DataGridView)(dlg, "grdQueues").Rows.Add(q)
               Next
               For Each r In resources
                   Find(Of DataGridView)(dlg, "grdResources").Rows.Add(r, 2)
               Next
           End Sub)
        Click(dlg, "btnOk")
        Finish(run)
    End Sub

    ''' <summary>
    ''' A bank: customers arrive, are served by a teller (two units) or wait in a line, and leave.
    ''' Arrival and Departure plan each other, with a decision on both event pages.
    ''' </summary>
    Public Sub NewBank()
        NewSimulation("Bank", {"Arrival", "Departure"}, {"Line"}, "Teller")
        Run("page 2")
        Run("delete 3")
        Dim gap = Drop("Expert", "ASSIGN")
        SetCells(gap, "Prop.id", """Duration""", "Prop.arg1", "5", "Prop.arg4", """SimSeed""", "Prop.operator", """expo""")
        Dim at = Drop("Expert", "ASSIGN")
        SetCells(at, "Prop.id", """Duration""", "Prop.operator", """+""", "Prop.arg1", """SimTime""", "Prop.arg2", """Duration""")
        Dim plan = Drop("Event", "PLAN")
        SetCells(plan, "Prop.id", """Arrival""", "Prop.duration", """Duration""")
        Dim free = Drop("Resource", "RESOURCE FREE")
        SetCells(free, "Prop.id", """Teller""")
        Dim insert = Drop("Queue", "INSERT")
        SetCells(insert, "Prop.id", """Line""")
        Connect(1, gap, at, plan, free)
        Branch(free, insert, "F")
        Connect(insert, 2)
        Branch(free, Serve(), "T")
        Run("page 3")
        Run("delete 3")
        Dim release = Drop("Resource", "RELEASE")
        SetCells(release, "Prop.id", """Teller""")
        Dim empty = Drop("Queue", "QUEUE EMPTY")
        SetCells(empty, "Prop.id", """Line""")
        Dim remove = Drop("Queue", "REMOVE")
        SetCells(remove, "Prop.id", """Line""")
        Connect(1, release, empty)
        Branch(empty, 2, "T")
        Branch(empty, remove, "F")
        Connect(remove, Serve())
        Run("page 1")
    End Sub

    ''' <summary>Seizes the teller and plans the departure three time units on; gives the SEIZE.</summary>
    Private Function Serve() As Integer
        Dim seize = Drop("Resource", "SEIZE")
        SetCells(seize, "Prop.id", """Teller""")
        Dim at = Drop("Expert", "ASSIGN")
        SetCells(at, "Prop.id", """Duration""", "Prop.operator", """+""", "Prop.arg1", """SimTime""", "Prop.arg2", "3")
        Dim plan = Drop("Event", "PLAN")
        SetCells(plan, "Prop.id", """Departure""", "Prop.duration", """Duration""")
        Connect(seize, at, plan, 2)
        Return seize
    End Function

End Class

''' <summary>
''' The add-in's drawing rules (job 9), through the stand-in's events on the loaded add-in: each edit
''' is a typed command, and the test closes and reads the message boxes that the rules show.
''' </summary>
Public Class DrawingRulesTests
    Implements IDisposable

    Private ReadOnly s As New Session

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own Session and this
    ''' closes it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
    End Sub

    ''' <summary>Runs a command that shows a message box and gives the message.</summary>
    Private Function Answered(ByVal command As String) As String
        ' The command is started without waiting because the message box blocks it; Answer reads
        ' and closes the box, and only then can Finish wait for the command to end.
        Dim run = s.Begin(command)
        Dim message = s.Answer()
        s.Finish(run)
        Return message
    End Function

    Private Function Declaration(ByVal master As String, ByVal id As String) As Integer
        ' Only DECLARE GVAR is taken from the Expert stencil; every other master passed here comes
        ' from the Queue stencil.
        Dim shape = s.Drop(If(master = "DECLARE GVAR", "Expert", "Queue"), master)
        ' Cell formulas hold strings in quotes, so the ID is wrapped in double quotes.
        s.SetCells(shape, "Prop.id", """" & id & """")
        Return shape
    End Function

    <Fact>
    Public Sub StatementNeedsItsDeclaration()
        s.NewSimulation("Shop", {"Arrival"}, {})
        Dim before = s.Run("show")
        Assert.Equal("Before create an 'INSERT' shape you must have at least one 'DECLARE QUEUE'.", Answered("drop Queue INSERT"))
        ' Comparing the page listing before and after shows the refused drop leaves no shape
        ' behind.
        Assert.Equal(before, s.Run("show"))
        Declaration("DECLARE QUEUE", "Line")
        Dim insert = s.Drop("Queue", "INSERT")
        ' With one queue declared, a new INSERT has an empty ID, so its text ends after "Insert ",
        ' and its ID list already offers "Line".
        Assert.Equal("Insert ", s.Shape(insert).Text)
        Assert.Equal("""Line""", s.Cell(insert, "Prop.id.Format"))
        Assert.Equal("""SimTime""", s.Cell(insert, "Prop.priority"))
        ' The second priority offers the built-in variables in sorted order, separated by
        ' semicolons.
        Assert.Equal("""Duration;EventName;EventTime;SimLength;SimSeed;SimTime""", s.Cell(insert, "Prop.priority2.Format"))
    End Sub

    <Fact>
    Public Sub DeclarationsBelongOnTheFirstPage()
        s.NewSimulation("Shop", {"Arrival"}, {})
        s.Run("page 2")
        ' Queue declarations are refused outside the first page, while a variable declaration on
        ' page 2 is accepted below.
        Assert.Equal("The shape 'DECLARE QUEUE' must be on the very first page.", Answered("drop Queue DECLARE QUEUE"))
        Assert.DoesNotContain("DECLARE QUEUE", s.Run("show"))
        Dim local = Declaration("DECLARE GVAR", "Counter")
        Assert.Equal("Variable Counter", s.Shape(local).Text)
    End Sub

    <Fact>
    Public Sub IdIsCheckedWhenSet()
        s.NewSimulation("Shop", {"Arrival", "Departure"}, {"Line"})
        Dim variable = s.Drop("Expert", "DECLARE GVAR")
        ' A refused ID puts back the formula the cell had before, empty the first time and
        ' "Counter" the second.
        Assert.Equal("Please enter a valid name.", Answered(String.Format("set {0} Prop.id ""12""", variable)))
        Assert.Equal("""""", s.Cell(variable, "Prop.id"))
        s.SetCells(variable, "Prop.id", """Counter""")
        Assert.Equal("Please enter a valid name.", Answered(String.Format("set {0} Prop.id ""12""", variable)))
        Assert.Equal("""Counter""", s.Cell(variable, "Prop.id"))

        Dim queue = Declaration("DECLARE QUEUE", "Wait")
        ' IDs are compared without regard to case, so "line" clashes with the "Line" made by
        ' NewSimulation, and the message quotes the ID as typed.
        Assert.Equal("There is already a 'DECLARE QUEUE' with the ID 'line'. Please enter a different ID.", Answered(String.Format("set {0} Prop.id ""line""", queue)))
        Assert.Equal("""Wait""", s.Cell(queue, "Prop.id"))
        ' A change in case only is taken without a message and leaves "Wait" as it was.
        s.Run(String.Format("set {0} Prop.id ""WAIT""", queue))
        Assert.Equal("""Wait""", s.Cell(queue, "Prop.id"))
        Assert.Equal("Queue Wait", s.Shape(queue).Text)

        ' Variables clash with those of their own page and of the first page only.
        s.Run("page 2")
        Dim local = Declaration("DECLARE GVAR", "Local")
        ' SimTime is among the variables of the first page, so a variable on page 2 may not take
        ' its name.
        Assert.Equal("There is already a 'DECLARE GVAR' with the ID 'SimTime'. Please enter a different ID.", Answered(String.Format("set {0} Prop.id ""SimTime""", local)))
        Assert.Equal("""Local""", s.Cell(local, "Prop.id"))
        s.Run("page 3")
        ' Page 3 does not see page 2's variables, so the same ID is accepted there.
        Dim other = Declaration("DECLARE GVAR", "Local")
        Assert.Equal("""Local""", s.Cell(other, "Prop.id"))
    End Sub

    <Fact>
    Public Sub RenameFollowsEveryReference()
        s.NewSimulation("Shop", {"Arrival"}, {"Line"})
        s.Run("page 2")
        Dim insert = s.Drop("Queue", "INSERT")
        s.SetCells(insert, "Prop.id", """Line""")
        s.Run("page 1")
        ' Shape 2 on page 1 is the queue declaration that NewSimulation made for "Line"; renaming
        ' it rewrites the INSERT on page 2.
        s.Run("set 2 Prop.id ""Wait""")
        Assert.Equal("Queue Wait", s.Shape(2).Text)
        s.Run("page 2")
        Assert.Equal("""Wait""", s.Cell(insert, "Prop.id"))
        Assert.Equal("""Wait""", s.Cell(insert, "Prop.id.Format"))
        Assert.Equal("Insert Wait", s.Shape(insert).Text)
    End Sub

    <Fact>
    Public Sub ClearingOrDeletingBlanksReferences()
        s.NewSimulation("Shop", {"Arrival"}, {"Line", "Wait"})
        Dim insert = s.Drop("Queue", "INSERT")
        Dim remove = s.Drop("Queue", "REMOVE")
        s.SetCells(insert, "Prop.id", """Line""")
        s.SetCells(remove, "Prop.id", """Wait""")
        ' Clearing the declaration's ID blanks the INSERT's ID, and its list then offers only
        ' "Wait".
        s.Run("set 2 Prop.id """"")
        Assert.Equal("""""", s.Cell(insert, "Prop.id"))
        Assert.Equal("""Wait""", s.Cell(insert, "Prop.id.Format"))
        ' Deleting shape 3, the "Wait" declaration, blanks both the ID and the list of the REMOVE
        ' that used it.
        s.Run("delete 3")
        Assert.Equal("""""", s.Cell(remove, "Prop.id"))
        Assert.Equal("""""", s.Cell(remove, "Prop.id.Format"))
    End Sub

    <Fact>
    Public Sub StatementTextFollowsItsProperties()
        s.NewSimulation("Shop", {"Arrival"}, {}, "Teller")
        Dim assign = s.Drop("Expert", "ASSIGN")
        s.SetCells(assign, "Prop.id", """Duration""", "Prop.arg1", """SimTime""", "Prop.arg2", "3", "Prop.arg3", "9")
        ' Before an operator is set, the text shows only the first argument.
        Assert.Equal("Duration = SimTime", s.Shape(assign).Text)
        ' Each operator builds the text from the arguments it uses: "/" adds arg2, sqrt and pois
        ' use only arg1, and tria uses arg1 to arg3.
        For Each operation In {"/|Duration = SimTime / 3", "sqrt|Duration = sqrt(SimTime)", "pois|Duration = Pois(SimTime)", "tria|Duration = Tria(SimTime, 3, 9)"}
            Dim parts = operation.Split("|"c)
            If parts(0) = "pois" Then
                ' Pois with no seed variable warns and fills arg4 with SimSeed.
                Assert.Equal("You forgot to specify the seed variable, so SimSeed will be used.", Answered(String.Format("set {0} Prop.operator ""{1}""", assign, parts(0))))
                Assert.Equal("""SimSeed""", s.Cell(assign, "Prop.arg4"))
            Else
                s.Run(String.Format("set {0} Prop.operator ""{1}""", assign, parts(0)))
            End If
            Assert.Equal(parts(1), s.Shape(assign).Text)
        Next
        Dim seize = s.Drop("Resource", "SEIZE")
        s.SetCells(seize, "Prop.id", """Teller""", "Prop.duration", "4")
        Assert.Equal("Seize Teller Until 4", s.Shape(seize).Text)
    End Sub

    <Fact>
    Public Sub ConnectorOnADeclarationWarns()
        s.NewSimulation("Shop", {"Arrival"}, {"Line"})
        ' The connection is kept (see the listing below) and only a warning is shown.
        Assert.Equal("The shape 'DECLARE QUEUE' can't have connectors. Please delete the connection.", Answered("connect 10 2"))
        Assert.Contains("10 -> 2", s.Run("show"))
    End Sub

    <Fact>
    Public Sub PlainDrawingHasNoRules()
        s.NewSimulation("Shop", {"Arrival"}, {})
        ' In a plain new drawing none of the rules run: no text is built, no ID list is filled and
        ' the ID "12" passes without a message.
        s.UI(Function() s.Visio.Documents.Add(""))
        Dim insert = s.Drop("Queue", "INSERT")
        s.SetCells(s.Drop("Queue", "DECLARE QUEUE"), "Prop.id", """12""")
        Assert.Equal("", s.Shape(insert).Text)
        Assert.Equal("", s.Cell(insert, "Prop.id.Format"))
    End Sub

    <Fact>
    Public Sub OpenedSimulationKeepsItsRules()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".vsd")
        Using maker As New Session
            maker.NewSimulation("Shop", {"Arrival"}, {"Line"})
            maker.Run("save " & path)
        End Using
        ' A New Simulation cancelled first changes nothing.
        Dim cancelled = s.Begin("click New Simulation")
        s.Click(s.WaitFor("NewSimulation"), "btnClose")
        s.Finish(cancelled)
        s.Run("open " & path)
        ' The stencil is opened from the application's folder so that its masters can be dropped
        ' in the opened drawing.
        s.Run("open " & IO.Path.Combine(Session.AppDir, "stc", "Queue.vss"))
        Dim insert = s.Drop("Queue", "INSERT")
        ' The reopened drawing still has its rules: the INSERT lists "Line", and a second "Line"
        ' declaration is refused.
        Assert.Equal("""Line""", s.Cell(insert, "Prop.id.Format"))
        Dim queue = s.Drop("Queue", "DECLARE QUEUE")
        Assert.Equal("There is already a 'DECLARE QUEUE' with the ID 'Line'. Please enter a different ID.", Answered(String.Format("set {0} Prop.id ""Line""", queue)))
    End Sub
End Class

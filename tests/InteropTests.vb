Imports System.Threading.Tasks
Imports VBSHelperLibrary
Imports VBSInterop

''' <summary>
''' Drawing checks, code and script runs (jobs 10 and 11) through DocumentProcessor, on drawings made
''' in the stand-in.
''' </summary>
Public Class InteropTests

    Private Shared Function ScriptErrors(ByVal processor As DocumentProcessor) As String()
        ' Each DebugList entry becomes one "kind|name|page" string, with the kind "Error" when
        ' IsError is set and "Warning" otherwise. A whole run of script failures can then be
        ' compared, in order, with a single Assert.Equal.
        Return processor.DebugList.Cast(Of DebugError).Select(Function(e) String.Format("{0}|{1}|{2}", If(e.IsError, "Error", "Warning"), e.Name, e.Page)).ToArray
    End Function

    ''' <summary>
    ''' The two drawings are made through the loaded add-in. For each one the compiled text must
    ''' hold the expected statements and must also compile as VB with no errors.
    ''' </summary>
    <Fact>
    Public Sub DrawingsOfTheAddInCompileToWorkingCode()
        ' Leaving the Using calls Session.Dispose, which quits the host, so this test has its own
        ' host for both compiles.
        Using s As New Session
            s.NewSimulation("Shop", {"Arrival"}, {})
            Dim processor As New DocumentProcessor
            ' Compile goes through s.UI so that it reads the Visio document on the host's thread.
            ' The same processor compiles the bank drawing later, and its DebugList is checked
            ' again after that compile.
            Dim first = s.UI(Function() processor.Compile(s.Visio.ActiveDocument))
            Assert.Equal(0, processor.DebugList.Count)
            ' The event named in NewSimulation's list is scheduled at time 0 in the generated
            ' text.
            Assert.Contains("Simulation.FutureEvents.Insert(""Arrival"", 0)", first.Text)
            ' CompileScript builds the generated text as VB. Zero errors shows the composed module
            ' is valid code, not only text that holds the right lines.
            Assert.Equal(0, Scripting.CompileScript(first.Text, Scripting.LanguagesEnum.VB).Errors.Count)

            s.NewBank()
            Dim bank = s.UI(Function() processor.Compile(s.Visio.ActiveDocument))
            Assert.Equal(0, processor.DebugList.Count)
            ' Each expected line is searched for as a substring of the whole text. Indentation and
            ' the order of the lines are not checked here.
            For Each line In {"Do While EventTime <= SimLength", "If Simulation.Resources.Size(""Teller"") < Max_Teller Then",
                              "If Not Simulation.Queues.Size(""Line"") = 0 Then", "Simulation.Queues.Remove(""Line"", SimTime)",
                              "Simulation.Resources.Remove(""Teller"", SimTime)", "Simulation.FutureEvents.Insert(""Departure"", Duration)"}
                Assert.Contains(line, bank.Text)
            Next
            Assert.Equal(0, Scripting.CompileScript(bank.Text, Scripting.LanguagesEnum.VB).Errors.Count)
        End Using
    End Sub

    ''' <summary>
    ''' A working script proves it ran by writing to a temp file. The failing scripts and files that
    ''' follow are each expected to add one entry to the DebugList, and the entries are checked in
    ''' order at the end.
    ''' </summary>
    <Fact>
    Public Sub ScriptsRunOrSayWhyNot()
        ' Building a Sketch writes the add-in folder as AppDir under the add-in's registry key
        ' before any script runs.
        Dim s As New Sketch("Main")
        ' GetTempFileName creates an empty file, so reading "True" back shows the script itself
        ' wrote it.
        Dim ran = IO.Path.GetTempFileName()
        Dim processor As New DocumentProcessor
        ' In the format, {0} is vbLf, giving one statement per line, and {1} places the temp path
        ' inside a string literal. The queue is created as "Line" and looked up as "line", so the
        ' expected "True" shows that Exists ignores case.
        processor.ExecuteScript(String.Format("Imports BSFLibrary{0}Module Module1{0}Sub Main(){0}Dim sim As New BSFSimulation(){0}sim.Queues.Initialize(""Line""){0}IO.File.WriteAllText(""{1}"", sim.Queues.Exists(""line"").ToString){0}End Sub{0}End Module", vbLf, ran))
        Assert.Empty(processor.DebugList)
        Assert.Equal("True", IO.File.ReadAllText(ran))

        ' After the "|" signs become line breaks, the four scripts are an undeclared call, a
        ' module with another name, a module without Sub Main, and a Main that throws.
        For Each script In {"Module Module1|Sub Main()|Call Missing()|End Sub|End Module", "Module Other|Sub Main()|End Sub|End Module",
                            "Module Module1|Sub Start()|End Sub|End Module", "Module Module1|Sub Main()|Throw New Exception(""boom"")|End Sub|End Module"}
            ' A failing script is recorded in the DebugList rather than thrown, so the loop
            ' reaches all four scripts and their entries keep this order.
            processor.ExecuteScript(script.Replace("|", vbLf))
        Next
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "Module Module1" & vbLf & "Sub Main()" & vbLf & "Throw New Exception(""from a file"")" & vbLf & "End Sub" & vbLf & "End Module")
        ' OpenScript reads the file and runs it, and the exception thrown inside it is reported
        ' the same way as one from ExecuteScript.
        processor.OpenScript(file)
        ' A path that does not exist yields a "Could not find the file" entry that carries the
        ' full path.
        processor.OpenScript(file & ".missing")
        Assert.Equal({"Error|'Missing' is not declared. It may be inaccessible due to its protection level.|Script line: 3",
                      "Error|The script must be a module with the name 'Simulation'.|Script",
                      "Error|Could not locate the 'Main()' procedure in the script.|Script",
                      "Error|boom|Script", "Error|from a file|Script",
                      String.Format("Error|Could not find the file '{0}.missing'|Script", file)}, ScriptErrors(processor))
    End Sub

    ''' <summary>
    ''' Each block starts from a fresh Sketch.Simulation, which has no errors of its own, and
    ''' changes it in one way. The whole error list is compared, so the order of the messages is
    ''' checked too.
    ''' </summary>
    <Fact>
    Public Sub PageRulesOfTheAnalyser()
        Assert.Empty(Sketch.Simulation().Errors)
        ' A document with a single page breaks the page-count rule.
        Assert.Contains("The document must have two or more pages.", New Sketch("Main").Errors)

        Dim s = Sketch.Simulation()
        ' Removing page E's EVENT yields four errors in this order: no start point, no main shape,
        ' an unconnected RETURN, and the RETURN count rule.
        s.Shape(2, "EVENT").Delete()
        Assert.Equal({"The page must have a start point.", "There is no main type shape in the 'E' page.",
                      "The 'RETURN' shapes must be connected to other shapes.", "The page must have one shape of type 'RETURN'."}, s.Errors)

        s = Sketch.Simulation()
        ' The extra MAIN to RETURN pair gives page E a second start and a second RETURN. The EVENT
        ' added next, with id E, is a second main shape and has no connections.
        s.Link("Arrow", s.Add(2, "MAIN"), s.Add(2, "RETURN"))
        s.Add(2, "EVENT", "id=E")
        Assert.Equal({"The page must have a unique start point.", "The main type shapes can't be disconnected from other shapes.",
                      "There is more than one main shape in the 'E' page.", "The 'EVENT' shapes must be connected to other shapes.",
                      "The page must have only one shape of type 'RETURN'."}, s.Errors)

        s = Sketch.Simulation()
        Dim start = s.Shape(2, "EVENT")
        ' Linking MAIN into the EVENT makes MAIN the first shape of page E, and the rule names
        ' both the expected type and the one found.
        s.Link("Arrow", s.Add(2, "MAIN"), start)
        Assert.Contains("The first shape in the page must be of the 'EVENT' type instead of 'MAIN'.", s.Errors)

        s = Sketch.Simulation()
        s.Add(2, "DECLARE QUEUE", "id=Line")
        s.Add(2, "PLAN", "id=E", "duration=1")
        Dim identify = s.Add(2, "IDENTIFY", "id=EventName", "time=EventTime")
        ' Deleting page E's only arrow frees EVENT and RETURN so the next line can route them
        ' through IDENTIFY.
        s.Shape(2, "Arrow").Delete()
        s.Link("Arrow", s.Shape(2, "EVENT"), identify, s.Shape(2, "RETURN"))
        ' The DECLARE RESOURCE linked before MAIN becomes page 1's first shape and is connected,
        ' which breaks two rules at once. The DECLARE QUEUE, IDENTIFY and unlinked PLAN on page E
        ' add the other three messages.
        s.Link("Arrow", s.Add(1, "DECLARE RESOURCE", "id=Teller", "units=1"), s.Shape(1, "MAIN"))
        Assert.Equal({"The first shape in the page must be of the 'MAIN' type instead of 'DECLARE RESOURCE'.",
                      "The 'DECLARE RESOURCE' shapes must be disconnected from other shapes.",
                      "The 'DECLARE QUEUE' shapes must be placed in the first page.",
                      "Specific motor type shapes ('EXECUTE, IDENTIFY, REPORT') are only permitted on the first page.",
                      "The 'PLAN' shapes must be connected to other shapes."}, s.Errors)

        ' A GUID file name keeps this stencil file apart from those of other runs.
        Dim other = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".vss")
        IO.File.WriteAllText(other, "Rectangle" & vbLf)
        s = Sketch.Simulation()
        ' Sketch.Add searches the masters of every open stencil document, so once this file is
        ' open a master named Rectangle can be dropped like a BSF one.
        s.App.Documents.OpenEx(other, 4)
        s.Add(2, "Rectangle")
        ' The foreign-stencil rule is reported as a warning, and Errors() reads only
        ' DebugList.Errors, so a direct Compile is used to read Warnings instead.
        Assert.Contains("The 'Rectangle' shapes  don't belong to the BSF stencils.", s.Compile().DebugList.Warnings.Cast(Of DebugError).Select(Function(e) e.Name))
    End Sub

    <Fact>
    Public Sub DecisionRulesOfTheAnalyser()
        ' The function builds page E as EVENT to DECIDE and links one DECIDE outlet per entry of
        ' arrows. Only messages mentioning "decision" are returned, so rules for other shapes do
        ' not disturb the comparisons.
        Dim decision = Function(arrows As String()) As String()
                           Dim s = Sketch.Simulation()
                           Dim decide = s.Add(2, "DECIDE", "arg1=1", "comparer==", "arg2=1")
                           Dim back = s.Shape(2, "RETURN")
                           s.Shape(2, "Arrow").Delete()
                           s.Link("Arrow", s.Shape(2, "EVENT"), decide)
                           Dim targets = {s.Add(2, "EXECUTE"), s.Add(2, "REPORT")}
                           For i As Integer = 0 To arrows.Length - 1
                               ' An entry ending in "same" goes straight to RETURN. Otherwise
                               ' entry i goes to targets(i), so {"Arrow (T)", "Arrow (F)"} sends
                               ' True to EXECUTE and False to REPORT, each then linked on to
                               ' RETURN.
                               Dim target = If(arrows(i).EndsWith("same"), back, targets(i))
                               ' Removing " same" leaves the connector master's name, so "Arrow
                               ' (T) same" is dropped as "Arrow (T)".
                               s.Link(arrows(i).Replace(" same", ""), decide, target)
                               If target IsNot back Then s.Link("Arrow", target, back)
                           Next
                           Return s.Errors.Where(Function(e) e.Contains("decision")).ToArray
                       End Function
        Assert.Empty(decision({"Arrow (T)", "Arrow (F)"}))
        ' A single False outlet breaks both the count rule ("1") and the distinct-connector rule.
        Assert.Equal({"The decision shapes must have two connection points instead of 1.", "In the decision shapes you must use distinct connectores."}, decision({"Arrow (F)"}))
        ' A plain Arrow used as a decision outlet breaks the appropriate-connector rule.
        Assert.Equal({"In the decision shapes you must use the appropriate connectores."}, decision({"Arrow (T)", "Arrow"}))
        Assert.Equal({"In the decision shapes you must use distinct connectores."}, decision({"Arrow (T)", "Arrow (T)"}))
        ' Both outlets reaching RETURN breaks only the distinct-shapes rule.
        Assert.Equal({"In the decision shapes you must connect distinct shapes, avoiding infinite loop conditions."}, decision({"Arrow (T) same", "Arrow (F) same"}))

        ' Each decision shape is checked on its own: one with a single outcome leads to one whose two
        ' outcomes reach the same shape.
        Dim chain = Sketch.Simulation()
        Dim first = chain.Add(2, "DECIDE", "arg1=1", "comparer==", "arg2=1")
        Dim second = chain.Add(2, "DECIDE", "arg1=1", "comparer==", "arg2=1")
        chain.Shape(2, "Arrow").Delete()
        chain.Link("Arrow", chain.Shape(2, "EVENT"), first)
        ' Link glues its shapes in a chain, so this one call joins first to second and second to
        ' RETURN, both with True connectors.
        chain.Link("Arrow (T)", first, second, chain.Shape(2, "RETURN"))
        chain.Link("Arrow (F)", second, chain.Shape(2, "RETURN"))
        Assert.Equal({"The decision shapes must have two connection points instead of 1.",
                      "In the decision shapes you must connect distinct shapes, avoiding infinite loop conditions."}, chain.Errors.Where(Function(e) e.Contains("decision")).ToArray)
    End Sub

    <Fact>
    Public Sub ComposerChecksEveryDeclaration()
        Dim s = Sketch.Simulation()
        ' Each declaration kind gets one shape with no id and one that repeats an existing id.
        ' SimTime is already declared by Simulation(), and "line" and "desk" repeat "Line" and
        ' "Desk" with different case.
        s.Add(1, "DECLARE GVAR")
        s.Add(1, "DECLARE GVAR", "id=SimTime")
        s.Add(1, "DECLARE QUEUE")
        s.Add(1, "DECLARE QUEUE", "id=Line")
        s.Add(1, "DECLARE QUEUE", "id=line")
        s.Add(1, "DECLARE RESOURCE", "units=1")
        s.Add(1, "DECLARE RESOURCE", "id=Teller", "units=0")
        s.Add(1, "DECLARE RESOURCE", "id=Desk", "units=2")
        s.Add(1, "DECLARE RESOURCE", "id=desk", "units=2")
        s.Add(1, "DECLARE EVENT")
        s.Add(1, "DECLARE EVENT", "id=E")
        Assert.Equal({"You must specify a valid VariableId in the 'DECLARE GVAR.23' shape.",
                      "In the 'DECLARE GVAR.24' shape you are specifying a 'SimTime' VariableId that already exists in the variables list.",
                      "You must specify a valid QueueID in the 'DECLARE QUEUE' shape.",
                      "In the 'DECLARE QUEUE.27' shape you are specifying a 'line' QueueId that already exists in the queues list.",
                      "You must specify a valid ResourceId in the 'DECLARE RESOURCE' shape.",
                      "The Units in the 'DECLARE RESOURCE.29' shape must be a value greater than one.",
                      "In the 'DECLARE RESOURCE.31' shape you are specifying a 'desk' ResourceId that already exists in the resources list.",
                      "You must specify the EventId in the 'DECLARE EVENT.32' shape.",
                      "In the 'DECLARE EVENT.33' shape you are specifying a 'E' EventId that already exists in the event list."}, s.Errors)
        ' Code is still written despite the errors, and the valid resource Desk with units=2
        ' becomes the constant "Max_Desk = 2".
        Assert.Contains("Max_Desk = 2", s.Code)

        ' An event whose id is not a procedure name as it stands gets one procedure, and a local
        ' variable may hold a value past the range of an Integer.
        s = Sketch.Simulation()
        ' Renaming the id in the declaration, the PLAN and page E's EVENT keeps all three in
        ' agreement, so no "doesn't exist" errors appear even though the id contains a space.
        For Each shape In {s.Shape(1, "DECLARE EVENT"), s.Shape(1, "PLAN"), s.Shape(2, "EVENT")}
            ' The id is set as a quoted literal, the same way Sketch.Add sets properties.
            shape.Cells("Prop.id").Formula = """Walk In"""
        Next
        s.Add(2, "DECLARE GVAR", "id=Big", "value=3000000000.0")
        Assert.Empty(s.Errors)
        ' The generated text is split on vbLf and trimmed, and exactly one "Sub Walk_In()" must
        ' appear. The space becomes an underscore and the procedure is written only once.
        Assert.Equal(1, s.Code.Split({vbLf}, StringSplitOptions.None).Count(Function(line) line.Trim = "Sub Walk_In()"))
        ' 3000000000 is above Integer.MaxValue (2147483647), so the variable is declared As Double
        ' and written without the ".0".
        Assert.Contains("Dim Big As Double = 3000000000", s.Code)
        Assert.Equal(0, Scripting.CompileScript(s.Code, Scripting.LanguagesEnum.VB).Errors.Count)
    End Sub

    <Fact>
    Public Sub ComposerChecksEveryStatement()
        Dim s = Sketch.Simulation()
        s.Add(1, "DECLARE QUEUE", "id=Line")
        s.Add(1, "DECLARE RESOURCE", "id=Teller", "units=1")
        s.Shape(2, "Arrow").Delete()
        ' All statements sit on one straight path from EVENT to RETURN, each with one bad
        ' argument. After the three decision messages, the expected errors follow the order of the
        ' chain.
        s.Link("Arrow", s.Shape(2, "EVENT"),
               s.Add(2, "ASSIGN", "id=Nope", "operator=+", "arg1=1", "arg2=x"),
               s.Add(2, "ASSIGN", "id=SimTime", "operator=/", "arg1=SimTime", "arg2=0"),
               s.Add(2, "ASSIGN", "id=SimTime", "operator=norm", "arg1=1", "arg2=2", "arg4=3"),
               s.Add(2, "INSERT", "id=Wait", "priority=1", "priority2=1"),
               s.Add(2, "INSERT", "id=Line", "priority=p", "priority2=1"),
               s.Add(2, "REMOVE"),
               s.Add(2, "SEIZE", "id=Teller", "duration=d"),
               s.Add(2, "RELEASE", "id=Desk"),
               s.Add(2, "PLAN", "id=F", "duration=-1"),
               s.Add(2, "DECIDE", "arg1=""a""", "comparer==", "arg2=b"),
               s.Add(2, "ASSIGN", "id=SimTime", "operator=mod", "arg1=1"),
               s.Shape(2, "RETURN"))
        ' The DECIDE in a straight line also breaks the decision rules.
        Assert.Equal({"The decision shapes must have two connection points instead of 1.",
                      "In the decision shapes you must use the appropriate connectores.",
                      "In the decision shapes you must use distinct connectores.",
                      "In the 'ASSIGN' shape you are specifying a 'Nope' VariableId that doesn't exists in the variables list.",
                      "You must specify an integer value or a valid VariableId in the 'ASSIGN' shape for the Argument2.",
                      "In the 'ASSIGN.5' shape you are trying to divide a value by zero.",
                      "The Seed argument must be a variable name.",
                      "You must specify an integer value or a valid VariableId in the 'ASSIGN.6' shape for the Seed.",
                      "In the 'INSERT' shape you are specifying a 'Wait' QueueId that doesn't exists in the queues list.",
                      "You must specify an integer value or a valid VariableId in the 'INSERT.8' shape for the Priority1.",
                      "You must specify a valid QueueID in the 'REMOVE' shape.",
                      "You must specify an integer value or a valid VariableId in the 'SEIZE' shape for the Priority.",
                      "In the 'RELEASE' shape you are specifying a 'Desk' ResourceId that doesn't exists in the resources list.",
                      "In the 'PLAN' shape you are trying to plan an event ('F') that doesn't exist in the event list.",
                      "You must specify an integer value or a valid VariableId in the 'PLAN' shape for the duration.",
                      "You must specify an integer value or a valid VariableId in the 'DECIDE' shape for the Argument2.",
                      "You must specify a valid operator in the 'ASSIGN.14' shape."}, s.Errors)
        ' The division by zero is reported but still written.
        Assert.Contains("SimTime = SimTime / 0", s.Code)

        s = Sketch.Simulation()
        ' Page E's EVENT now names F, which is not declared, and that event rule is the only
        ' error.
        s.Shape(2, "EVENT").Cells("Prop.id").Formula = """F"""
        Assert.Equal({"In the 'EVENT' shape you are trying to model an event ('F') that doesn't exist in the event list."}, s.Errors)
        ' A page E that has no shapes gives a warning about its start rather than an error.
        Assert.Contains("The page don't have a legal start or is empty.", New Sketch("Main", "E").Compile().DebugList.Warnings.Cast(Of DebugError).Select(Function(e) e.Name))
    End Sub

    <Fact>
    Public Sub ConditionsAreWrittenNormalOrCompact()
        ' On page E: DECIDE; True: SEIZE, then RELEASE; False: RELEASE, the same shape.
        Dim s = Sketch.Simulation()
        s.Add(1, "DECLARE RESOURCE", "id=Teller", "units=1")
        Dim decide = s.Add(2, "DECIDE", "arg1=SimTime", "comparer=>", "arg2=1")
        Dim release = s.Add(2, "RELEASE", "id=Teller")
        s.Shape(2, "Arrow").Delete()
        s.Link("Arrow", s.Shape(2, "EVENT"), decide)
        s.Link("Arrow (T)", decide, s.Add(2, "SEIZE", "id=Teller", "duration=1"), release, s.Shape(2, "RETURN"))
        s.Link("Arrow (F)", decide, release)
        ' The default compile writes the shared RELEASE into both branches.
        s.Compile()
        Assert.Contains(Lines("        If SimTime > 1 Then", "            Simulation.Resources.Insert(""Teller"", 1, SimTime)",
                              "            Simulation.Resources.Remove(""Teller"", SimTime)", "        Else",
                              "            Simulation.Resources.Remove(""Teller"", SimTime)", "        End If"), Lines(s.Code))
        ' In compact mode the RELEASE both sides reach is written once after End If, and the Else
        ' that would only repeat it is dropped.
        s.Compile(compact:=True)
        Assert.Contains(Lines("        If SimTime > 1 Then", "            Simulation.Resources.Insert(""Teller"", 1, SimTime)",
                              "        End If", "", "        Simulation.Resources.Remove(""Teller"", SimTime)"), Lines(s.Code))
        ' Compact mode keeps the main page's loop on EventTime and SimLength.
        Assert.Contains(Lines("        Do While EventTime <= SimLength", "            SimTime = EventTime"), Lines(s.Code))

        ' Branches that end differently keep If and Else, and no window stops the compile.
        Dim apart = Sketch.Simulation()
        apart.Add(1, "DECLARE RESOURCE", "id=Teller", "units=1")
        Dim choice = apart.Add(2, "DECIDE", "arg1=SimTime", "comparer=>", "arg2=1")
        apart.Shape(2, "Arrow").Delete()
        apart.Link("Arrow", apart.Shape(2, "EVENT"), choice)
        apart.Link("Arrow (T)", choice, apart.Add(2, "SEIZE", "id=Teller", "duration=1"), apart.Shape(2, "RETURN"))
        apart.Link("Arrow (F)", choice, apart.Add(2, "RELEASE", "id=Teller"), apart.Shape(2, "RETURN"))
        ' Wait returns False after 20000 ms, so a compile that never returns fails this assertion
        ' instead of stalling the run.
        Assert.True(Task.Run(Sub() apart.Compile(compact:=True)).Wait(20000))
        Assert.Contains(Lines("        If SimTime > 1 Then", "            Simulation.Resources.Insert(""Teller"", 1, SimTime)", "        Else",
                              "            Simulation.Resources.Remove(""Teller"", SimTime)", "        End If"), Lines(apart.Code))
    End Sub

    ''' <summary>
    ''' The parts are joined with vbLf, then CRLF and any lone CR are turned into vbLf. CRLF is
    ''' replaced first, or it would become two line breaks. Assert.Contains on two such strings then
    ''' checks a contiguous block of lines whatever endings the composer writes.
    ''' </summary>
    Private Shared Function Lines(ByVal ParamArray text As String()) As String
        Return String.Join(vbLf, text).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
    End Function

    <Fact>
    Public Sub WayListFollowsDecisionsAndLoops()
        Dim s = Sketch.Simulation()
        Dim decides = {"DECIDE", "QUEUE EMPTY", "RESOURCE FREE"}
        ' GetWayList walks page 1 from MAIN, treating the three listed masters as decisions and
        ' "ARROW (T)" as the True connector. Plain shapes come back as NormalWay items and
        ' decisions as DecideWay items.
        Dim main = New ShapeContainer(s.Doc, 1).Connections.GetWayList("MAIN", decides, "ARROW (T)")
        ' NormalWay items print their NameU and every other item prints "way", so index 5 is the
        ' DecideWay cast on the next line.
        Dim names = Function(list As WayList) String.Join(",", list.Select(Function(w) If(TypeOf w Is NormalWay, DirectCast(w, NormalWay).Shape.NameU, "way")))
        Assert.Equal("MAIN,PLAN,IDENTIFY,DECIDE,DECIDE,way", names(main))
        Dim loopWay = DirectCast(main(5), DecideWay)
        ' The True side runs through ASSIGN and EXECUTE back to IDENTIFY, so the loop is on the
        ' True side. GetLoopBody(True) gives REPORT,RETURN here, the False side's shapes.
        Assert.Equal(DecideWay.LoopSideEnum.LoopOnTrueSide, loopWay.LoopSide)
        Assert.Equal("ASSIGN,EXECUTE,IDENTIFY", names(loopWay.GetLoopBody()))
        Assert.Equal("REPORT,RETURN", names(loopWay.GetLoopBody(True)))

        s.Shape(2, "Arrow").Delete()
        Dim decide = s.Add(2, "QUEUE EMPTY", "id=Line")
        s.Link("Arrow", s.Shape(2, "EVENT"), decide)
        s.Link("Arrow (F)", decide, s.Add(2, "REMOVE", "id=Line"), s.Shape(2, "RETURN"))
        s.Link("Arrow (T)", decide, s.Shape(2, "RETURN"))
        ' Neither outlet of the QUEUE EMPTY decision leads back to it, so it is an If with each
        ' side ending at RETURN.
        Dim page = New ShapeContainer(s.Doc, 2).Connections.GetWayList("EVENT", decides, "ARROW (T)")
        Dim branch = DirectCast(page(page.Count - 1), DecideWay)
        Assert.False(branch.IsLoop)
        Assert.Equal("RETURN", names(branch.TrueSide))
        Assert.Equal("REMOVE,RETURN", names(branch.FalseSide))

        ' Loops with no decision in them end the walks where they close.
        Dim remove = s.Shape(2, "REMOVE")
        ' REMOVE to a new ASSIGN and back to REMOVE forms a cycle on the False side with no
        ' decision in it.
        s.Link("Arrow", remove, s.Add(2, "ASSIGN"), remove)
        Dim straight As New Sketch("Main")
        Dim assign = straight.Add(1, "ASSIGN")
        ' On the straight page, EVENT, ASSIGN and REMOVE form a path that loops back to ASSIGN
        ' with no decision at all.
        straight.Link("Arrow", straight.Add(1, "EVENT"), assign, straight.Add(1, "REMOVE"), assign)
        ' The walks run in a task waited on for 10000 ms, so a walk that kept following a cycle
        ' fails the test instead of hanging it. Each expected list ends at the first shape already
        ' listed.
        Dim walks = Task.Run(Sub()
                                 Dim connections = New ShapeContainer(s.Doc, 2).Connections
                                 page = connections.GetWayList("EVENT", decides, "ARROW (T)")
                                 Assert.Equal("REMOVE,ASSIGN", names(DirectCast(page(page.Count - 1), DecideWay).FalseSide))
                                 ' Filtering from REMOVE toward RETURN gives only the cycle's two
                                 ' shapes.
                                 Assert.Equal({"REMOVE", "ASSIGN"}, connections.Filter(remove, s.Shape(2, "RETURN")).Select(Function(x) x.NameU))
                                 Assert.Equal("EVENT,ASSIGN,REMOVE", names(New ShapeContainer(straight.Doc, 1).Connections.GetWayList("EVENT", decides, "ARROW (T)")))
                             End Sub)
        Assert.True(walks.Wait(10000))
    End Sub

    <Fact>
    Public Sub NestedDecisionsMakeNestedBlocks()
        ' On page E a loop on SimTime < 5 runs A, then a decision on EventTime < SimTime. Its True side
        ' runs B and goes back to itself (a loop in the loop) or to the outer decision (an If in the
        ' loop); its False side runs C and goes back to the outer decision.
        Dim code = Function(innerLoop As Boolean) As String
                       Dim s = Sketch.Simulation()
                       s.Shape(2, "Arrow").Delete()
                       Dim outer = s.Add(2, "DECIDE", "arg1=SimTime", "comparer=<", "arg2=5")
                       Dim inner = s.Add(2, "DECIDE", "arg1=EventTime", "comparer=<", "arg2=SimTime")
                       s.Link("Arrow", s.Shape(2, "EVENT"), outer)
                       s.Link("Arrow (F)", outer, s.Shape(2, "RETURN"))
                       s.Link("Arrow (T)", outer, s.Add(2, "ASSIGN", "id=SimTime", "operator=+", "arg1=SimTime", "arg2=1"), inner)
                       ' innerLoop sets where the inner True side goes: back to inner gives a
                       ' nested Do While, and back to outer gives an If inside the outer loop.
                       s.Link("Arrow (T)", inner, s.Add(2, "ASSIGN", "id=EventTime", "operator=+", "arg1=EventTime", "arg2=1"), If(innerLoop, inner, outer))
                       s.Link("Arrow (F)", inner, s.Add(2, "ASSIGN", "id=SimTime", "operator=assign", "arg1=EventTime"), outer)
                       ' Each variant must pass the analyser with no errors and also compile as
                       ' VB.
                       Assert.Empty(s.Errors)
                       Assert.Equal(0, Scripting.CompileScript(s.Code, Scripting.LanguagesEnum.VB).Errors.Count)
                       Return Lines(s.Code)
                   End Function
        ' With a nested loop, the inner False side's assignment follows the inner Loop. With an
        ' If, that assignment moves into the Else branch.
        Assert.Contains(Lines("        Do While SimTime < 5", "            SimTime = SimTime + 1", "", "            Do While EventTime < SimTime",
                              "                EventTime = EventTime + 1", "            Loop", "", "            SimTime = EventTime", "        Loop"), code(True))
        Assert.Contains(Lines("        Do While SimTime < 5", "            SimTime = SimTime + 1", "", "            If EventTime < SimTime Then",
                              "                EventTime = EventTime + 1", "            Else", "                SimTime = EventTime", "            End If", "", "        Loop"), code(False))
    End Sub

    <Fact>
    Public Sub NormalizerIndentsEveryBlock()
        ' The input has no indentation at all.
        Dim text = String.Join(vbLf, "Sub Count()", "For i = 1 To 2", "If i = 1 Then n = 0", "Do", "n = n + i", "Loop Until n > 3", "Next i", "n = 1", "End Sub")
        ' Each open block (Sub, For, Do) indents its body four spaces and gets blank lines around
        ' it. The one-line "If ... Then n = 0" opens no block, so the Do after it stays at the For
        ' body's depth.
        Assert.Equal(Lines("Sub Count()", "", "    For i = 1 To 2", "        If i = 1 Then n = 0", "", "        Do", "            n = n + i", "        Loop Until n > 3", "",
                           "    Next i", "", "    n = 1", "End Sub"), Lines(New VBCodeNormalizer(text).NormalizedText))
    End Sub

    <Fact>
    Public Sub NamesOfVariables()
        ' A leading digit is accepted when letters follow, as in "1abc", and "_x" and "_1" pass.
        For Each name In {"x", "_x", "_1", "Queue1", "1abc"}
            Assert.True(GlobalCode.NameIsValid(name), name)
        Next
        ' Nothing and the empty string give False rather than an exception. A lone "_", and "12"
        ' and "1.5", which hold no letters, are rejected.
        For Each name In {Nothing, "", "_", "12", "1.5"}
            Assert.False(GlobalCode.NameIsValid(name), name)
        Next
    End Sub
End Class

Imports System.Threading.Tasks

''' <summary>The add-in's menu jobs (1 to 8), each through its button on the loaded add-in.</summary>
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a fresh instance of this class for each Fact and disposes it afterwards, so
    ''' every test gets its own Session and none sees another test's documents or windows.
    ''' </summary>
    Private ReadOnly s As New Session

    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
    End Sub

    ''' <summary>
    ''' Each call makes its own folder under the temp directory, named vbs- plus a GUID of 32 hex
    ''' digits without hyphens, so paths from different tests never collide; only the folder is
    ''' created, not the file at the returned path.
    ''' </summary>
    Private Shared Function TempPath(ByVal name As String) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath, "vbs-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return IO.Path.Combine(folder, name)
    End Function

    ''' <summary>Opens the Compile window on the active drawing and gives it with the message it shows.</summary>
    Private Function GenerateCode(ByRef message As String) As Form
        ' Answer takes the message the click shows before Finish is called on the run, and only
        ' then is the Compile window looked up, so the caller gets both.
        Dim run = s.Begin("click Generate Simulation Code")
        message = s.Answer()
        s.Finish(run)
        Return s.WaitFor("Compile")
    End Function

    <Fact>
    Public Sub MenuHasTheVbsButtons()
        Dim menu = s.Run("menu")
        ' Ampersands mark the access keys and submenu items are indented four spaces; CRLF is
        ' turned into LF first so the expected text holds whatever line ending the menu dump uses.
        Assert.Contains("V&BS" & vbLf & "    &New Simulation" & vbLf & "    &Open With Stencils" & vbLf &
                        "    &Generate Simulation Code" & vbLf & "    &About Visio Basic for Simulations", menu.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub NewSimulationMakesTheDrawing()
        s.NewSimulation("Bank", {"Arrival", "Departure"}, {"Line"}, "Teller")
        Dim docs = s.Run("docs")
        Assert.Contains("* Drawing1 [drawing] VBSSimulation", docs)
        For Each stencil In {"Main", "Event", "Queue", "Resource", "Expert", "Links"}
            Assert.Contains(stencil & ".vss [stencil]", docs)
        Next
        ' Pages follow Main in the order the events were given, one page per event.
        Assert.Equal({"Main", "Arrival", "Departure"}, s.UI(Function() s.Visio.ActiveDocument.Pages.Select(Function(p) p.Name).ToArray))
        Dim main = s.Run("show")
        Dim column = {"DECLARE EVENT ""Event Arrival""", "DECLARE EVENT.2 ""Event Departure""", "DECLARE RESOURCE ""Resource Teller""",
                      "DECLARE QUEUE ""Queue Line""", "DECLARE GVAR ""Variable SimLength""", "DECLARE GVAR.6 ""Variable SimTime""",
                      "DECLARE GVAR.7 ""Variable EventName""", "DECLARE GVAR.8 ""Variable EventTime""", "DECLARE GVAR.9 ""Variable Duration""",
                      "MAIN ""Main""", "PLAN ""Plan Arrival @ 0""", "IDENTIFY ""Identify Event""", "DECIDE ""EventTime <= SimLength""",
                      "REPORT ""Generate Report""", "EXECUTE ""Execute Event""", "RETURN ""Return""", "ASSIGN ""SimTime = EventTime"""}
        ' Shapes on Main get IDs in the order listed, so entry i is expected at ID i + 1, index 0
        ' as 1 DECLARE EVENT. A repeated master name takes the ID as a suffix, as Page.AddShape
        ' names shapes: Event Departure at ID 2 is EVENT.2, and SimLength, the first GVAR at ID 5,
        ' keeps the bare name, so the next is GVAR.6.
        For i As Integer = 0 To column.Length - 1
            Assert.Contains(String.Format("{0} {1}", i + 1, column(i)), main)
        Next
        ' MAIN, PLAN, IDENTIFY, DECIDE; False: REPORT, RETURN; True: ASSIGN, EXECUTE, back to IDENTIFY.
        For Each arrow In {"Arrow """" 10 -> 11", "Arrow.19 """" 11 -> 12", "Arrow.20 """" 12 -> 13", "Arrow (F) """" 13 -> 14",
                           "Arrow (T) """" 13 -> 17", "Arrow.23 """" 17 -> 15", "Arrow.24 """" 15 -> 12", "Arrow.25 """" 14 -> 16"}
            ' The arrows come after the seventeen shapes above: the first is named plain Arrow,
            ' later plain arrows carry their IDs (19, 20, 23 to 25), and each line ends with the
            ' IDs of the two shapes it joins.
            Assert.Contains(arrow, main)
        Next
        ' SimSeed is added after the arrows, so it takes the next ID, 26, and as a later GVAR its
        ' name carries that ID.
        Assert.Contains("26 DECLARE GVAR.26 ""Variable SimSeed""", main)
        ' The surrounding quotes show these cells hold quoted text literals, while 1000 and 2 are
        ' stored as bare values.
        Assert.Equal("""SimTime""", s.Cell(17, "Prop.id"))
        Assert.Equal("""EventName""", s.Cell(12, "Prop.id"))
        Assert.Equal("1000", s.Cell(5, "Prop.value"))
        Assert.Equal("2", s.Cell(3, "Prop.units"))
        s.Run("page 3")
        ' Page 3 is Departure; IDs restart at 1 on each page, so its event, its return and the
        ' arrow joining them are 1, 2 and 3.
        Assert.Equal("1 EVENT ""Event Departure""" & vbLf & "2 RETURN ""Return""" & vbLf & "3 Arrow """" 1 -> 2" & vbLf, s.Run("show").Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub NewSimulationWithoutEventsKeepsTheMainFlowchart()
        s.NewSimulation("Empty", {}, {})
        Assert.Equal("Main", s.UI(Function() s.Visio.ActiveDocument.Pages(1).Name))
        Dim main = s.Run("show")
        For Each shape In {"7 PLAN ""Plan  @ 0""", "9 DECIDE ""EventTime <= SimLength""", "13 ASSIGN ""SimTime = EventTime""",
                           "Arrow """" 6 -> 7", "Arrow.15 """" 7 -> 8", "Arrow.21 """" 10 -> 12", "22 DECLARE GVAR.22 ""Variable SimSeed"""}
            ' With no events, queues or resources, the four declarations that open the Bank case
            ' are gone, so every ID is four lower: PLAN is 7 instead of 11, the first arrow 14 and
            ' SimSeed 22 instead of 26. The plan names no event, hence the two spaces before @.
            Assert.Contains(shape, main)
        Next
    End Sub

    <Fact>
    Public Sub NewSimulationRejectsBadInput()
        Dim run = s.Begin("click New Simulation")
        Dim dlg = s.WaitFor("NewSimulation")
        ' Each edit runs as a task so that Answer can take the message it brings before the task
        ' is waited on. A Nothing value types only a name and leaves the name cell current;
        ' otherwise the value cell is made current before CommitEdit.
        Dim enter = Function(grid As String, name As String, value As Object) As String
                        Dim typing = Task.Run(Sub() s.UI(Sub()
                                                             Dim g = Session.Find(Of DataGridView)(dlg, grid)
                                                             Dim row = g.Rows(g.Rows.Add(name))
                                                             If value IsNot Nothing Then row.Cells(1).Value = value
                                                             g.CurrentCell = row.Cells(If(value Is Nothing, 0, 1))
                                                             g.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                         End Sub))
                        Dim answer = s.Answer()
                        typing.Wait()
                        Return answer
                    End Function
        Assert.Equal("Please enter a valid name.", enter("grdEvents", "12", Nothing))
        s.UI(Sub() Session.Find(Of DataGridView)(dlg, "grdQueues").Rows.Add("Line"))
        ' Line is added directly, so typing line afterwards shows that names clash regardless of
        ' case.
        Assert.Equal("The name 'line' is already in use.", enter("grdQueues", "line", Nothing))
        Assert.Equal("Please enter a numeric value greater than zero.", enter("grdResources", "Teller", 0))
        Assert.Equal("Please enter a numeric value greater than zero.", enter("grdSeeds", "Seed1", "0.5"))
        s.UI(Sub() Session.Find(Of TextBox)(dlg, "txtTime").Text = "long")
        ' Ok is clicked as a task for the same reason, and the dialog must stay visible because
        ' the time is not a number.
        Dim ok = s.BeginClick(dlg, "btnOk")
        Assert.Equal("Please enter a numerical value.", s.Answer())
        ok.Wait()
        Assert.True(s.UI(Function() dlg.Visible))
        ' Enter in the name field checks the length as Ok does.
        Dim enterKey = Task.Run(Sub() s.UI(Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Session.Find(Of TextBox)(dlg, "txtName"), {New KeyEventArgs(Keys.Enter)})))
        Assert.Equal("Please enter a numerical value.", s.Answer())
        enterKey.Wait()
        Assert.True(s.UI(Function() dlg.Visible))
        s.Click(dlg, "btnClose")
        s.Finish(run)
        ' Closing the dialog after the refused attempts must leave no document open, so docs gives
        ' empty text.
        Assert.Equal("", s.Run("docs"))
    End Sub

    <Fact>
    Public Sub NewSimulationNeedsTheAppDir()
        ' The AppDir value is removed for this test only; the Finally block writes it back from
        ' Session.AppDir so later tests still find it.
        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Visio\AddIns\SOLROTIA.JalvoVan.VBSAddIn", True)
            key.DeleteValue("AppDir")
        End Using
        Try
            Dim run = s.Begin("click New Simulation")
            Dim dlg = s.WaitFor("NewSimulation")
            s.UI(Sub() Session.Find(Of TextBox)(dlg, "txtName").Text = "Bank")
            s.Click(dlg, "btnOk")
            Assert.Equal("Error acessing the 'AppDir' in the registry.", s.Answer())
            ' The failure must surface only as the message box: the run's output must not contain
            ' the word error.
            Assert.DoesNotContain("error", s.Finish(run))
        Finally
            Microsoft.Win32.Registry.SetValue(VisioStandIn.Host.AddInKey, "AppDir", Session.AppDir)
        End Try
    End Sub

    <Fact>
    Public Sub OpenWithStencilsOpensASimulation()
        Dim path = TempPath("bank.vsd")
        ' A separate session makes and saves the drawing, so s opens it as a file it has never
        ' seen.
        Using maker As New Session
            maker.NewSimulation("Bank", {"Arrival"}, {"Line"})
            maker.Run("save " & path)
        End Using
        Dim run = s.Begin("click Open With Stencils")
        s.AnswerFileDialog(path)
        s.Finish(run)
        Dim docs = s.Run("docs")
        Assert.Contains("* bank.vsd [drawing] VBSSimulation", docs)
        ' Seven lines: the drawing plus the six stencils listed in NewSimulationMakesTheDrawing.
        Assert.Equal(7, docs.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        ' The declarations were read: a statement that needs a queue is kept and lists it.
        Dim insert = s.Drop("Queue", "INSERT")
        Assert.Equal("""Line""", s.Cell(insert, "Prop.id.Format"))
        ' Opening the same file again must not add documents, so the count stays seven.
        run = s.Begin("click Open With Stencils")
        s.AnswerFileDialog(path)
        s.Finish(run)
        Assert.Equal(7, s.Run("docs").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub OpenWithStencilsRejectsAnotherDrawing()
        Dim path = TempPath("plain.vsd")
        ' A drawing made directly on the host, without New Simulation, is saved so that it can be
        ' chosen from disk.
        s.UI(Sub() s.Visio.Documents.Add("").SaveAs(path))
        Dim run = s.Begin("click Open With Stencils")
        s.AnswerFileDialog(path)
        Assert.Equal("The file opened is not a VBSSimulation!", s.Answer())
        s.Finish(run)
        Assert.DoesNotContain("stencil", s.Run("docs"))
    End Sub

    <Fact>
    Public Sub GenerateCodeNeedsASimulation()
        ' Two distinct refusals: first with no document open at all, then with a plain drawing
        ' active.
        Dim run = s.Begin("click Generate Simulation Code")
        Assert.Equal("You must open a VBS Simulation file first.", s.Answer())
        s.Finish(run)
        s.UI(Function() s.Visio.Documents.Add(""))
        run = s.Begin("click Generate Simulation Code")
        Assert.Equal("Can't generate the code because the file is not a VBS Simulation!", s.Answer())
        s.Finish(run)
    End Sub

    <Fact>
    Public Sub GenerateCodeCompilesTheDrawing()
        s.NewBank()
        Dim message As String = Nothing
        Dim window = GenerateCode(message)
        Assert.Equal("You have no errors.", message)
        Dim code = s.Text(window, "txtSourceCode")
        Assert.Contains("    Sub Arrival()" & vbLf & "        Duration = Random.Expo(5, SimSeed)", code.Replace(vbCrLf, vbLf))
        Assert.Contains("Simulation.Queues.Insert(""Line"", SimTime, 0, SimTime)", code)
        Assert.Equal("Errors: 0", s.Text(window, "chkErrors"))
        Assert.Empty(s.Rows(window, "grdDebug"))

        ' The Departure page loses its EVENT: two errors and a warning, and the filters pick them.
        s.Run("page 3")
        s.Run("delete 1")
        ' Compile is clicked as a task so its error count message can be answered, and the same
        ' window must then still be the Compile window.
        Dim refresh = s.BeginClick(window, "btnCompile")
        Assert.Equal("You have 2 errors!", s.Answer())
        refresh.Wait()
        Assert.Same(window, s.WaitFor("Compile"))
        Assert.Equal("Errors: 2", s.Text(window, "chkErrors"))
        Assert.Equal("Warnings: 1", s.Text(window, "chkWarnings"))
        Assert.Equal({"Error|There is no main type shape in the 'Departure' page.|Departure",
                      "Error|The first shape in the page must be of the 'EVENT' type instead of 'RELEASE'.|Departure",
                      "Warning|The page don't have a legal start or is empty.|Departure"}, s.Rows(window, "grdDebug"))
        ' Each check box filters its kind of row: unchecking Errors leaves the warning, unchecking
        ' Warnings too leaves nothing, and checking Errors again brings both errors back while the
        ' label still counts 2.
        s.Toggle(window, "chkErrors")
        Assert.Equal({"Warning|The page don't have a legal start or is empty.|Departure"}, s.Rows(window, "grdDebug"))
        s.Toggle(window, "chkWarnings")
        Assert.Empty(s.Rows(window, "grdDebug"))
        s.Toggle(window, "chkErrors")
        Assert.Equal(2, s.Rows(window, "grdDebug").Count(Function(r) r.StartsWith("Error|")))
        Assert.Equal("Errors: 2", s.Text(window, "chkErrors"))

        ' Generate again brings back the same window.
        Assert.Same(window, GenerateCode(message))
    End Sub

    <Fact>
    Public Sub RunCodeShowsTheReport()
        s.NewBank()
        Dim message As String = Nothing
        Dim window = GenerateCode(message)
        Dim running = s.BeginClick(window, "btnExecute")
        Dim report = s.WaitFor("frmReport")
        Dim statistics = s.Rows(report, "grdStatistics")
        ' One statistics row for each declared queue and resource, the queue first, with names in
        ' lower case.
        Assert.Equal(2, statistics.Length)
        Assert.StartsWith("line|Queue|", statistics(0))
        Assert.StartsWith("teller|Resource|", statistics(1))
        Assert.True(s.Rows(report, "grdHistory").Length > 100)
        s.Click(report, "btnClose")
        ' The run is waited on after the report is closed, and a clean run must leave the debug
        ' grid empty.
        running.Wait()
        Assert.Empty(s.Rows(window, "grdDebug"))

        ' The third line of this script is Call Missing(), so the compile error is reported
        ' against Script line: 3.
        s.UI(Sub() Session.Find(Of TextBox)(window, "txtSourceCode").Text = "Module Module1" & vbLf & "Sub Main()" & vbLf & "Call Missing()" & vbLf & "End Sub" & vbLf & "End Module")
        s.Click(window, "btnExecute")
        Assert.Equal({"Error|'Missing' is not declared. It may be inaccessible due to its protection level.|Script line: 3"}, s.Rows(window, "grdDebug"))
    End Sub

    <Fact>
    Public Sub ExportWritesFilesAndAProject()
        s.NewBank()
        Dim message As String = Nothing
        Dim window = GenerateCode(message)
        Dim code = s.Text(window, "txtSourceCode")
        ' Both single-file exports are checked the same way: two comment lines head the file, and
        ' the rest from Imports BSFLibrary on must equal the code shown in the window.
        For Each item In {"TextFileToolStripMenuItem", "VisualBasicFileToolStripMenuItem"}
            Dim path = TempPath("Module1" & If(item.StartsWith("Text"), ".txt", ".vb"))
            Dim export = Task.Run(Sub() s.UI(Sub() Session.Part(Of ToolStripMenuItem)(window, item).PerformClick()))
            s.AnswerFileDialog(path)
            Assert.Equal("File successfully exported.", s.Answer())
            export.Wait()
            Dim lines = IO.File.ReadAllLines(path)
            Assert.Equal("'To run this code you need to reference the file BSFLibrary.dll", lines(0))
            Assert.StartsWith("'This code was automatically generated at ", lines(1))
            Assert.Equal(code, IO.File.ReadAllText(path).Substring(IO.File.ReadAllText(path).IndexOf("Imports BSFLibrary")))
        Next

        ' TempPath is used only for its fresh folder; no file named project is created.
        Dim folder = IO.Path.GetDirectoryName(TempPath("project"))
        ' The folder is set on the dialog component before the menu click, and the picker that
        ' then opens is confirmed with its OK button.
        s.UI(Sub() Session.Part(Of FolderBrowserDialog)(window, "FolderBrowserDialog1").SelectedPath = folder)
        Dim exporting = Task.Run(Sub() s.UI(Sub() Session.Part(Of ToolStripMenuItem)(window, "VisualBasicProjectToolStripMenuItem").PerformClick()))
        Dim picker = s.WaitFor("DialogForm")
        s.UI(Sub() picker.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick())
        Assert.Equal("Project successfully exported.", s.Answer())
        exporting.Wait()
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "BSFLibrary.dll")))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "VBSSimulation.vbproj")))
        Assert.StartsWith("'This code was automatically generated", IO.File.ReadAllText(IO.Path.Combine(folder, "Module1.vb")))
        ' The exported project must build with the dotnet CLI, exit with code 0 and produce a
        ' net48 executable.
        Dim build = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("dotnet", "build -nologo -v quiet """ & folder & """") With {.UseShellExecute = False})
        build.WaitForExit()
        Assert.Equal(0, build.ExitCode)
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "bin", "Debug", "net48", "VBSSimulation.exe")))
    End Sub

    <Fact>
    Public Sub ShapesTabListsAPage()
        s.NewSimulation("Bank", {"Arrival"}, {})
        Dim message As String = Nothing
        Dim window = GenerateCode(message)
        s.UI(Sub() Session.Find(Of TabControl)(window, "tabDebug").SelectedIndex = 1)
        ' Page 2 is Arrival, whose EVENT and RETURN are connected and whose EVENT is the only
        ' starter; selecting a shape lists its properties, and RETURN has none.
        s.UI(Sub() Session.Find(Of TextBox)(window, "txtPagina").Text = "2")
        s.Click(window, "btnShowShapes")
        Dim items = Function(list As String) s.UI(Function() Session.Find(Of ListBox)(window, list).Items.Cast(Of String).ToArray)
        Assert.Equal({"EVENT", "RETURN"}, items("lstConnected"))
        Assert.Empty(items("lstDisconnected"))
        Assert.Equal({"EVENT"}, items("lstStarters"))
        s.UI(Sub() Session.Find(Of ListBox)(window, "lstConnected").SelectedIndex = 0)
        Assert.Equal({"id: Arrival"}, items("lstProperties"))
        s.UI(Sub() Session.Find(Of ListBox)(window, "lstConnected").SelectedIndex = 1)
        Assert.Equal({"-none-"}, items("lstProperties"))

        ' The drawing has two pages, Main and Arrival: 0 and two fail as integers greater than
        ' zero, while 3 is a valid integer outside 1 to 2.
        For Each bad In {"0", "two", "3"}
            s.UI(Sub() Session.Find(Of TextBox)(window, "txtPagina").Text = bad)
            Dim show = s.BeginClick(window, "btnShowShapes")
            Assert.Equal(If(bad = "3", "You must specify a number between 1 and 2.", "Please enter a integer value greater than zero."), s.Answer())
            show.Wait()
        Next
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutBox()
        Dim run = s.Begin("click About Visio Basic for Simulations")
        Dim about = s.WaitFor("AboutVBS")
        Assert.Equal("Visio Basic for Simulations", s.Text(about, "lblTitle"))
        s.Click(about, "btnOk")
        Assert.Contains("clicked", s.Finish(run))
    End Sub
End Class

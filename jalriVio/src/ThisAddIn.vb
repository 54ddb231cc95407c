Imports System.Xml.Linq
Imports Microsoft.Office.Interop.Visio
Imports Microsoft.Office.Core
Imports System.Windows.Forms

Imports VBSHelperLibrary
Imports VBSInterop

Public NotInheritable Class ThisAddIn


    ''' <summary>
    ''' Maps each declare shape of the active simulation to its last accepted id. The value is
    ''' Nothing while the shape has no id yet. Id comparisons elsewhere ignore case.
    ''' </summary>
    Private declareList As New Dictionary(Of Shape, String)
    ''' <summary>
    ''' False while a new simulation is being built or no simulation is active. While False,
    ''' AfterShapeCreate keeps shapes that lack their declare, and DocumentChanged initializes the
    ''' next simulation.
    ''' </summary>
    Private systemCreated As Boolean = False
    Private bsfMenuBar As CommandBarPopup
    Private visioMenuBar As CommandBar
    Private WithEvents newButton As CommandBarButton
    Private WithEvents openButton As CommandBarButton
    Private WithEvents generateCodeButton As CommandBarButton
    Private WithEvents aboutVBSButton As CommandBarButton

    Private WithEvents compileWindow As Compile


#Region "Delegates and Events"

    ' Events
    ' You can use these events to implement additional tasks before or after core tasks of shape creation or deletion.

    ' BeforeShapeCreate: Happens before a new Visio shape is created.
    Private Event BeforeShapeCreate(ByVal shape As Shape, ByVal isDeclare As Boolean)
    ''' <summary>
    ''' A handler can set cancel to True to reject the change. The caller then undoes the edit.
    ''' </summary>
    Private Event BeforeDeclareChanged(ByVal shape As Shape, ByVal oldId As String, ByVal newID As String, ByRef cancel As Boolean)
    Private Event BeforeDeclareDelete(ByVal shape As Shape, ByVal id As String, ByRef cancel As Boolean)

    ' AfterShapeCreate: Happens after a new Visio shape is created.
    Private Event AfterShapeCreate(ByVal shape As Shape, ByVal isDeclare As Boolean)
    Private Event AfterShapeChange(ByVal shape As Shape)
    Private Event AfterDeclare(ByVal shape As Shape, ByVal newID As String)
    Private Event AfterDeclareChanged(ByVal shape As Shape, ByVal oldId As String, ByVal newID As String)
    Private Event AfterDeclareDeleted(ByVal shape As Shape, ByVal id As String)
#End Region


    Private Sub AddMenuBar()
        Dim position As Integer = 1
        visioMenuBar = Application.CommandBars.ActiveMenuBar
        Try
            bsfMenuBar = Application.CommandBars.ActiveMenuBar.FindControl(Tag:="VBS")
            'this avoids having 2 menus
            If Not bsfMenuBar Is Nothing Then bsfMenuBar.Delete(True)
            ' The menu of an earlier start is gone, so a new one is added below.
            bsfMenuBar = Nothing
            ' If the old menu is not deleted, the method crashes (bug?)
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation)
        End Try
        ' Adds custom menu item right before the Help menu, the last one once an earlier menu is gone.
        position = visioMenuBar.Controls.Count

        If bsfMenuBar Is Nothing Then
            ' Add our custom menu and buttons.
            bsfMenuBar = visioMenuBar.Controls.Add(Type:=MsoControlType.msoControlPopup, Before:=position, Temporary:=True)
            With bsfMenuBar
                .Caption = "V&BS"
                .Tag = "VBS"
            End With
            ' Add 'New' button.
            newButton = bsfMenuBar.Controls.Add(Type:=MsoControlType.msoControlButton, _
            Temporary:=True)
            ' Add 'Open' button.
            openButton = bsfMenuBar.Controls.Add(Type:=MsoControlType.msoControlButton, _
            Temporary:=True)
            ' Add 'Generate Code' button.
            generateCodeButton = bsfMenuBar.Controls.Add(Type:=MsoControlType.msoControlButton, _
            Temporary:=True)
            aboutVBSButton = bsfMenuBar.Controls.Add(Type:=MsoControlType.msoControlButton, _
       Temporary:=True)


            With newButton
                .Caption = "&New Simulation"
                .Tag = "NewSimulation"
                .FaceId = 18 ' The same icon is used in the ribbon.
            End With

            With openButton
                .Caption = "&Open With Stencils"
                .Tag = "OpenSimulation"
                .FaceId = 23 ' The same icon is used in the ribbon.
            End With

            With generateCodeButton
                .Caption = "&Generate Simulation Code"
                .Tag = "GenerateCode"
                .FaceId = 1778 ' The same icon is used in the ribbon.
            End With


            With aboutVBSButton
                .BeginGroup = True
                .Caption = "&About Visio Basic for Simulations"
                .Tag = "About VBS"
            End With

        End If
    End Sub

#Region "Shape Manipulation"

    Private Sub AssignShapeText(ByVal shape As Shape)
        ' The text is rebuilt from the shape's custom properties each time one of them changes.
        Dim name As String = ShapeList.GetShapeType(shape).ToUpper
        Dim op As String
        Select Case name
            Case "SEIZE"
                shape.Text = String.Format("Seize {0} Until {1}", shape.Cells("Prop.id").ResultStr(0).Trim, shape.Cells("Prop.duration").ResultStr(0))
            Case "QUEUE EMPTY"
                shape.Text = String.Format("{0} Empty?", shape.Cells("Prop.id").ResultStr(0).Trim)
            Case "RESOURCE FREE"
                shape.Text = String.Format("{0} Free?", shape.Cells("Prop.id").ResultStr(0).Trim)
            Case "PLAN"
                shape.Text = String.Format("Plan {0} @ {1}", shape.Cells("Prop.id").ResultStr(0), shape.Cells("Prop.duration").ResultStr(0))
            Case "IDENTIFY"
                shape.Text = "Identify Event"
            Case "EXECUTE"
                shape.Text = "Execute Event"
            Case "MAIN"
                shape.Text = "Main"
            Case "RETURN"
                shape.Text = "Return"
            Case "REPORT"
                shape.Text = "Generate Report"
            Case "DECIDE"
                shape.Text = String.Format("{0} {1} {2}", shape.Cells("Prop.arg1").ResultStr(0), _
                shape.Cells("Prop.comparer").ResultStr(0), shape.Cells("Prop.arg2").ResultStr(0))
            Case "DECLARE GVAR"
                shape.Text = String.Format("Variable {0}", shape.Cells("Prop.id").ResultStr(0))
            Case "DECLARE EVENT"
                shape.Text = String.Format("Event {0}", shape.Cells("Prop.id").ResultStr(0))
            Case "DECLARE RESOURCE"
                shape.Text = String.Format("Resource {0}", shape.Cells("Prop.id").ResultStr(0))
            Case "DECLARE QUEUE"
                shape.Text = String.Format("Queue {0}", shape.Cells("Prop.id").ResultStr(0))
            Case "ASSIGN"
                op = shape.Cells("Prop.operator").ResultStr(0)
                Select Case op
                    Case "assign"
                        shape.Text = String.Format("{0} = {1}", shape.Cells("Prop.id").ResultStr(0), shape.Cells("Prop.arg1").ResultStr(0))
                    Case "log", "sqrt"
                        shape.Text = String.Format("{0} = {1}({2})", shape.Cells("Prop.id").ResultStr(0), op, shape.Cells("Prop.arg1").ResultStr(0))
                    Case "+", "-", "*", "/"
                        shape.Text = String.Format("{0} = {1} {2} {3}", shape.Cells("Prop.id").ResultStr(0), shape.Cells("Prop.arg1").ResultStr(0), _
                        op, shape.Cells("Prop.arg2").ResultStr(0))
                    Case Else
                        DistributionAssignText(shape, op)
                End Select
            Case Else
                ' Title-cases the type name. RELEASE with id R1 gives "Release R1".
                name = String.Format("{0}{1}", name.First, name.Substring(1).ToLower)
                shape.Text = String.Format("{0} {1}", name, shape.Cells("Prop.id").ResultStr(0))
        End Select
    End Sub

    Private Sub DistributionAssignText(ByVal shape As Shape, ByVal op As String)
        'Handle distribution creation and truncation
        Dim str As String
        ' Only the first letter is capitalized, so "norm" becomes "Norm". A one-character op is
        ' used as it is.
        If op.Length > 1 Then
            str = String.Format("{0}{1}", op.First.ToString.ToUpper, op.Substring(1))
        Else
            str = op
        End If
        Select Case op
            Case "norm", "unif"
                ' For op "norm", id x and arguments 0 and 1, the text is "x = Norm(0, 1)".
                shape.Text = String.Format("{0} = {1}({2}, {3})", shape.Cells("Prop.id").ResultStr(0), str, _
                                                  shape.Cells("Prop.arg1").ResultStr(0), shape.Cells("Prop.arg2").ResultStr(0))
            Case "tria"
                shape.Text = String.Format("{0} = {1}({2}, {3}, {4})", shape.Cells("Prop.id").ResultStr(0), str, _
                                                  shape.Cells("Prop.arg1").ResultStr(0), shape.Cells("Prop.arg2").ResultStr(0), shape.Cells("Prop.arg3").ResultStr(0))
            ' Any other operator is shown as a one-argument function.
            Case Else
                shape.Text = String.Format("{0} = {1}({2})", shape.Cells("Prop.id").ResultStr(0), str, shape.Cells("Prop.arg1").ResultStr(0))
        End Select

        ' Fills the seed argument only when it is blank and a first-page variable named
        ' SharedCode.seedName exists. Writing arg4 raises CellChanged, which runs AssignShapeText
        ' for this shape again.
        If shape.Cells("Prop.arg4").ResultStr(0) = "" AndAlso IsVariableInUse(Nothing, SharedCode.seedName) Then

            shape.Cells("Prop.arg4").Formula = """" + SharedCode.seedName + """"
            MsgBox(String.Format("You forgot to specify the seed variable, so {0} will be used.", SharedCode.seedName), vbInformation)
        End If


    End Sub

    Private Sub CreateNewSimulation()
        Dim dlg As NewSimulation = New NewSimulation(Me.Application)
        If dlg.ShowDialog = DialogResult.OK Then
            ' Cleared so shapes placed while the new file is built are not deleted for lacking a
            ' declare. DocumentChanged is not handled meanwhile, since it would set it again when
            ' the new file gets its Category; ShapeAdded fills declareList.
            systemCreated = False

            declareList.Clear()


            'Concern about memory handling.
            RemoveHandler Application.DocumentChanged, AddressOf Application_DocumentChanged
            dlg.CreateFile()
            AddHandler Application.DocumentChanged, AddressOf Application_DocumentChanged
            systemCreated = True
        End If
        ' A cancelled dialog leaves the state as it was.
        dlg = Nothing
    End Sub

    Private Function ContainsStencil(ByVal stencilArray As String(), ByVal docName As String) As Boolean
        Dim found As Boolean = False
        For Each stencilName As String In stencilArray
            ' Compares only the file name after the last backslash, ignoring case. A name without
            ' a backslash is compared whole, because LastIndexOf gives -1 and Substring starts at
            ' 0. C:\x\Sim.vss matches sim.vss.
            If String.Compare(stencilName.Substring(stencilName.LastIndexOf("\") + 1), docName, True) = 0 Then
                found = True
                Exit For
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Opens a drawing that the user picks. A simulation gets its declarations read and the VBS
    ''' stencils opened, each unless one of that file name is open already.
    ''' </summary>
    Private Sub OpenFile()
        Dim dlg As New OpenFileDialog
        dlg.Title = "Open With Stencils"
        If dlg.ShowDialog <> DialogResult.OK Then Exit Sub

        ' Cleared so DocumentOpened reads the declarations of the drawing opened.
        systemCreated = False
        Application.Documents.Open(dlg.FileName)
        If IsBSFSimulation() Then
            Dim openNames As String() = (From d As Document In Application.Documents Select d.Name).ToArray
            For Each stencilName As String In stencilNames
                If Not ContainsStencil(openNames, stencilName & ".vss") Then
                    Application.Documents.OpenEx(String.Format("{0}\stc\{1}.vss", AppDir(), stencilName), CShort(VisOpenSaveArgs.visOpenDocked))
                End If
            Next
        Else
            GenerateNotBSFSimulationError()
        End If
    End Sub

    Private Sub GenerateCode()

        If Not Application.ActiveDocument Is Nothing Then
            If IsBSFSimulation() = False Then
                MsgBox("Can't generate the code because the file is not a VBS Simulation!", vbOKOnly + vbExclamation)
                Exit Sub
            End If
            ' One compile window is reused. FormClosed sets it back to Nothing, so the next call
            ' creates a fresh one.
            If compileWindow Is Nothing Then
                compileWindow = New Compile(Me.Application)
            End If
            With compileWindow
                .Show()
                ' Show does not restore a minimized form, so it is set to Normal before Activate.
                If .WindowState = FormWindowState.Minimized Then
                    .WindowState = FormWindowState.Normal
                End If
                .Activate()
                .Compile(False)
            End With

        Else
            MsgBox("You must open a VBS Simulation file first.", vbOKOnly + vbExclamation)
        End If
    End Sub

    ' test whether the opened file is a VBS file.
    Private Function IsBSFSimulation() As Boolean
        ' Needs an active document. A simulation is recognized by its Category, ignoring case.
        Return String.Compare(Application.ActiveDocument.Category, SharedCode.visioCategory, True) = 0
    End Function

    ''' <summary>
    ''' Returns the ids of one declare type, sorted and joined into a quoted formula. Q2 and Q1 give
    ''' "Q1;Q2", and no match gives an empty literal. With pages Nothing, every page is included.
    ''' </summary>
    Private Function CreateComboBoxString(ByVal shapeTypeName As String, ByVal ParamArray pages() As Page) As String
        Dim getIDName As String = String.Empty
        Dim extractedlist As New List(Of String)
        For Each key As Shape In declareList.Keys
            If ShapeList.GetShapeType(key).ToUpper = shapeTypeName.ToUpper Then
                If Not pages Is Nothing Then
                    If pages.Contains(key.ContainingPage) Then
                        extractedlist.Add(declareList(key))
                    End If
                Else
                    extractedlist.Add(declareList(key))
                End If

            End If
        Next
        'sort elements (alphabetically)
        If extractedlist.Count > 0 Then
            extractedlist.Sort()
            getIDName = String.Join(";", extractedlist.ToArray)
        End If
        Return String.Format("""{0}""", getIDName)
    End Function

    Private Sub ComboBoxRefresh(ByVal shape As Shape)
        ComboBoxDefaults(shape, True)
    End Sub
    ''' <summary>
    ''' On creation, id cells start empty, and duration and the second priority start at 0. On
    ''' refresh, Nothing keeps what the user chose, so only the lists are rebuilt. The first
    ''' priority of an INSERT is always set to SharedCode.simTime, also on refresh.
    ''' </summary>
    Private Sub ComboBoxDefaults(ByVal childShape As Shape, Optional ByVal refresh As Boolean = False)
        Dim vals As String
        Dim ids As String = ""
        vals = "0"
        If refresh Then
            ids = Nothing
            vals = Nothing
        End If
        Select Case ShapeList.GetShapeType(childShape).ToUpper
            Case "EVENT"
                UpdateComboBoxHelper(childShape, "DECLARE EVENT", "Prop.id", ids)
            Case "PLAN"
                UpdateComboBoxHelper(childShape, "DECLARE EVENT", "Prop.id", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.duration", vals)
            Case "SEIZE"
                UpdateComboBoxHelper(childShape, "DECLARE RESOURCE", "Prop.id", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.duration", vals)
            Case "RELEASE"
                UpdateComboBoxHelper(childShape, "DECLARE RESOURCE", "Prop.id", ids)
            Case "DECIDE"
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg1", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg2", ids)
            Case "IDENTIFY"
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.id", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.time", ids)
            Case "INSERT"
                UpdateComboBoxHelper(childShape, "DECLARE QUEUE", "Prop.id", ids)
                'On variables this only works on warning 
                'so just put something there
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.priority", SharedCode.simTime)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.priority2", vals)
            Case "REMOVE"
                UpdateComboBoxHelper(childShape, "DECLARE QUEUE", "Prop.id", ids)
            Case "QUEUE EMPTY"
                UpdateComboBoxHelper(childShape, "DECLARE QUEUE", "Prop.id", ids)
            Case "RESOURCE FREE"
                UpdateComboBoxHelper(childShape, "DECLARE RESOURCE", "Prop.id", ids)
            Case "ASSIGN"
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.id", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg1", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg2", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg3", ids)
                UpdateComboBoxHelper(childShape, "DECLARE GVAR", "Prop.arg4", ids)
        End Select
    End Sub


    Private Sub UpdateComboBoxHelper(ByVal shape As Shape, ByVal parentType As String, ByVal cellName As String, ByVal newValue As String)
        Dim cmbString As String = Nothing
        Dim oldString As String = shape.Cells(cellName).ResultStr(0)
        Dim toSet As String = Nothing
        Select Case parentType
            Case "DECLARE EVENT", "DECLARE RESOURCE", "DECLARE QUEUE"
                ' Passing Nothing as the ParamArray lists the ids from all pages.
                cmbString = CreateComboBoxString(parentType, Nothing)
            Case "DECLARE GVAR"
                ' Variable lists offer only first-page variables and those on the shape's own
                ' page, the same scope that IsVariableInUse checks.
                cmbString = CreateComboBoxString(parentType, Application.ActiveDocument.Pages.Item(1), shape.ContainingPage)
        End Select
        ' A Nothing newValue, or one equal to the current value when case is ignored, keeps the
        ' current value.
        If Not newValue Is Nothing AndAlso String.Compare(oldString, newValue, True) <> 0 Then
            toSet = newValue
        Else
            toSet = oldString
        End If

        ' Doubles embedded quotes so the value stays one Visio string literal. The value a"b
        ' becomes a""b inside the quotes.
        toSet = toSet.Replace("""", """""")

        With shape
            ' The Format cell holds the semicolon list that Visio shows as the drop-down choices.
            .Cells(String.Format("{0}.Format", cellName)).Formula = cmbString
            .Cells(cellName).Formula = String.Format("""{0}""", toSet)
        End With
    End Sub

    ''' <summary>
    ''' After a declare is renamed or cleared, this visits every shape on every page that can refer
    ''' to that declare type. It rebuilds the shape's drop-downs and replaces references to oldId,
    ''' ignoring case, with newId. Renaming queue Q1 to Q2 turns an INSERT pointing at q1 into Q2.
    ''' On delete, newId is empty, so references are blanked.
    ''' </summary>
    Private Sub UpdateDependences(ByVal shape As Shape, ByVal newId As String, Optional ByVal oldId As String = Nothing)
        Dim arrayItem As String() = Nothing
        Dim shapeType As String
        Dim check As String() = Nothing
        shapeType = ShapeList.GetShapeType(shape).ToUpper
        Dim str As String
        Dim toSet As String
        Dim cmb As String
        Select Case shapeType
            Case "DECLARE EVENT"
                arrayItem = New String() {"EVENT", "PLAN"}
            Case "DECLARE QUEUE"
                arrayItem = New String() {"INSERT", "REMOVE", "QUEUE EMPTY"}
            Case "DECLARE RESOURCE"
                arrayItem = New String() {"SEIZE", "RELEASE", "RESOURCE FREE"}
            Case "DECLARE GVAR"
                arrayItem = New String() {"PLAN", "INSERT", "IDENTIFY", "DECIDE", "SEIZE", "ASSIGN"}
        End Select

        For Each p As Page In Application.ActiveDocument.Pages
            For Each s As Shape In p.Shapes
                str = ShapeList.GetShapeType(s).ToUpper
                If arrayItem.Contains(str) Then
                    ' Is declare gvar or any other
                    If shapeType = "DECLARE GVAR" Then
                        Select Case str
                            Case "PLAN", "SEIZE"
                                check = New String() {"duration"}
                            Case "IDENTIFY"
                                check = New String() {"id", "time"}
                            Case "DECIDE"
                                check = New String() {"arg1", "arg2"}
                            Case "ASSIGN"
                                check = New String() {"id", "arg1", "arg2", "arg3", "arg4"}
                            Case "INSERT"
                                check = New String() {"priority", "priority2"}
                        End Select
                    Else
                        'we know it is id
                        check = New String() {"id"}
                    End If
                    For Each chkStr As String In check
                        cmb = String.Format("Prop.{0}", chkStr)
                        toSet = s.Cells(cmb).ResultStr(0)
                        If toSet.Length > 0 Then
                            If Not oldId Is Nothing AndAlso oldId.ToUpper = toSet.ToUpper Then
                                toSet = newId
                            End If
                        End If
                        ' Called for every checked cell, not only the matching ones, so the lists
                        ' on all dependent shapes pick up the change.
                        UpdateComboBoxHelper(s, shapeType, cmb, toSet)
                    Next
                End If


            Next
        Next
    End Sub

    ''' <summary>
    ''' Ids must be unique among declares of the same type, ignoring case, and the shape itself is
    ''' skipped. The current Prop.id cell is read, not the stored id.
    ''' </summary>
    Private Function IsDuplicateID(ByVal checkShape As Shape, ByVal id As String) As Boolean
        Dim wasFound As Boolean = False

        For Each s As Shape In declareList.Keys
            If Not s Is checkShape AndAlso String.Compare(ShapeList.GetShapeType(checkShape), ShapeList.GetShapeType(s), True) = 0 AndAlso _
                String.Compare(s.Cells("Prop.id").ResultStr(0), id, True) = 0 Then
                'Another key was found
                wasFound = True
                Exit For
            End If
        Next
        Return wasFound
    End Function
    Private Function IsVariableInUse(ByVal checkShape As Microsoft.Office.Interop.Visio.Shape, _
    ByVal id As String) As Boolean
        Dim wasFound As Boolean = False

        For Each s As Shape In declareList.Keys
            ' Variables on the first page are global and clash with a variable of the same name on
            ' any page. Others clash only with variables on the same page. With checkShape
            ' Nothing, only first-page variables count.
            If Not s Is checkShape AndAlso ShapeList.GetShapeType(s) = "DECLARE GVAR" AndAlso _
                (s.ContainingPage Is Application.ActiveDocument.Pages.Item(1) OrElse _
                (Not checkShape Is Nothing AndAlso s.ContainingPage Is checkShape.ContainingPage)) AndAlso _
                String.Compare(s.Cells("Prop.id").ResultStr(0), id, True) = 0 Then
                'Another shape able to have the same name
                wasFound = True
            End If
        Next
        Return wasFound
    End Function
    Private Sub ShowDuplicatedIdError(ByVal shape As Shape, ByVal id As String)
        MsgBox(String.Format("There is already a '{0}' with the ID '{1}'. Please enter a different ID.", ShapeList.GetShapeType(shape), id), vbExclamation)
    End Sub

#End Region

#Region "User Menu Events"

#Region "Form Events"


    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

        AddMenuBar()
    End Sub

    Private Sub NewButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newButton.Click
        CreateNewSimulation()
    End Sub

    Private Sub GenerateCodeButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles generateCodeButton.Click
        GenerateCode()
    End Sub

    Private Sub openButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles openButton.Click
        OpenFile()

    End Sub

    Private Sub compileWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles compileWindow.FormClosed
        compileWindow = Nothing
    End Sub
#End Region

    Private Sub InitializeVariables()
        'Clear Variables
        declareList.Clear()
        For Each p As Page In Application.ActiveDocument.Pages
            For Each s As Shape In p.Shapes
                If ShapeList.GetShapeType(s).Contains("DECLARE") Then
                    declareList.Add(s, s.Cells("Prop.id").ResultStr(0))
                End If
            Next
        Next
    End Sub

    Private Function VariableCount(ByVal type As String) As Integer
        Dim count As Integer = 0
        For Each s As Shape In declareList.Keys
            If String.Compare(ShapeList.GetShapeType(s), type, True) = 0 Then
                count += 1
            End If
        Next
        Return count
    End Function

    Private Sub RefreshAllShapes()
        'Refresh all boxes:
        For Each p As Page In Application.ActiveDocument.Pages
            For Each s As Shape In p.Shapes
                ComboBoxRefresh(s)
            Next
        Next
    End Sub
    Private Sub InitializeSystem()
        ' The declare list must be rebuilt before the refresh, since every drop-down is filled
        ' from it.
        InitializeVariables()
        RefreshAllShapes()
        systemCreated = True
    End Sub

    Private Sub GenerateNotBSFSimulationError()
        MsgBox("The file opened is not a VBSSimulation!", vbOKOnly + vbExclamation)
    End Sub

    Private Sub CleanPropertiesPrompts(ByVal shape As Shape)
        Dim propertyIndex As Short
        Dim sectionIndex As Short = CShort(VisSectionIndices.visSectionProp)
        propertyIndex = CShort(VisCellIndices.visCustPropsValue)
        Dim totalRows As Short = shape.RowCount(sectionIndex)
        ' Delete unwanted cell prompts
        For i As Integer = 0 To totalRows - 1
            ' Blanks the prompt of every custom property row. A shape with no rows is left
            ' untouched.
            Dim cell As Cell = shape.CellsSRC(sectionIndex, CShort(i), propertyIndex)
            Dim cellName As String = String.Format("{0}.Prompt", cell.LocalName)
            shape.Cells(cellName).Formula = """"""
        Next
    End Sub


#Region "Application Events"

    'Changes shape text if the user change something related to the shape
    Private Sub ThisAddIn_AfterShapeChange(ByVal shape As Shape) Handles Me.AfterShapeChange
        AssignShapeText(shape)
    End Sub

    'Runs before declare is changed
    Private Sub ThisAddIn_BeforeDeclareChanged(ByVal shape As Shape, ByVal oldId As String, ByVal newID As String, ByRef cancel As Boolean) Handles Me.BeforeDeclareChanged
        Dim duplicateWasFound As Boolean
        Dim isValid As Boolean = True
        If ShapeList.GetShapeType(shape) = "DECLARE GVAR" Then
            ' Only variables have a name rule. Other declares only need to be unique.
            isValid = VBSInterop.GlobalCode.NameIsValid(newID)
            duplicateWasFound = IsVariableInUse(shape, newID)
        Else

            duplicateWasFound = IsDuplicateID(shape, newID)
        End If

        If Not isValid OrElse duplicateWasFound Then
            'case null value or invalid name
            cancel = True
            ' With cancel set, CellChanged writes the previous id back, and ShapeAdded keeps the
            ' shape without an id. Only a declare with no id yet is cleared here: clearing a
            ' renamed one would read as deleting its id.
            If oldId Is Nothing Then shape.Cells("Prop.id").Formula = ""
            If isValid Then
                ShowDuplicatedIdError(shape, newID)
            Else
                MsgBox("Please enter a valid name.", vbOKOnly + vbExclamation)
            End If
        End If
    End Sub

    'Runs after a declare is changed
    Private Sub ThisAddIn_AfterDeclareChanged(ByVal shape As Shape, ByVal oldId As String, ByVal newID As String) Handles Me.AfterDeclareChanged
        UpdateDependences(shape, newID, oldId)
        AssignShapeText(shape)
    End Sub

    Private Sub ThisAddIn_AfterDeclareDeleted(ByVal shape As Shape, ByVal id As String) Handles Me.AfterDeclareDeleted
        UpdateDependences(shape, "", id)
        AssignShapeText(shape)
    End Sub

    Private Sub ThisAddIn_BeforeShapeCreate(ByVal shape As Shape, ByVal isDeclare As Boolean) Handles Me.BeforeShapeCreate
        CleanPropertiesPrompts(shape)
        Dim shapeName As String = ShapeList.GetShapeType(shape).ToUpper
        If shapeName = "SEIZE" OrElse shapeName = "PLAN" Then
            ' An empty duration defaults to 0.
            If shape.Cells("Prop.duration").ResultStr(0) = "" Then
                shape.Cells("Prop.duration").Formula = "0"
            End If
        ElseIf shapeName = "DECLARE RESOURCE" Then
            ' A resource starts with at least one unit.
            If shape.Cells("Prop.units").Result(0) < 1 Then
                shape.Cells("Prop.units").Formula = "1"
            End If
        ElseIf shapeName = "ASSIGN" Then
            shape.Cells("Prop.id").Formula = """"""
        ElseIf shapeName = "INSERT" Then
            shape.Cells("Prop.priority.Type").Formula = "4"
        End If
    End Sub

    'Prevents declare shapes from being created in pages other than pages(1) and also validates if the needed declare is present
    Private Sub ThisAddIn_AfterShapeCreate(ByVal shape As Shape, ByVal isDeclare As Boolean) Handles Me.AfterShapeCreate

        Dim shapeName As String = ShapeList.GetShapeType(shape).ToUpper
        If Not isDeclare Then
            Dim parentName As String = Nothing
            Select Case ShapeList.GetShapeType(shape).ToUpper
                Case "PLAN", "EVENT"
                    parentName = "DECLARE EVENT"
                Case "INSERT", "REMOVE", "QUEUE EMPTY"
                    parentName = "DECLARE QUEUE"
                Case "SEIZE", "RELEASE", "RESOURCE FREE"
                    parentName = "DECLARE RESOURCE"
                Case "ASSIGN", "IDENTIFY"
                    parentName = "DECLARE GVAR"
            End Select
            Dim deleted As Boolean = False
            ' A new statement shape needs at least one declare of the type it refers to, counted
            ' even if that declare has no id yet. The check is skipped while systemCreated is
            ' False, so a new file is not stripped while it is built.
            If Not parentName Is Nothing AndAlso VariableCount(parentName) = 0 Then
                If systemCreated Then
                    deleted = True
                    shape.Delete()
                    MsgBox(String.Format("Before create an '{0}' shape you must have at least one '{1}'.", shapeName, parentName), vbExclamation)
                End If
            End If
            If Not deleted Then
                ' Text and drop-downs are set only for a shape that still exists.
                AssignShapeText(shape)
                ComboBoxDefaults(shape)
            End If
        Else
            ' Declare shapes other than variables must sit on the first page. Variables may sit on
            ' any page and are then local to it.
            If shape.ContainingPage Is Application.ActiveDocument.Pages.Item(1) OrElse shapeName.Contains("GVAR") Then
                AssignShapeText(shape)
            Else
                shape.Delete()
                MsgBox(String.Format("The shape '{0}' must be on the very first page.", shapeName), vbExclamation)
            End If
        End If

    End Sub

    ' This happens before a shape is deleted. If it's a declare shape, handle the removal (if necessary) 
    ' and update the list.
    Private Sub Application_BeforeShapeDelete(ByVal Shape As Microsoft.Office.Interop.Visio.Shape) Handles Application.BeforeShapeDelete
        If IsBSFSimulation() = False Then
            ' Do not respond to Visio changes in non-simulations.
            Exit Sub
        End If
        If ShapeList.GetShapeType(Shape).ToUpper.Contains("DECLARE") = True Then
            ' A declare shape has been removed.
            If declareList.ContainsKey(Shape) Then
                'The key was found
                ' Declare! Check whether can completely remove the declare shape.
                Dim cancel As Boolean = False
                Dim [declare] As String = declareList(Shape) ' Determine the item in the list.
                RaiseEvent BeforeDeclareDelete(Shape, [declare], cancel)
                If cancel = False Then
                    ' Removed before AfterDeclareDeleted so the rebuilt lists no longer contain
                    ' the id.
                    declareList.Remove(Shape)
                    ' Dependents are updated only for a declare that had an id, since one without
                    ' an id was never offered in any list.
                    If Not [declare] Is Nothing AndAlso [declare].Trim.Length > 0 Then
                        RaiseEvent AfterDeclareDeleted(Shape, [declare])
                    End If

                End If

            Else
                ' Oops! The shape was not found.
            End If

        End If
    End Sub

    ' This method is called whenever a specific cell is changed. It is only used in VBS Simulation files,
    ' to properly update the declare shapes, the lists and the shape texts.
    Private Sub Application_CellChanged(ByVal cell As Microsoft.Office.Interop.Visio.Cell) Handles Application.CellChanged
        If IsBSFSimulation() = False Then
            ' Do not respond to Visio changes in non-simulations.
            Exit Sub
        End If
        Dim cellFlag As Integer
        Dim cancelDeclareChange As Boolean
        Dim declareFormula As String
        Dim listDeclare As String
        If cell.Section = VisSectionIndices.visSectionProp Then
            ' Someone changes the property values of the shapes.
            ' Is changed a declare shape?
            If ShapeList.GetShapeType(cell.Shape).ToUpper.Contains("DECLARE") AndAlso cell.Name = "Prop.id" Then
                ' Is changed a 'Prop.ID' cell?
                ' Time to change things up.
                cellFlag = 0 ' Empty.
                cancelDeclareChange = False
                listDeclare = Nothing
                ' Every double quote is stripped, not only the enclosing pair, so the id that is
                ' compared and stored never contains a quote. A formula "Q1" gives Q1.
                declareFormula = cell.Formula.Replace("""", "")
                ' Check whether the specific declare entry exists in the list.
                If declareList.ContainsKey(cell.Shape) = True Then
                    ' The name of declare entry was found.
                    listDeclare = declareList(cell.Shape)
                End If

                ' A Nothing value in declareList means the declare was added without an id, so its
                ' first id goes through the same check as a brand-new declare.
                If listDeclare Is Nothing Then
                    ' Cell changed and the shape is a declare shape but the key was not found.
                    ' A new entry in a declare shape is added.
                    cellFlag = 0
                    ' An id left empty has nothing to check, so a rejected first id is not checked again.
                    cancelDeclareChange = (declareFormula = "")
                    If Not cancelDeclareChange Then RaiseEvent BeforeDeclareChanged(cell.Shape, Nothing, declareFormula, cancelDeclareChange)
                Else
                    ' Cell changed and the shape is a declare shape and the key WAS found!
                    If declareFormula = "" Then
                        ' Someone wants to DELETE the name of declare shape! (declareFormula is empty).
                        cellFlag = 1
                        RaiseEvent BeforeDeclareDelete(cell.Shape, listDeclare, cancelDeclareChange)
                    Else ' declare formula was not empty!
                        cellFlag = 2
                        ' The comparison ignores case. An edit that only changes case, such as
                        ' Queue1 to QUEUE1, counts as no change, and the cell is written back to
                        ' the stored Queue1.
                        If String.Compare(listDeclare, declareFormula, True) <> 0 Then
                            ' Someone wants to CHANGE the name of a declare entry.
                            RaiseEvent BeforeDeclareChanged(cell.Shape, listDeclare, declareFormula, cancelDeclareChange)
                        Else
                            'Nothing to do
                            cancelDeclareChange = True
                        End If
                    End If

                End If

                If cancelDeclareChange = False Then
                    'Change the values according to the cell change.
                    If cellFlag = 1 Then
                        'Declare shape was completely deleted.
                        declareList.Remove(cell.Shape)
                        ' The entry is already removed, so the drop-downs rebuilt by
                        ' AfterDeclareDeleted no longer offer the cleared id, and references to it
                        ' are blanked.
                        RaiseEvent AfterDeclareDeleted(cell.Shape, listDeclare)
                    Else
                        'Declare shape was added or compeltely changed.
                        ' Update the Dictionary where the KEY stores the shape object and the VALUE stores the string id.
                        declareList(cell.Shape) = declareFormula
                        RaiseEvent AfterDeclareChanged(cell.Shape, listDeclare, declareFormula)
                    End If
                Else
                    ' Restores the last accepted id after a rejected or case-only edit. If the
                    ' shape never had an accepted id, listDeclare is Nothing and the cell becomes
                    ' an empty string literal.
                    cell.Formula = String.Format("""{0}""", listDeclare)
                End If


            Else
                ' Is not a declare shape
                RaiseEvent AfterShapeChange(cell.Shape)
            End If
        End If
    End Sub

    'Connectors are invalid
    Private Sub Application_ConnectionsAdded(ByVal Connects As Microsoft.Office.Interop.Visio.Connects) Handles Application.ConnectionsAdded
        Dim name As String = Connects.ToSheet.NameU
        If IsBSFSimulation() = True Then
            ' Only a warning is shown, and the connection stays.
            If name.Contains("DECLARE") Then
                MsgBox(String.Format("The shape '{0}' can't have connectors. Please delete the connection.", name), vbExclamation)
            End If
        End If
    End Sub

    'Checks if a new document was created not opened
    Private Sub Application_DocumentChanged(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles Application.DocumentChanged
        ' systemCreated follows whether the active document is a simulation. declareList is
        ' rebuilt only when switching into a simulation from a non-simulation, or after a new file
        ' was created.
        If systemCreated = False AndAlso IsBSFSimulation() Then
            InitializeSystem()
        Else
            'opened on other file type or some simulation while the app is running
            systemCreated = IsBSFSimulation()
        End If
    End Sub

    'Check if a BSF document was opened
    Private Sub Application_DocumentOpened(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles Application.DocumentOpened
        ' Only drawings count, so opening a stencil does not initialize anything.
        If doc.Type = VisDocumentTypes.visTypeDrawing Then
            If systemCreated = False AndAlso IsBSFSimulation() Then
                InitializeSystem()
            End If
        End If
    End Sub

    ' This method is fired whenever a shape is added.
    Private Sub Application_ShapeAdded(ByVal shape As Microsoft.Office.Interop.Visio.Shape) Handles Application.ShapeAdded
        If IsBSFSimulation() = False Then

            Return
        End If
        ' Simulation Category is TRUE.
        If ShapeList.GetShapeType(shape).ToUpper.Contains("DECLARE") Then
            ' Handle a declare shape.
            Dim testFlag As Integer = 0
            Dim cancelDeclareChange As Boolean = False
            Dim declareFormula As String = shape.Cells("Prop.id").Formula.Replace("""", "") ' Was added a NEW declare shape. 
            ' BeforeShapeCreate runs first, so defaults and cleared prompts are in place before
            ' validation and text.
            RaiseEvent BeforeShapeCreate(shape, (declareFormula.Length > 0))
            If declareFormula.Length > 0 Then
                RaiseEvent BeforeDeclareChanged(shape, Nothing, declareFormula, cancelDeclareChange)
            Else
                testFlag = 1
            End If
            If Not cancelDeclareChange Then
                ' Was added a NEW declare shape. 
                If (declareFormula.Length > 0) Then
                    ' Dictionary.Add throws if the shape is already a key.
                    declareList.Add(shape, declareFormula)
                Else
                    ' A declare without an id is still tracked, with Nothing, so that CellChanged
                    ' handles its first id as new and VariableCount includes it.
                    declareList.Add(shape, Nothing)
                End If
                If testFlag = 0 Then
                    RaiseEvent AfterDeclareChanged(shape, Nothing, declareFormula)
                End If
                RaiseEvent AfterShapeCreate(shape, True)

            Else

                ' A rejected id leaves the shape on the page, tracked without an id. The cell
                ' change that cleared the id may have tracked it already.
                declareList(shape) = Nothing
                shape.Cells("Prop.id").Formula = ""
                RaiseEvent AfterShapeCreate(shape, True)
            End If
        Else
            ' Is a NORMAL shape other than declare.
            RaiseEvent BeforeShapeCreate(shape, False)


            RaiseEvent AfterShapeCreate(shape, False)
        End If

    End Sub

#End Region

#Region "Other Events"

    Private Sub aboutVBSButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles aboutVBSButton.Click
        Dim aboutForm As New AboutVBS()
        aboutForm.ShowDialog()
    End Sub

#End Region

#End Region

End Class

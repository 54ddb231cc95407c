Imports Visio = Microsoft.Office.Interop.Visio

Public Class NewSimulation

    Private visioApp As Visio.Application

    Private newDocument As Visio.Document
    ''' <summary>
    ''' Six slots (0 to 5), matching StencilEnum. stencilNames must not have more than six entries.
    ''' </summary>
    Private stencilDocument(5) As Visio.Document

    'The objects are placed at (7, lastYPos) => declared on the right side
    '                          (4, 11) => Events (if created through the FILE|NEW menu button)
    Private lastYPos As Double = 11

    'Types of objects in the stencils
    Private Enum ObjectTypeEnum
        ''' <summary>
        ''' These values are also used as indexes into stencilDocument (see DeclareObject), so they
        ''' must stay equal to the matching StencilEnum members.
        ''' </summary>
        [Event] = 1
        Queue = 2
        Resource = 3
        Variable = 4
    End Enum

    'Stencils used in the model (IMPORTANT: keep this in the same order as "stencilNames" from SharedCode)
    Private Enum StencilEnum
        Main = 0
        [Event] = 1
        Queue = 2
        Resource = 3
        Expert = 4
        Links = 5
    End Enum

    Public Sub New(ByVal app As Visio.Application)
        InitializeComponent()
        visioApp = app
    End Sub

    '   Creates a new VBS project file
    Public Sub CreateFile()
        Cursor = Cursors.WaitCursor
        'This creates a new document (Visio sets its own name)
        newDocument = visioApp.Documents.Add("")
        newDocument.Title = txtName.Text
        newDocument.Category = visioCategory
        simName = txtName.Text

        'Open all the used stencils
        AddStencils()
        ' Without them there is nothing to drop; AddStencils has said why.
        If stencilDocument(StencilEnum.Links) Is Nothing Then
            Cursor = Cursors.Default
            Exit Sub
        End If

        'Add the events, resources and queues
        AddEvents()
        ' AddStencils must run first, since every drop looks up a master in stencilDocument.
        ' Declarations stack down the right column in this call order: events first, then
        ' resources, queues, system variables and seeds.
        AddResources()
        AddQueues()
        AddSystem()
        AddSeeds()

        Cursor = Cursors.Default
    End Sub

    '   Create shape from a VBS stencil (Local Stencil or Base Stencil)
    Private Function CreateShape(ByVal pageSheet As Visio.Shape, ByVal stencilType As StencilEnum, ByVal shapeName As String, _
      Optional ByVal x As Double = 0, Optional ByVal y As Double = 0) As Visio.Shape

        Return pageSheet.Drop(stencilDocument(stencilType).Masters(shapeName), x, y)
    End Function

    Private Function DeclareObject(ByVal objectType As ObjectTypeEnum, Optional ByVal x As Double = 0, Optional ByVal y As Double = 0) As Visio.Shape
        Dim newShape As Visio.Shape = Nothing
        Dim shapeName As String
        Select Case objectType
            Case ObjectTypeEnum.Event : shapeName = "DECLARE EVENT"
            Case ObjectTypeEnum.Queue : shapeName = "DECLARE QUEUE"
            Case ObjectTypeEnum.Resource : shapeName = "DECLARE RESOURCE"
            Case Else : shapeName = "DECLARE GVAR"
        End Select

        'If the Y position is set to zero (means that coodinates was not defined by the user)
        If y = 0 Then
            'If the the program is adding objects from no-empty text fields (AddX)
            y = lastYPos
            ' Each declaration has its height set to 0.35, so a step of 0.42 leaves a 0.07 gap.
            ' For example, the first is placed at 11, the second at 10.58 and the third at 10.16.
            ' A caller can never ask for y = 0 itself, because zero means "next free slot".
            lastYPos -= 0.42
        End If
        ' The stencil is indexed with an ObjectTypeEnum value, not a StencilEnum one, so both
        ' enums must keep equal numbers: Event, Queue and Resource match their stencils, and
        ' Variable (4) picks the Expert stencil. Shapes go on page 1 of the active document, not
        ' on newDocument by reference.
        newShape = visioApp.ActiveDocument.Pages(1).PageSheet.Drop(stencilDocument(objectType).Masters(shapeName), x, y)
        newShape.Cells("Height").Formula = "0.35"
        DeclareObject = newShape
    End Function

    Private Sub AddStencils()
        Dim path As String = AppDir()
        ' A missing or empty AppDir gives Nothing or "", both equal to "" here.
        If path <> "" Then
            Dim stencilName As String
            For i As Integer = 0 To stencilNames.GetUpperBound(0)
                stencilName = stencilNames(i)
                stencilDocument(i) = visioApp.Documents.OpenEx(String.Format("{0}\stc\{1}.vss", path, stencilName), CType(Visio.VisOpenSaveArgs.visOpenDocked, Short))
            Next
        Else
            MsgBox("Error acessing the 'AppDir' in the registry.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub AddSystem()
        Dim pageSheet As Visio.Shape = newDocument.Pages(1).PageSheet
        Dim arrow As Visio.Master = stencilDocument(StencilEnum.Links).Masters("Arrow")
        Dim arrowT As Visio.Master = stencilDocument(StencilEnum.Links).Masters("Arrow (T)")
        Dim arrowF As Visio.Master = stencilDocument(StencilEnum.Links).Masters("Arrow (F)")

        ' The raw text becomes a formula, which relies on the numeric check done in btnOk_Click.
        Dim simulationLength As Visio.Shape = DeclareVariable("SimLength", True, txtTime.Text)
        Dim time As Visio.Shape = DeclareVariable("SimTime", True, "0")
        Dim eventName As Visio.Shape = DeclareVariable("EventName", False, "")


        Dim eventTime As Visio.Shape = DeclareVariable("EventTime", True, "0")
        Dim duration As Visio.Shape = DeclareVariable("Duration", True, "0")

        Dim start As Visio.Shape = CreateShape(pageSheet, StencilEnum.Main, "MAIN", 4.5, 8.5)
        Dim planEvent As Visio.Shape = CreateShape(pageSheet, StencilEnum.Event, "PLAN")
        Dim identifyEvent As Visio.Shape = CreateShape(pageSheet, StencilEnum.Event, "IDENTIFY")
        Dim decide As Visio.Shape = CreateShape(pageSheet, StencilEnum.Expert, "DECIDE")
        Dim report As Visio.Shape = CreateShape(pageSheet, StencilEnum.Main, "REPORT")
        Dim exec As Visio.Shape = CreateShape(pageSheet, StencilEnum.Event, "EXECUTE")
        Dim returnShape As Visio.Shape = CreateShape(pageSheet, StencilEnum.Main, "RETURN")
        Dim assign As Visio.Shape = CreateShape(pageSheet, StencilEnum.Expert, "ASSIGN")
        ' The flowchart is MAIN, PLAN, IDENTIFY, then DECIDE. False leads to REPORT and RETURN.
        ' True leads to ASSIGN, then EXECUTE, and back to IDENTIFY, which forms the event loop.
        start.AutoConnect(planEvent, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrow)
        planEvent.AutoConnect(identifyEvent, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrow)
        identifyEvent.AutoConnect(decide, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrow)
        decide.AutoConnect(report, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrowF)
        decide.AutoConnect(assign, Visio.VisAutoConnectDir.visAutoConnectDirLeft, arrowT)
        assign.AutoConnect(exec, Visio.VisAutoConnectDir.visAutoConnectDirLeft, arrow)
        ' IDENTIFY already exists, so no direction is given and this only draws the loop-back
        ' connector.
        exec.AutoConnect(identifyEvent, Visio.VisAutoConnectDir.visAutoConnectDirNone, arrow)
        report.AutoConnect(returnShape, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrow)

        newDocument.Pages(1).Name = "Main"

        With planEvent
            ' The triple quotes produce the string literal "0" in the cell.
            .Cells("Prop.duration").Formula = """0"""

            'Set 'Id' and 'Units' (only for resources)
            If grdEvents.Rows.Count > 1 AndAlso _
              grdEvents.Rows(0).Cells(0).Value.ToString.Length > 0 Then

                .Cells("Prop.id").Formula = String.Format("""{0}""", grdEvents.Rows(0).Cells(0).Value.ToString)
            End If
        End With

        With decide
            .Cells("Prop.comparer").Formula = """<="""
            ' Copying the Prop.id formulas passes the quoted variable names, so the test reads
            ' EventTime <= SimLength.
            .Cells("Prop.arg1").Formula = eventTime.Cells("Prop.id").Formula
            .Cells("Prop.arg2").Formula = simulationLength.Cells("Prop.id").Formula
        End With

        With identifyEvent
            .Cells("Prop.id").Formula = eventName.Cells("Prop.id").Formula
            .Cells("Prop.time").Formula = eventTime.Cells("Prop.id").Formula
        End With

        With assign
            ' SimTime is set to EventTime before the event is executed.
            .Cells("Prop.id").Formula = time.Cells("Prop.id").Formula
            .Cells("Prop.operator").Formula = """assign"""
            .Cells("Prop.arg1").Formula = eventTime.Cells("Prop.id").Formula
        End With
    End Sub

    Private Function DeclareVariable(ByVal name As String, ByVal numeric As Boolean, ByVal value As String) As Visio.Shape
        Dim newShape As Visio.Shape = DeclareObject(ObjectTypeEnum.Variable, 7)
        With newShape
            .Cells("Prop.id").Formula = String.Format("""{0}""", name)
            If numeric Then
                .Cells("Prop.type").Formula = """numeric"""
                ' Numeric values go in unquoted as a formula, so "1000" becomes 1000. Alphanumeric
                ' values are quoted, so "abc" becomes "abc" as a string literal.
                .Cells("Prop.value").Formula = value
            Else
                .Cells("Prop.type").Formula = """alphanumeric"""
                .Cells("Prop.value").Formula = String.Format("""{0}""", value)
            End If
        End With
        DeclareVariable = newShape
    End Function

    Private Sub AddSeeds()
        ' Only rows with a name count as seeds. When there are none, a single SimSeed between 1
        ' and 3147 is declared.
        Dim seedCount As Integer = 0
        For Each row As System.Windows.Forms.DataGridViewRow In grdSeeds.Rows
            If row.Cells(0).Value IsNot Nothing Then
                seedCount += 1
                DeclareVariable(row.Cells(0).Value.ToString, True, row.Cells(1).Value.ToString)
            End If
        Next
        'Add a default seed
        If seedCount = 0 Then DeclareVariable("SimSeed", True, New Random().Next(1, 3148).ToString)
    End Sub

    '   Add all the events (each one has its own page)
    Private Sub AddEvents()
        For Each row As System.Windows.Forms.DataGridViewRow In grdEvents.Rows
            ' Rows with no name, such as the new-row placeholder, are skipped. Names are trimmed
            ' before use.
            If row.Cells(0).Value IsNot Nothing Then AddEventHelper(row.Cells(0).Value.ToString.Trim)
        Next
    End Sub

    '   Adds ONE event
    Private Sub AddEventHelper(ByVal name As String)
        ' Pages.Add appends, so page 1 stays the main page that DeclareObject and AddSystem draw
        ' on.
        Dim newPage As Visio.Page = newDocument.Pages.Add()
        Dim arrow As Visio.Master = stencilDocument(StencilEnum.Links).Masters("Arrow")
        ' The declaration goes in the page 1 column, while the event's own flowchart goes on the
        ' new page.
        Dim varShape As Visio.Shape = DeclareObject(ObjectTypeEnum.Event, 7)
        Dim eventShape As Visio.Shape = CreateShape(newPage.PageSheet, StencilEnum.Main, "EVENT", 4, 11)
        Dim returnShape As Visio.Shape = CreateShape(newPage.PageSheet, StencilEnum.Main, "RETURN")
        newPage.Name = name
        ChangePropertyValue(varShape, "id", name)
        ChangePropertyValue(eventShape, "id", name)
        eventShape.AutoConnect(returnShape, Visio.VisAutoConnectDir.visAutoConnectDirDown, arrow)
    End Sub

    '   Adds all the resources
    Private Sub AddResources()
        Dim name As String
        Dim tmpShape As Visio.Shape
        For Each row As System.Windows.Forms.DataGridViewRow In grdResources.Rows
            If row.Cells(0).Value IsNot Nothing Then
                name = row.Cells(0).Value.ToString.Trim
                tmpShape = DeclareObject(ObjectTypeEnum.Resource, 7)
                ChangePropertyValue(tmpShape, "id", name)
                ' The capacity cell always has a value, because it defaults to 1 when the row is
                ' added and must be at least 1.
                ChangePropertyValue(tmpShape, "units", CDbl(row.Cells(1).Value))
            End If
        Next
    End Sub

    '   Adds all the queues
    Private Sub AddQueues()
        Dim name As String
        Dim tmpShape As Visio.Shape
        For Each row As System.Windows.Forms.DataGridViewRow In grdQueues.Rows
            If row.Cells(0).Value IsNot Nothing Then
                name = row.Cells(0).Value.ToString.Trim
                tmpShape = DeclareObject(ObjectTypeEnum.Queue, 7)
                ChangePropertyValue(tmpShape, "id", name)
            End If
        Next
    End Sub

    '   Changes the text of a VBS property.
    Private Sub ChangePropertyValue(ByVal shape As Visio.Shape, ByVal name As String, ByVal value As String)
        Dim propertyCell As Visio.Cell = shape.Cells(String.Format("Prop.{0}", name))
        ' For example, "Server" becomes ="Server". The Double overload below writes 2 as =2
        ' instead.
        propertyCell.Formula = String.Format("=""{0}""", value)
    End Sub

    '   Changes the value of a VBS property
    Private Sub ChangePropertyValue(ByVal shape As Visio.Shape, ByVal name As String, ByVal value As Double)
        Dim propertyCell As Visio.Cell = shape.Cells(String.Format("Prop.{0}", name))
        propertyCell.Formula = String.Format("={0}", value)
    End Sub

    '   Returns ture if the name is already in use by an declared object
    Private Function NameInUse(ByVal gridToCheck As System.Windows.Forms.DataGridView, ByVal nameToCheck As String, ByVal excludeRow As Integer) As Boolean
        NameInUse = False
        For Each row As System.Windows.Forms.DataGridViewRow In gridToCheck.Rows
            ' Values that are not strings are ignored.
            Dim nameInGrid As String = TryCast(row.Cells(0).Value, String)
            ' The comparison ignores case and skips the row being edited, so re-entering a cell's
            ' own value is accepted. Only the grid passed in is scanned.
            If row.Index <> excludeRow AndAlso nameInGrid IsNot Nothing AndAlso String.Compare(nameInGrid.Trim, nameToCheck, True) = 0 Then
                NameInUse = True
                Exit For
            End If
        Next
    End Function

    '   Shows a Msgbox if the name is not valid (Null, dupplicated,...)
    Private Sub ValidateName(ByVal sender As System.Windows.Forms.DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        If e.FormattedValue Is Nothing OrElse e.FormattedValue.ToString.Length = 0 Then
            'Do nothing. If the name is not valid, will cause an error when adding to Visio document.
        Else
            Dim nameToValidate As String = e.FormattedValue.ToString.Trim
            If VBSInterop.GlobalCode.NameIsValid(nameToValidate) Then
                If NameInUse(sender, nameToValidate, e.RowIndex) Then
                    e.Cancel = True
                    MsgBox(String.Format("The name '{0}' is already in use.", nameToValidate), MsgBoxStyle.Exclamation)
                End If
            Else
                e.Cancel = True
                MsgBox("Please enter a valid name.", MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    '   Shows a Msgbox if the value is not valid (null, zero, negative,...)
    Private Sub ValidateNumber(ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        ' OrElse makes sure CDec only runs on numeric input. Anything below 1 is rejected,
        ' including 0.5; 1.5 is accepted.
        If e.FormattedValue Is Nothing OrElse Not IsNumeric(e.FormattedValue) OrElse CDec(e.FormattedValue) < 1 Then
            e.Cancel = True
            MsgBox("Please enter a numeric value greater than zero.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    '   Makes 'enter' accept the dialog on the txtName Text Field.
    Private Sub txtName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' As the Ok button does: the dialog closes with OK only when the length is a number.
            btnOk.PerformClick()
        End If
    End Sub

    '   Validate some user inputs (names and numbers)
    Private Sub grdEvents_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdEvents.CellValidating
        ValidateName(sender, e)
    End Sub

    Private Sub grdQueues_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdQueues.CellValidating
        ValidateName(sender, e)
    End Sub

    'Set the default resource unit as one
    Private Sub grdResources_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles grdResources.RowsAdded
        ' This also fills the new-row placeholder. Only the row at e.RowIndex is set, even when
        ' e.RowCount is above 1.
        grdResources.Rows(e.RowIndex).Cells(1).Value = 1
    End Sub

    ' Mono raises no RowsAdded for a row that the user adds, only UserAddedRow.
    Private Sub grdResources_UserAddedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles grdResources.UserAddedRow
        e.Row.Cells(1).Value = 1
    End Sub

    Private Sub grdResources_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdResources.CellValidating
        If e.ColumnIndex = 0 Then
            ValidateName(sender, e)
        Else
            ValidateNumber(e)
        End If
    End Sub

    Private Sub grdSeeds_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdSeeds.CellValidating
        If e.ColumnIndex = 0 Then
            ValidateName(sender, e)
        Else
            ValidateNumber(e)
        End If
    End Sub

    Private Sub grdSeeds_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles grdSeeds.RowsAdded
        ' Next's upper bound is exclusive, so seeds fall between 1 and 32767.
        grdSeeds.Rows(e.RowIndex).Cells(1).Value = New Random().Next(1, 32768)
    End Sub

    Private Sub grdSeeds_UserAddedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles grdSeeds.UserAddedRow
        e.Row.Cells(1).Value = New Random().Next(1, 32768)
    End Sub

    '   Ckek if the time length is a number
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If txtTime.Text.Length > 0 AndAlso IsNumeric(txtTime.Text) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("Please enter a numerical value.", MsgBoxStyle.Exclamation)
            txtTime.Focus()
        End If
    End Sub

End Class

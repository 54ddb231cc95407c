' Compiles the flowchart pages held by a DocumentProcessor into the text of a script module, and
' reports problems to the processor's shared debug list. Declaration shapes on the first page are
' read first and fill the name lists for variables, queues, resources and events. Each page is
' then turned into one procedure by walking its way list and mapping each shape to a code line.
' Every name check during generation reads those lists, so declarations must be processed before
' any page body. The declarations, the Init body and the procedures are finally joined into one
' module.
Imports VBSHelperLibrary
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' Turns the pages held by a DocumentProcessor into one script module. All the work runs in the
''' constructor, so Text and HaveErrors can be read as soon as the object exists.
''' </summary>
Public NotInheritable Class CodeComposer

#Region " Declarations "
    ''' <summary>
    ''' Source of the pages (Containers), block names, the debug list and the CompactCode setting,
    ''' read only while Process runs.
    ''' </summary>
    Private dp As DocumentProcessor

    ''' <summary>
    ''' Name registries: variableList holds module-level variables, varLocalList holds the locals of
    ''' the event procedure being built, and methodList holds procedure names already emitted so
    ''' none is written twice.
    ''' </summary>
    Private variableList, varLocalList, eventList, methodList, queueList, resourceList As List(Of String)
    ''' <summary>
    ''' sbVariables collects the module-level declarations, sbVariablesInit and sbObjects collect
    ''' the statements that end up inside Init, and sbMethods collects every generated procedure in
    ''' emission order.
    ''' </summary>
    Private sbVariables, sbVariablesInit, sbObjects, sbMethods As Text.StringBuilder

    ''' <summary>
    ''' Name of the page being processed, attached to every error and warning. During the
    ''' declaration pass it is the first page's name.
    ''' </summary>
    Private pageName As String = Nothing
    ''' <summary>
    ''' The debug list is shared with the DocumentProcessor, so this count is the baseline that
    ''' HaveErrors compares against.
    ''' </summary>
    Private errosBefore As Integer = 0
    Private debugList As DebugList = Nothing
    ''' <summary>
    ''' Final module text built at the end of Process and exposed through Text.
    ''' </summary>
    Private scriptText As String = Nothing

    ''' <summary>
    ''' Last Identify shape generated. A later Execute shape reads its id property to know which
    ''' variable to dispatch on. It is not reset between pages.
    ''' </summary>
    Private identifyShape As Visio.Shape = Nothing
#End Region

    Public Sub New(ByVal dp As DocumentProcessor)
        Me.dp = dp
        ' The baseline is taken before Process adds anything, so errors already on the shared list
        ' do not count toward HaveErrors.
        errosBefore = dp.DebugList.Errors.Count
        debugList = dp.DebugList

        eventList = New List(Of String)
        resourceList = New List(Of String)
        queueList = New List(Of String)
        variableList = New List(Of String)
        varLocalList = New List(Of String)
        methodList = New List(Of String)

        sbVariables = New Text.StringBuilder
        sbVariablesInit = New Text.StringBuilder
        sbObjects = New Text.StringBuilder
        sbMethods = New Text.StringBuilder

        ' Must run last, after every list and builder above exists, because Process and its
        ' helpers use them all.
        Process()
    End Sub

    Private Sub Process()
        ' The first container is treated as the main page. Its unconnected shapes are where
        ' declaration shapes are looked for.
        Dim disconnected As ShapeList = dp.Containers(0).Disconnected
        Dim names() As String = dp.Blocks.Filter(BlockTypeEnum.Declarator).GetNames()
        Dim decisions() As String = dp.Blocks.Filter(BlockTypeEnum.Decision).GetNames()
        pageName = dp.Containers(0).Name
        ' This is set through the class name, so it is a shared setting. It stays in force for
        ' later VBCodeSyntaxe calls made outside this composer as well.
        VBCodeSyntaxe.CompactConditions = dp.CompactCode

        ' Declaration pass: only unconnected shapes whose names match declarator blocks are
        ' considered. Any other type not listed below is ignored.
        For Each shape As Visio.Shape In disconnected.Filter(names)
            Select Case ShapeList.GetShapeType(shape).ToUpper
                Case "DECLARE GVAR" : DeclareVariable(shape)
                Case "DECLARE RESOURCE" : DeclareResource(shape)
                Case "DECLARE QUEUE" : DeclareQueue(shape)
                Case "DECLARE EVENT" : DeclareEvent(shape)
            End Select
        Next

        ' Page pass: container 0 becomes Main, and every later container becomes an event
        ' procedure named by its start shape's id.
        For i As Integer = 0 To dp.Containers.Length - 1

            With dp.Containers(i)
                ' The start shape type searched for depends on position, so a MAIN start on a
                ' later page or an EVENT start on page 0 is not picked up as a start.
                Dim typeSearch As String = If(i = 0, "MAIN", "EVENT")
                Dim wayList As WayList = .Connections.GetWayList(typeSearch, decisions, "ARROW (T)")
                pageName = .Name
                ' A page with no ways, a first way that is not a NormalWay, or no start shape
                ' gets only a warning. It adds no error and does not change HaveErrors.
                If wayList.Count > 0 AndAlso TypeOf (wayList(0)) Is NormalWay Then
                    Dim firstBlock As NormalWay = CType(wayList(0), NormalWay)
                    If firstBlock.Shape IsNot Nothing Then
                        ' The page's own unconnected shapes are passed so CreateMethod can read
                        ' the local variable declarations of an event page.
                        CreateMethod(i > 0, wayList, .Disconnected)
                    Else
                        AddErrorInvalidStartOrEmptyPage()
                    End If
                Else
                    AddErrorInvalidStartOrEmptyPage()
                End If
            End With

        Next

        'Create a method for each declared event
        For Each evtName As String In eventList
            ' Declared events with no modeled page still get an empty procedure. This means a call
            ' emitted by ExecuteEvent has a procedure to reach. Events that were modeled are
            ' skipped through methodList.
            Dim name As String = VBCodeSyntaxe.NormalizeMethodName(evtName)
            If Not methodList.ContainsInsensitive(name) Then
                methodList.Add(name)
                sbMethods.AppendLine(VBCodeSyntaxe.CreateProcedure(name))
            End If
        Next

        Dim sb As New Text.StringBuilder

        ' Module layout: the Simulation field comes first, then the declared variables, then all
        ' procedures.
        sb.AppendLine(VBCodeSyntaxe.DeclareVariable("Simulation", VBCodeSyntaxe.VariableVisibilityEnum.Private, "BSFSimulation", ""))
        sbVariablesInit.AppendLine(VBCodeSyntaxe.Assign("Simulation", "New BSFSimulation()"))
        sb.AppendLine(sbVariables.ToString)
        sb.AppendLine()
        sb.AppendLine(sbMethods.ToString)

        ' Two Imports lines and a blank line are prefixed to the normalized module, which is
        ' always named Module1.
        scriptText = VBCodeSyntaxe.Imports("BSFLibrary") & ControlChars.NewLine & VBCodeSyntaxe.Imports("Microsoft.VisualBasic") & ControlChars.NewLine & ControlChars.NewLine & VBCodeSyntaxe.Normalize(VBCodeSyntaxe.CreateModule("Module1", sb.ToString))
    End Sub

    ''' <summary>
    ''' Builds Init from the statements collected during the declaration pass. It is called only
    ''' from CreateMainMethod, so Init exists only when the main page has a valid start.
    ''' </summary>
    Private Sub CreateInitMethod()
        Dim sbInit As New Text.StringBuilder
        ' Registered so a declared event that normalizes to "Init" does not get a second Init
        ' procedure in the loop at the end of Process.
        methodList.Add("Init")

        sbInit.AppendLine(VBCodeSyntaxe.Assign("Simulation", "New BSFSimulation()"))
        sbInit.AppendLine(VBCodeSyntaxe.Assign("BSFSimulation.DecimalDigits", "0"))
        ' Gives each declared variable its initial value, e.g. Max_<resource> set to its unit
        ' count.
        sbInit.AppendLine(sbVariablesInit.ToString)
        ' Initialize calls for every declared queue and resource.
        sbInit.AppendLine(sbObjects.ToString)
        sbMethods.AppendLine(VBCodeSyntaxe.CreateProcedure("Init", sbInit.ToString))
    End Sub

    Private Function IsEventModeled(ByVal name As String) As Boolean
        Dim isModeled As Boolean = False
        For i As Integer = 1 To dp.Containers.Length - 1
            With dp.Containers(i)
                If .Starters.Count > 0 AndAlso _
                    String.Compare(.Starters(0).Cells("Prop.id").ResultStr(0), name, True) = 0 Then
                    isModeled = True
                    Exit For
                End If
            End With
        Next
        Return isModeled
    End Function

    ''' <summary>
    ''' Generates one procedure for a page. The first way is already known to be a NormalWay with a
    ''' start shape, because Process checks this before calling.
    ''' </summary>
    Private Sub CreateMethod(ByVal isEvent As Boolean, ByVal wayList As WayList, ByVal variables As ShapeList)
        Dim eventName As String = Nothing

        Dim shapeMain As Visio.Shape = DirectCast(wayList(0), NormalWay).Shape

        If isEvent Then
            ' For event pages, the procedure name comes from the start shape's id property, not
            ' from the page name.
            eventName = ShapeList.GetProperties(shapeMain).Item("id")
        Else
            eventName = "Main"
        End If

        If isEvent Then
            ' An event page is generated only if its id is non-empty, is in the declared event
            ' list, and no procedure with the normalized name has been emitted yet. Each failing
            ' case adds one error and emits nothing for the page.
            If eventName.Length > 0 Then
                If eventList.ContainsInsensitive(eventName) Then
                    Dim methodName As String = VBCodeSyntaxe.NormalizeMethodName(eventName)
                    If Not methodList.ContainsInsensitive(methodName) Then
                        Dim sb As New Text.StringBuilder

                        ' Locals are per event: clearing them first keeps one event page's
                        ' variables out of the next page's name checks.
                        varLocalList.Clear()
                        ' Each DECLARE GVAR shape on an event page becomes a local Dim of type
                        ' Double, initialized to its value property. Shapes with a blank id are
                        ' skipped without an error.
                        For Each shp As Visio.Shape In variables.Filter("DECLARE GVAR")
                            'Works like Dim
                            Dim id As String = shp.Cells("Prop.id").ResultStr(0).Trim
                            Dim value As String = shp.Cells("Prop.value").ResultStr(0).Trim
                            If id.Length > 0 Then
                                varLocalList.Add(id)
                                sb.AppendLine(VBCodeSyntaxe.DeclareVariable(id, VBCodeSyntaxe.VariableVisibilityEnum.Dim, "Double", value))
                            End If
                        Next

                        ' The event is registered, under its procedure name, before its body is
                        ' generated, so a later page that starts with the same id is rejected.
                        methodList.Add(methodName)

                        ' The body is generated after the locals are registered, so shapes in the
                        ' body can refer to them through VariableExist.
                        sb.AppendLine(ProcessWayListToCode(wayList))
                        sbMethods.AppendLine(VBCodeSyntaxe.CreateProcedure(methodName, sb.ToString))
                    Else
                        debugList.AddError(String.Format("You are trying to shape an event ('{0}') that has been modeled.", eventName), pageName)
                    End If
                Else
                    AddErrorEventNotExist(shapeMain, "model", eventName)
                End If
            Else
                AddErrorInvalidEventName(shapeMain)
            End If
        Else
            CreateMainMethod(eventName, wayList)
        End If
    End Sub

    ''' <summary>
    ''' Main always starts by calling Init and declaring the ExecuteEvent local, which the code
    ''' produced by IdentifyNextEvent assigns to.
    ''' </summary>
    Private Sub CreateMainMethod(ByVal name As String, ByVal wayList As WayList)
        Dim sb As New Text.StringBuilder

        With sb
            .AppendLine("Call Init()")
            .AppendLine(VBCodeSyntaxe.DeclareVariable("ExecuteEvent", VBCodeSyntaxe.VariableVisibilityEnum.Dim, "FutureEvents.Event", "Nothing"))
            .AppendLine(ProcessWayListToCode(wayList))
        End With

        sbMethods.AppendLine(VBCodeSyntaxe.CreateProcedure(VBCodeSyntaxe.NormalizeMethodName(name), sb.ToString))
        ' Init is appended after Main, so it holds everything gathered in the declaration pass,
        ' which is already complete at this point.
        CreateInitMethod()
    End Sub

    ''' <summary>
    ''' Turns a way list into statements recursively. Decision ways produce If blocks or loops whose
    ''' bodies are the recursive output for each side. Normal ways produce one line each.
    ''' </summary>
    Private Function ProcessWayListToCode(ByVal list As WayList, Optional ByVal decideCount As Integer = 0) As String
        Dim sb As New Text.StringBuilder
        For Each way As IWay In list
            If TypeOf way Is DecideWay Then
                Dim w As DecideWay = CType(way, DecideWay)
                decideCount += 1
                ' The condition text comes from the decision's parent shape, for example a DECIDE,
                ' QUEUE EMPTY or RESOURCE FREE shape handled by DealWithShape.
                Dim decideText As String = DealWithShape(w.DecideParent)
                Dim trueCondition, falseCondition As String

                If w.IsLoop Then
                    If w.LoopSide <> DecideWay.LoopSideEnum.LoopOnBothSides Then
                        ' For a one-sided loop, the looping side becomes the body of a while-style
                        ' loop. The other side's code is emitted straight after the loop if it is
                        ' non-empty.
                        trueCondition = ProcessWayListToCode(w.GetLoopBody(), decideCount)
                        falseCondition = ProcessWayListToCode(w.GetLoopBody(True), decideCount)
                        sb.AppendLine(VBCodeSyntaxe.CreateLoopWhile(decideText, trueCondition))
                        If Not (falseCondition Is Nothing OrElse falseCondition.Length <= 0) Then sb.AppendLine(falseCondition)
                    Else
                        MsgBox("erro loop 2 lados")

                    End If
                Else
                    ' A plain decision becomes an If/Else with each side generated recursively
                    ' from its own way list.
                    trueCondition = ProcessWayListToCode(w.TrueSide, decideCount)
                    falseCondition = ProcessWayListToCode(w.FalseSide, decideCount)
                    sb.AppendLine(VBCodeSyntaxe.CreateCondition(decideText, trueCondition, falseCondition))
                End If
            Else
                Dim n As NormalWay = DirectCast(way, NormalWay)
                ' Shapes that head a decision way in this list are skipped here, so a condition
                ' shape is not also written out as a statement.
                If Not list.HaveDecideWay(n.Shape) Then
                    Dim shpText As String = DealWithShape(n.Shape)

                    ' Shapes that yield Nothing are dropped, whether because they fail validation
                    ' or because they are a start or return shape, so that no blank line is added
                    ' for them.
                    If Not (shpText Is Nothing OrElse shpText.Length <= 0) Then sb.AppendLine(shpText)
                End If
            End If
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Maps a shape to its code by its upper-cased type. The analyzers return Nothing when
    ''' validation fails, after adding errors. MAIN, EVENT and RETURN add nothing. Any other type is
    ''' written into the code as its own type text.
    ''' </summary>
    Private Function DealWithShape(ByVal shape As Visio.Shape, Optional ByVal trueBody As String = Nothing, Optional ByVal falseBody As String = Nothing, Optional ByVal sep As String = "") As String
        Dim props As ShapeProperties = ShapeList.GetProperties(shape)

        Dim txt As String = Nothing

        Select Case ShapeList.GetShapeType(shape).ToUpper
            Case "ASSIGN" : txt = CalculateValue(shape, props)
            Case "INSERT" : txt = InsertInQueue(shape, props)
            Case "REMOVE" : txt = RemoveFromQueue(shape, props)
            Case "SEIZE" : txt = SeizeResource(shape, props)
            Case "RELEASE" : txt = ReleaseResource(shape, props)
            Case "PLAN" : txt = PlanFutureEvent(shape, props)
            Case "IDENTIFY" : txt = IdentifyNextEvent(shape)
            Case "EXECUTE" : txt = ExecuteEvent()
            Case "REPORT" : txt = Report(shape, props)
            Case "MAIN", "EVENT"
            Case "RETURN"
            Case "DECIDE" : txt = DecideExpression(shape, props)
            Case "QUEUE EMPTY" : txt = QueueEmptyExpression(shape, props)
            Case "RESOURCE FREE" : txt = ResourceFreeExpression(shape, props)
            Case Else : txt = ShapeList.GetShapeType(shape).ToUpper.TrimEnd
        End Select

        Return txt
    End Function

    ''' <summary>
    ''' Registers a module-level variable and queues its initial value for Init. A blank value gives
    ''' a declaration with no assignment.
    ''' </summary>
    Private Sub DeclareVariable(ByVal name As String, ByVal type As String, ByVal value As String)
        variableList.Add(name)
        sbVariables.AppendLine(VBCodeSyntaxe.DeclareVariable(name, VBCodeSyntaxe.VariableVisibilityEnum.Private, type, ""))
        If value.Trim.Length > 0 Then
            Dim number, floor As Double
            ' Whole numbers are written without a fraction. For example "5.0" parses to 5, Fix
            ' gives 5, the two match, and "5" is used. Fix truncates toward zero, so "-2.0"
            ' becomes "-2".
            If IsNumeric(value) Then
                number = CDbl(value)
                floor = Fix(number)
                If number = floor Then value = floor.ToString()
            End If
            ' A decimal comma becomes a point, so "2,5" is written as 2.5. Non-numeric values such
            ' as a quoted string pass through unchanged.
            sbVariablesInit.AppendLine(VBCodeSyntaxe.Assign(name, value.Replace(",", ".")))
        End If
    End Sub

    ''' <summary>
    ''' Handles a DECLARE GVAR shape on the main page. The type property "numeric" (any case) gives
    ''' Double, and anything else gives String.
    ''' </summary>
    Private Sub DeclareVariable(ByVal shape As Visio.Shape)
        Dim id As String
        With ShapeList.GetProperties(shape)
            id = .Item("id")
            Dim value As String = .Item("value")
            Dim isNumericType As Boolean = .Item("type").ToLower = "numeric"

            If id.Length > 0 Then
                ' The check runs against both global and current local names. In the declaration
                ' pass the local list is still empty.
                If Not VariableExist(id) Then
                    If isNumericType Then
                        DeclareVariable(id, "Double", value)
                    Else
                        DeclareVariable(id, "String", value)
                    End If
                Else
                    AddErrorVariableAlreadyExist(shape, id)
                End If
            Else
                AddErrorInvalidVariableName(shape)
            End If
        End With

    End Sub

    ''' <summary>
    ''' A queue id must be non-empty and not yet declared. Each accepted queue adds one Initialize
    ''' call that Init will run.
    ''' </summary>
    Private Sub DeclareQueue(ByVal shape As Visio.Shape)
        Dim id As String
        With ShapeList.GetProperties(shape)
            id = .Item("id")

            If id.Length > 0 Then
                If Not queueList.ContainsInsensitive(id) Then
                    queueList.Add(id)
                    sbObjects.AppendLine(String.Format("Simulation.Queues.Initialize(""{0}"")", id))
                Else
                    debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' QueueId that already exists in the queues list.", shape.NameU, id), pageName)
                End If
            Else
                AddErrorInvalidQueueName(shape)
            End If
        End With
    End Sub

    ''' <summary>
    ''' unitsCount counts failed checks. Both checks always run, so a shape with a blank id and bad
    ''' units reports two errors.
    ''' </summary>
    Private Sub DeclareResource(ByVal shape As Visio.Shape)
        Dim unitsCount As Integer = 0
        Dim id As String
        With ShapeList.GetProperties(shape)
            id = .Item("id")
            Dim units As String = .Item("units")

            If id.Length = 0 Then
                unitsCount += 1
                AddErrorInvalidResourceName(shape)
            End If

            ' Units must parse as a number and CInt of it must be above zero. "0", "-1" and "abc"
            ' are rejected. "2.7" passes because CInt rounds it to 3.
            If units.Length = 0 OrElse Not IsNumeric(units) OrElse CInt(units) <= 0 Then
                unitsCount += 1
                debugList.AddError(String.Format("The Units in the '{0}' shape must be a value greater than one.", shape.NameU), pageName)
            End If

            If unitsCount = 0 Then
                If Not resourceList.ContainsInsensitive(id) Then
                    ' The Max_ variable holds the unit count that ResourceFreeExpression compares
                    ' against. For id Teller with units 2, Max_Teller is declared as a Double and
                    ' Init sets it to 2.
                    Dim varName As String = String.Format("Max_{0}", id)
                    If Not VariableExist(varName) Then
                        resourceList.Add(id)
                        DeclareVariable(varName, "Double", units)
                        sbObjects.AppendLine(String.Format("Simulation.Resources.Initialize(""{0}"")", id))
                    Else
                        AddErrorVariableAlreadyExist(shape, id)
                    End If
                Else
                    debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' ResourceId that already exists in the resources list.", shape.NameU, id), pageName)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Only records the event id. Its procedure comes later, either from a modeled event page or
    ''' from the empty stub made at the end of Process.
    ''' </summary>
    Private Sub DeclareEvent(ByVal shape As Visio.Shape)
        Dim id As String

        With ShapeList.GetProperties(shape)
            id = .Item("id")

            If id.Length > 0 Then
                If Not eventList.ContainsInsensitive(id) Then
                    eventList.Add(id)
                Else
                    debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' EventId that already exists in the event list.", shape.NameU, id), pageName)
                End If
            Else
                AddErrorInvalidEventName(shape)
            End If
        End With

    End Sub

#Region " Expression analyzers "
    ''' <summary>
    ''' The event id must be non-empty, non-numeric and declared. The duration must be a
    ''' non-negative number or a known variable. Both checks always run, and any failure suppresses
    ''' the output.
    ''' </summary>
    Private Function PlanFutureEvent(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim errosFound As Integer = 0
        Dim out As String = Nothing

        Dim id As String = props.Item("id")
        Dim duration As String = props.Item("duration")

        'Check for shape name existence
        If id.Length = 0 Or IsNumeric(id) Then
            errosFound = 1
            AddErrorInvalidEventName(shape)
        Else
            If Not eventList.ContainsInsensitive(id) Then
                errosFound += 1
                AddErrorEventNotExist(shape, "plan", id)
            End If
        End If

        If IsNumeric(duration) Then
            ' Duration "-3" fails here, while a variable name such as Delay goes through the
            ' VariableExist branch instead.
            If CInt(duration) < 0 Then
                errosFound += 1
                AddErrorInvalidVariableNameOrInteger(shape, "duration")
            End If
        Else
            If Not VariableExist(duration) Then
                errosFound += 1
                AddErrorInvalidVariableNameOrInteger(shape, "duration")
            End If
        End If

        ' For id Arrival and duration Delay this gives Simulation.FutureEvents.Insert("Arrival",
        ' Delay).
        If errosFound = 0 Then out = String.Format("Simulation.FutureEvents.Insert(""{0}"", {1})", id, duration)
        Return out
    End Function

    ''' <summary>
    ''' Emits the removal of the next future event into ExecuteEvent, then copies its name and time
    ''' into the variables named by the shape's id and time properties. These properties are not
    ''' checked against the variable lists.
    ''' </summary>
    Private Function IdentifyNextEvent(ByVal shape As Visio.Shape) As String
        Dim sb As New Text.StringBuilder
        identifyShape = shape

        sb.AppendLine(VBCodeSyntaxe.Assign("ExecuteEvent", "Simulation.FutureEvents.Remove()"))
        sb.AppendLine(String.Format("{0} = ExecuteEvent.Name", shape.Cells("Prop.id").ResultStr(0)))
        sb.AppendLine(String.Format("{0} = ExecuteEvent.Time", shape.Cells("Prop.time").ResultStr(0)))

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds a dispatch over the declared events, keyed on the variable chosen by the last
    ''' Identify shape, or on EventName if none has been seen. With no declared events it returns an
    ''' empty string.
    ''' </summary>
    Private Function ExecuteEvent() As String
        Dim sb As New Text.StringBuilder
        Dim eventVariable As String = Nothing

        If Not identifyShape Is Nothing Then
            eventVariable = identifyShape.Cells("Prop.id").ResultStr(0)
        Else
            eventVariable = "EventName"
        End If

        ' Trace for events A, B, C: "If v = "A"", then "ElseIf v = "B"", then a bare Else calls C,
        ' then End If. With only one event, index 0 is both first and last, so it is a single If
        ' plus End If.
        For i As Integer = 0 To eventList.Count - 1
            If i = 0 Then
                sb.AppendLine(String.Format("If {0} = ""{1}"" Then", eventVariable, eventList(i)))
            ElseIf i < eventList.Count - 1 Then
                sb.AppendLine(String.Format("ElseIf {0} = ""{1}"" Then", eventVariable, eventList(i)))
            Else
                sb.AppendLine("Else")
            End If

            sb.AppendLine(String.Format("Call {0}()", VBCodeSyntaxe.NormalizeMethodName(eventList(i))))

            If i = eventList.Count - 1 Then sb.AppendLine("End If")
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The queue must be declared, and both priorities must be numbers or known variables. Only the
    ''' first failing check is reported, and the insert is stamped with SimTime.
    ''' </summary>
    Private Function InsertInQueue(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id")
        Dim priority1 As String = props.Item("priority")
        Dim priority2 As String = props.Item("priority2")

        'Check for shape name existence
        If id.Length > 0 Then
            If queueList.ContainsInsensitive(id) Then
                'Queue Defined
                If IsNumeric(priority1) OrElse VariableExist(priority1) Then
                    If IsNumeric(priority2) OrElse VariableExist(priority2) Then
                        txt = String.Format("Simulation.Queues.Insert(""{0}"", {1}, {2}, SimTime)", id, priority1, priority2)
                    Else
                        AddErrorInvalidVariableNameOrInteger(shape, "Priority2")
                    End If
                Else
                    AddErrorInvalidVariableNameOrInteger(shape, "Priority1")
                End If
            Else
                'Queue not defined
                AddErrorQueueNotExist(shape, id)
            End If
        Else
            AddErrorInvalidQueueName(shape)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Unlike InsertInQueue, a numeric id is rejected here as an invalid queue name rather than
    ''' looked up.
    ''' </summary>
    Private Function RemoveFromQueue(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id")

        'Check for shape name existence
        If id.Length > 0 AndAlso Not IsNumeric(id) Then
            If queueList.ContainsInsensitive(id) Then
                txt = String.Format("Simulation.Queues.Remove(""{0}"", SimTime)", id)
            Else
                AddErrorQueueNotExist(shape, id)
            End If
        Else
            AddErrorInvalidQueueName(shape)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Produces a condition, not a statement, used as the test of a decision or loop.
    ''' </summary>
    Private Function QueueEmptyExpression(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id")

        If id.Length > 0 Then
            If queueList.ContainsInsensitive(id) Then
                txt = String.Format("Simulation.Queues.Size(""{0}"") = 0", id)
            Else
                AddErrorQueueNotExist(shape, id)
            End If
        Else
            AddErrorInvalidQueueName(shape)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Generates a seize as a Resources.Insert with the duration value, which must be a number or a
    ''' known variable.
    ''' </summary>
    Private Function SeizeResource(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id")
        Dim duration As String = props.Item("duration")

        'Check for shape name existence
        If id.Length > 0 AndAlso Not IsNumeric(id) Then
            If resourceList.ContainsInsensitive(id) Then
                If IsNumeric(duration) OrElse VariableExist(duration) Then
                    txt = String.Format("Simulation.Resources.Insert(""{0}"", {1}, SimTime)", id, duration)
                Else
                    AddErrorInvalidVariableNameOrInteger(shape, "Priority")
                End If
            Else
                AddErrorResourceNotExist(shape, id)
            End If
        Else
            AddErrorInvalidResourceName(shape)
        End If

        Return txt
    End Function

    Private Function ReleaseResource(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id")

        'Check for shape name existence
        If id.Length > 0 Then
            If resourceList.ContainsInsensitive(id) Then
                txt = String.Format("Simulation.Resources.Remove(""{0}"", SimTime)", id)
            Else
                AddErrorResourceNotExist(shape, id)
            End If
        Else
            AddErrorInvalidResourceName(shape)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' The id is trimmed here, so " Teller " gives Simulation.Resources.Size("Teller") &lt;
    ''' Max_Teller, tying the test to the variable made by DeclareResource.
    ''' </summary>
    Private Function ResourceFreeExpression(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim id As String = props.Item("id").Trim

        If id.Length > 0 Then
            If resourceList.ContainsInsensitive(id) Then
                txt = String.Format("Simulation.Resources.Size(""{0}"") < Max_{0}", id)
            Else
                AddErrorResourceNotExist(shape, id)
            End If
        Else
            AddErrorInvalidResourceName(shape)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' A name counts as known if it is a module-level variable or a local of the event procedure
    ''' being generated.
    ''' </summary>
    Private Function VariableExist(ByVal name As String) As Boolean
        Return (variableList.ContainsInsensitive(name) OrElse varLocalList.ContainsInsensitive(name))
    End Function

    ''' <summary>
    ''' True only for text of two or more characters that both starts and ends with a double quote.
    ''' For example, a quoted "A" passes, while a lone quote or Nothing fails.
    ''' </summary>
    Private Function IsStringExpression(ByVal text As String) As Boolean
        Return Not (text Is Nothing OrElse text.Length < 2 OrElse CStr(text.First) <> """" OrElse CStr(text.Last) <> """")
    End Function

    ''' <summary>
    ''' Builds one assignment to the target variable. The operator picks a template and how many of
    ''' arg1 to arg3 must be valid. Random operators also need arg4 as a seed variable. The line is
    ''' emitted only if every check passes.
    ''' </summary>
    Private Function CalculateValue(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim errosFound As Integer = 0
        Dim argList As New List(Of String)

        Dim id As String = props.Item("id")
        Dim expression As String = props.Item("operator")

        Dim arg1 As String = props.Item("arg1")
        Dim arg2 As String = props.Item("arg2")
        Dim arg3 As String = props.Item("arg3")
        Dim arg4 As String = props.Item("arg4")

        If id.Length > 0 AndAlso Not IsNumeric(id) Then
            If Not VariableExist(id) Then
                errosFound += 1
                AddErrorVariableNotExist(shape, id)
            End If
        Else
            errosFound += 1
            AddErrorInvalidVariableName(shape)
        End If

        Dim reqArgs As Integer = 0
        Dim expr As String = Nothing
        Dim needSeed As Boolean = False
        Select Case expression
            Case "+", "-", "*", "/"
                reqArgs = 2
                ' Arithmetic is written inline, e.g. "+" with Count and 1 gives Count + 1.
                expr = String.Format("{0} {1} {2}", arg1, expression, arg2)
            Case "pow"
                reqArgs = 2
                expr = String.Format("Math.Pow({0}, {1})", arg1, arg2)
            Case "sqrt"
                reqArgs = 1
                expr = String.Format("Math.Sqrt({0})", arg1)
            Case "log"
                reqArgs = 1
                expr = String.Format("Math.Log({0})", arg1)
            Case "assign"
                reqArgs = 1
                expr = arg1
            Case "norm"
                needSeed = True
                reqArgs = 2
                expr = String.Format("Random.Norm({0}, {1}, {2})", arg1, arg2, arg4)
            Case "unif"
                needSeed = True
                reqArgs = 2
                expr = String.Format("Random.Unif({0}, {1}, {2})", arg1, arg2, arg4)
            Case "pois"
                needSeed = True
                reqArgs = 1
                expr = String.Format("Random.Pois({0}, {1})", arg1, arg4)
            Case "expo"
                needSeed = True
                reqArgs = 1
                expr = String.Format("Random.Expo({0}, {1})", arg1, arg4)
            Case "tria"
                needSeed = True
                reqArgs = 3
                ' Example: tria with 1, Mode, 5 and seed S gives Random.Tria(1, Mode, 5, S). Only
                ' arg1 to arg3 count as required arguments, since the seed is checked separately.
                expr = String.Format("Random.Tria({0}, {1}, {2}, {3})", arg1, arg2, arg3, arg4)
            Case Else
                errosFound += 1
                ' An unknown operator leaves reqArgs at 0, so no argument errors follow, only this
                ' one.
                debugList.AddError(String.Format("You must specify a valid operator in the '{0}' shape.", shape.NameU), pageName)
        End Select

        Dim argCount As Integer = 0

        For i As Integer = 1 To reqArgs
            ' Choose maps i = 1, 2, 3 to arg1, arg2, arg3. No operator requires more than three
            ' arguments.
            Dim arg As String = CStr(Choose(i, arg1, arg2, arg3))

            If Not ArgumentIsOk(arg) Then
                errosFound += 1
                AddErrorInvalidVariableNameOrInteger(shape, String.Format("Argument{0}", i))
            Else
                argCount += 1
            End If
        Next

        If needSeed Then
            ' The seed is rejected if it is numeric or not a known variable, and each rejection
            ' adds two errors.
            If IsNumeric(arg4) Or Not VariableExist(arg4) Then
                errosFound += 1
                debugList.AddError("The Seed argument must be a variable name.", pageName)
                AddErrorInvalidVariableNameOrInteger(shape, "Seed")
            End If
        End If

        Select Case expression
            Case "/"
                ' Only a literal "0" second argument is caught, and only when both arguments
                ' passed. It adds an error without raising errosFound, so the assignment is still
                ' generated while HaveErrors becomes true.
                If argCount >= 2 AndAlso arg2 = "0" Then
                    debugList.AddError(String.Format("In the '{0}' shape you are trying to divide a value by zero.", shape.NameU), pageName)
                End If
        End Select

        If errosFound = 0 Then txt = VBCodeSyntaxe.Assign(id, expr)

        Return txt
    End Function

    ''' <summary>
    ''' Empty text fails, and otherwise the value must be numeric or a known variable.
    ''' </summary>
    Private Function ArgumentIsOk(ByVal argValue As String) As Boolean
        Dim result As Boolean = True
        If argValue.Length > 0 Then
            If Not (IsNumeric(argValue) OrElse VariableExist(argValue)) Then result = False
        Else
            result = False
        End If

        Return result
    End Function

    Private Function DecideExpression(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Dim txt As String = Nothing

        Dim errosFound As Integer = 0
        Dim args(1) As String
        args(0) = props.Item("arg1")
        args(1) = props.Item("arg2")
        Dim comparer As String = props.Item("comparer")

        For i As Integer = 0 To args.GetUpperBound(0)
            If args(i).Length > 0 Then
                ' Decision arguments may also be quoted strings, unlike assignment arguments.
                If Not IsNumeric(args(i)) AndAlso Not IsStringExpression(args(i)) AndAlso Not VariableExist(args(i)) Then
                    errosFound += 1
                    AddErrorInvalidVariableNameOrInteger(shape, String.Format("Argument{0}", i + 1))
                End If
            Else
                errosFound += 1
                AddErrorInvalidVariableNameOrInteger(shape, String.Format("Argument{0}", i + 1))
            End If
        Next

        ' The comparer is inserted as given: Count, ">" and 10 give "Count > 10".
        If errosFound = 0 Then txt = String.Format("{0} {1} {2}", args(0), comparer, args(1))

        Return txt
    End Function

    ''' <summary>
    ''' Returns a fixed report call. The shape and its properties are not read.
    ''' </summary>
    Public Function Report(ByVal shape As Visio.Shape, ByVal props As ShapeProperties) As String
        Return "Simulation.Report(SimLength)"
    End Function
#End Region

#Region " Error Addition "
    ''' <summary>
    ''' Every error helper tags its message with pageName, the page being processed when it is
    ''' called.
    ''' </summary>
    Private Sub AddErrorInvalidVariableNameOrInteger(ByVal shape As Visio.Shape, ByVal fieldName As String)
        debugList.AddError(String.Format("You must specify an integer value or a valid VariableId in the '{0}' shape for the {1}.", shape.NameU, fieldName), pageName)
    End Sub

    Private Sub AddErrorInvalidVariableName(ByVal shape As Visio.Shape)
        debugList.AddError(String.Format("You must specify a valid VariableId in the '{0}' shape.", shape.NameU), pageName)
    End Sub

    Private Sub AddErrorVariableNotExist(ByVal shape As Visio.Shape, ByVal name As String)
        debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' VariableId that doesn't exists in the variables list.", shape.NameU, name), pageName)
    End Sub

    Private Sub AddErrorVariableAlreadyExist(ByVal shape As Visio.Shape, ByVal name As String)
        debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' VariableId that already exists in the variables list.", shape.NameU, name), pageName)
    End Sub

    Private Sub AddErrorInvalidResourceName(ByVal shape As Visio.Shape)
        debugList.AddError(String.Format("You must specify a valid ResourceId in the '{0}' shape.", shape.NameU), pageName)
    End Sub

    Private Sub AddErrorResourceNotExist(ByVal shape As Visio.Shape, ByVal name As String)
        debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' ResourceId that doesn't exists in the resources list.", shape.NameU, name), pageName)
    End Sub

    Private Sub AddErrorInvalidQueueName(ByVal shape As Visio.Shape)
        debugList.AddError(String.Format("You must specify a valid QueueID in the '{0}' shape.", shape.NameU), pageName)
    End Sub

    Private Sub AddErrorQueueNotExist(ByVal shape As Visio.Shape, ByVal name As String)
        debugList.AddError(String.Format("In the '{0}' shape you are specifying a '{1}' QueueId that doesn't exists in the queues list.", shape.NameU, name), pageName)
    End Sub

    Private Sub AddErrorInvalidEventName(ByVal shape As Visio.Shape)
        debugList.AddError(String.Format("You must specify the EventId in the '{0}' shape.", shape.NameU), pageName)
    End Sub

    Private Sub AddErrorEventNotExist(ByVal shape As Visio.Shape, ByVal operation As String, ByVal name As String)
        debugList.AddError(String.Format("In the '{0}' shape you are trying to {1} an event ('{2}') that doesn't exist in the event list.", shape.NameU, operation, name), pageName)
    End Sub

    Private Sub AddErrorInvalidStartOrEmptyPage()
        ' This is a warning, not an error, so it does not affect HaveErrors.
        debugList.AddWarning("The page don't have a legal start or is empty.", pageName)
    End Sub
#End Region

    ''' <summary>
    ''' Complete module text, including the Imports lines. It is built in the constructor even when
    ''' errors were recorded.
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            Return scriptText
        End Get
    End Property

    Public ReadOnly Property HaveErrors() As Boolean
        Get
            ' True when this composer added at least one error to the shared list. Warnings never
            ' count.
            Return debugList.Errors.Count > errosBefore
        End Get
    End Property

End Class

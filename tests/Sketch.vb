Imports Microsoft.Office.Interop.Visio
Imports VBSInterop

''' <summary>
''' A drawing built straight on the stand-in's object model with the VBS stencils, no add-in loaded,
''' for the libraries' own callers. The add-in's folder is recorded as AppDir, as the program does.
''' </summary>
Public Class Sketch
    Public ReadOnly App As New Application
    Public ReadOnly Doc As Document

    Public Sub New(ByVal ParamArray pageNames As String())
        Microsoft.Win32.Registry.SetValue(VisioStandIn.Host.AddInKey, "AppDir", Session.AppDir)
        Doc = App.Documents.Add("")
        Doc.Pages(1).Name = pageNames(0)
        For Each name In pageNames.Skip(1)
            Doc.Pages.Add().Name = name
        Next
        For Each stencil In {"Main", "Event", "Queue", "Resource", "Expert", "Links"}
            App.Documents.OpenEx(IO.Path.Combine(Session.AppDir, "stc", stencil & ".vss"), CShort(VisOpenSaveArgs.visOpenDocked))
        Next
    End Sub

    ''' <summary>Drops a master on a page; each property is "name=value", set as a quoted literal.</summary>
    Public Function Add(ByVal page As Integer, ByVal master As String, ByVal ParamArray properties As String()) As Shape
        Dim m = App.Documents.Where(Function(d) d.Type = VisDocumentTypes.visTypeStencil).SelectMany(Function(d) d.Masters).First(Function(x) x.Name = master)
        Dim shape = Doc.Pages(page).PageSheet.Drop(m, 0, 0)
        For Each p In properties
            Dim parts = p.Split({"="c}, 2)
            shape.Cells("Prop." & parts(0)).Formula = """" & parts(1) & """"
        Next
        Return shape
    End Function

    ''' <summary>Glues a connector between each shape and the next.</summary>
    Public Sub Link(ByVal arrow As String, ByVal ParamArray shapes As Shape())
        Dim m = App.Documents.First(Function(d) d.Name = "Links.vss").Masters(arrow)
        For i As Integer = 0 To shapes.Length - 2
            shapes(i).AutoConnect(shapes(i + 1), VisAutoConnectDir.visAutoConnectDirNone, m)
        Next
    End Sub

    Public Function Compile(Optional ByVal compact As Boolean = False) As DocumentProcessor
        Dim processor As New DocumentProcessor With {.CompactCode = compact}
        Code = processor.Compile(Doc).Text
        Return processor
    End Function

    ''' <summary>The code of the last compile.</summary>
    Public Property Code As String

    Public Function Errors() As String()
        Return Compile().DebugList.Errors.Cast(Of DebugError).Select(Function(e) e.Name).ToArray
    End Function

    ''' <summary>
    ''' The smallest simulation: event E declared, the main flowchart of New Simulation on page Main,
    ''' and page E with EVENT and RETURN.
    ''' </summary>
    Public Shared Function Simulation() As Sketch
        Dim s As New Sketch("Main", "E")
        s.Add(1, "DECLARE EVENT", "id=E")
        For Each variable In {"SimLength|10", "SimTime|0", "EventTime|0", "SimSeed|7"}
            s.Add(1, "DECLARE GVAR", "id=" & variable.Split("|"c)(0), "value=" & variable.Split("|"c)(1))
        Next
        s.Add(1, "DECLARE GVAR", "id=EventName", "type=alphanumeric")
        Dim identify = s.Add(1, "IDENTIFY", "id=EventName", "time=EventTime")
        Dim decide = s.Add(1, "DECIDE", "arg1=EventTime", "comparer=<=", "arg2=SimLength")
        Dim report = s.Add(1, "REPORT")
        s.Link("Arrow", s.Add(1, "MAIN"), s.Add(1, "PLAN", "id=E", "duration=0"), identify, decide)
        s.Link("Arrow (F)", decide, report)
        s.Link("Arrow", report, s.Add(1, "RETURN"))
        Dim assign = s.Add(1, "ASSIGN", "id=SimTime", "operator=assign", "arg1=EventTime")
        s.Link("Arrow (T)", decide, assign)
        s.Link("Arrow", assign, s.Add(1, "EXECUTE"), identify)
        s.Link("Arrow", s.Add(2, "EVENT", "id=E"), s.Add(2, "RETURN"))
        Return s
    End Function

    ''' <summary>A shape of a page by its name.</summary>
    Public Function Shape(ByVal page As Integer, ByVal nameU As String) As Shape
        Return Doc.Pages(page).Shapes.First(Function(x) x.NameU = nameU)
    End Function
End Class

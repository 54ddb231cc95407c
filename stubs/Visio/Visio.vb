' Stand-in for Visio's object model, the add-in's host. It is not Visio: it holds only the members that
' the add-in and its libraries call, written from those callers, and keeps drawings in its own XML form.
Imports System.IO

Namespace Microsoft.Office.Interop.Visio

    Public Enum VisSectionIndices
        visSectionObject = 1
        visSectionProp = 243
    End Enum

    Public Enum VisRowIndices
        visRowFirst = 0
    End Enum

    Public Enum VisCellIndices
        visCustPropsValue = 0
    End Enum

    Public Enum VisAutoConnectDir
        visAutoConnectDirNone = 0
        visAutoConnectDirUp = 1
        visAutoConnectDirDown = 2
        visAutoConnectDirLeft = 3
        visAutoConnectDirRight = 4
    End Enum

    Public Enum VisOpenSaveArgs
        visOpenDocked = 4
    End Enum

    Public Enum VisDocumentTypes
        visTypeDrawing = 1
        visTypeStencil = 2
    End Enum

    ''' <summary>
    ''' The host. Events raised while a handler runs wait in a queue and follow when it returns; a
    ''' handler's exception stops at that boundary and goes to standard error.
    ''' </summary>
    Public Class Application

        Public Event ShapeAdded(ByVal Shape As Shape)
        Public Event BeforeShapeDelete(ByVal Shape As Shape)
        Public Event CellChanged(ByVal Cell As Cell)
        Public Event ConnectionsAdded(ByVal Connects As Connects)
        Public Event DocumentChanged(ByVal doc As Document)
        Public Event DocumentOpened(ByVal doc As Document)

        Private _pending As New Queue(Of KeyValuePair(Of String, Action))
        Private _raising As Boolean

        Public Sub New()
            Documents = New Documents(Me)
            CommandBars = New Microsoft.Office.Core.CommandBars()
        End Sub

        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
        Public Property ActiveDocument As Document
        Public Property ActivePage As Page

        Private Sub Raise(ByVal name As String, ByVal handler As Action)
            _pending.Enqueue(New KeyValuePair(Of String, Action)(name, handler))
            If _raising Then Return
            _raising = True
            Try
                While _pending.Count > 0
                    Dim item = _pending.Dequeue()
                    Try
                        item.Value.Invoke()
                    Catch ex As Exception
                        Console.Error.WriteLine("{0} handler: {1}: {2}", item.Key, ex.GetType.Name, ex.Message)
                    End Try
                End While
            Finally
                _raising = False
            End Try
        End Sub

        Friend Sub OnShapeAdded(ByVal s As Shape)
            Raise("ShapeAdded", Sub() RaiseEvent ShapeAdded(s))
        End Sub

        Friend Sub OnBeforeShapeDelete(ByVal s As Shape)
            Raise("BeforeShapeDelete", Sub() RaiseEvent BeforeShapeDelete(s))
        End Sub

        Friend Sub OnCellChanged(ByVal c As Cell)
            ' A shape deleted meanwhile raises no more cell events.
            Raise("CellChanged", Sub() If c.Shape.ContainingPage IsNot Nothing Then RaiseEvent CellChanged(c))
        End Sub

        Friend Sub OnConnectionsAdded(ByVal c As Connects)
            Raise("ConnectionsAdded", Sub() RaiseEvent ConnectionsAdded(c))
        End Sub

        Friend Sub OnDocumentChanged(ByVal d As Document)
            Raise("DocumentChanged", Sub() RaiseEvent DocumentChanged(d))
        End Sub

        Friend Sub OnDocumentOpened(ByVal d As Document)
            Raise("DocumentOpened", Sub() RaiseEvent DocumentOpened(d))
        End Sub
    End Class

    Public Class Documents
        Inherits VisioStandIn.Items(Of Document)

        Private _app As Application
        Private _drawings As Integer

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        ''' <summary>A new drawing with one page; it becomes the active document.</summary>
        Public Function Add(ByVal fileName As String) As Document
            ' The file name is never read: every call gives a blank drawing with one page. Visio's
            ' Documents.Add creates the new document from the template or stencil that the name
            ' gives, and only an empty name gives a blank drawing.
            _drawings += 1
            Dim doc As New Document(_app, VisDocumentTypes.visTypeDrawing, "Drawing" & _drawings, Nothing)
            doc.Pages.Add()
            Activate(doc)
            Return doc
        End Function

        Public Function Open(ByVal fileName As String) As Document
            Return OpenEx(fileName, 0)
        End Function

        ''' <summary>
        ''' A .vss file is a stencil and stays docked; any other file is a drawing saved by SaveAs and
        ''' becomes active. A file already open gives its document.
        ''' </summary>
        Public Function OpenEx(ByVal fileName As String, ByVal flags As Short) As Document
            ' The flags are not read here; the extension alone decides whether the file opens
            ' docked as a stencil. Visio's OpenEx takes such choices, visOpenDocked among them,
            ' from these flags.
            Dim fullName As String = Path.GetFullPath(fileName.Replace("\", "/"))
            Dim doc As Document = _list.FirstOrDefault(Function(d) String.Equals(d.FullName, fullName, StringComparison.OrdinalIgnoreCase))
            If doc IsNot Nothing Then Return doc
            If Not File.Exists(fullName) Then Throw New FileNotFoundException("File not found.", fullName)

            If Path.GetExtension(fullName).ToLower = ".vss" Then
                doc = New Document(_app, VisDocumentTypes.visTypeStencil, Path.GetFileName(fullName), fullName)
                doc.Masters.Load(File.ReadAllLines(fullName))
                _list.Add(doc)
            Else
                doc = DrawingFile.Load(_app, fullName)
                Activate(doc)
            End If
            _app.OnDocumentOpened(doc)
            Return doc
        End Function

        Private Sub Activate(ByVal doc As Document)
            _list.Add(doc)
            _app.ActiveDocument = doc
            _app.ActivePage = doc.Pages(1)
        End Sub
    End Class

    Public Class Document

        Private _title As String = ""
        Private _category As String = ""

        Friend Sub New(ByVal app As Application, ByVal type As VisDocumentTypes, ByVal name As String, ByVal fullName As String)
            Application = app
            Me.Type = type
            Me.Name = name
            Me.FullName = If(fullName, name)
            Pages = New Pages(Me)
            Masters = New Masters()
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Type As VisDocumentTypes
        Public Property Name As String
        Public Property FullName As String
        Public ReadOnly Property Pages As Pages
        Public ReadOnly Property Masters As Masters

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                _title = If(value, "")
                Application.OnDocumentChanged(Me)
            End Set
        End Property

        Public Property Category As String
            Get
                Return _category
            End Get
            Set(ByVal value As String)
                _category = If(value, "")
                Application.OnDocumentChanged(Me)
            End Set
        End Property

        Public Sub SaveAs(ByVal fileName As String)
            FullName = Path.GetFullPath(fileName.Replace("\", "/"))
            Name = Path.GetFileName(FullName)
            DrawingFile.Save(Me, FullName)
        End Sub

        ''' <summary>Sets title and category as read from a file, raising no event.</summary>
        Friend Sub SetProperties(ByVal title As String, ByVal category As String)
            _title = title
            _category = category
        End Sub
    End Class

    Public Class Pages
        Inherits VisioStandIn.Items(Of Page)

        Private _doc As Document

        Friend Sub New(ByVal doc As Document)
            _doc = doc
        End Sub

        ''' <summary>Appends a page, named Page-N.</summary>
        Public Function Add() As Page
            Dim p As New Page(_doc, "Page-" & (_list.Count + 1))
            _list.Add(p)
            Return p
        End Function
    End Class

    Public Class Page
        Private _lastID As Integer

        Friend Sub New(ByVal doc As Document, ByVal name As String)
            Document = doc
            Me.Name = name
            Shapes = New Shapes()
            PageSheet = New Shape(Me, 0, "ThePage")
        End Sub

        Public ReadOnly Property Document As Document
        Public Property Name As String
        Public ReadOnly Property Shapes As Shapes
        ''' <summary>The page's own sheet: shapes are dropped on the page through it.</summary>
        Public ReadOnly Property PageSheet As Shape

        ''' <summary>
        ''' Names a new shape after its master: the master's name for the first on the page, then
        ''' Name.ID.
        ''' </summary>
        Friend Function AddShape(ByVal master As Master, Optional ByVal id As Integer = 0, Optional ByVal nameU As String = Nothing) As Shape
            If id = 0 Then id = _lastID + 1
            _lastID = Math.Max(_lastID, id)
            If nameU Is Nothing Then
                nameU = If(Shapes.Any(Function(s) s.NameU = master.Name), master.Name & "." & id, master.Name)
            End If
            Dim shape As New Shape(Me, id, nameU)
            If master IsNot Nothing Then
                For Each row In master.Rows
                    shape.AddRow(row.Key, row.Value)
                Next
            End If
            Shapes.Add(shape)
            Return shape
        End Function
    End Class

    Public Class Shapes
        Inherits VisioStandIn.Items(Of Shape)

        Friend Sub Add(ByVal s As Shape)
            _list.Add(s)
        End Sub

        Friend Sub Remove(ByVal s As Shape)
            _list.Remove(s)
        End Sub

        ''' <summary>Finds a shape by its ID.</summary>
        Public ReadOnly Property ItemFromID(ByVal id As Integer) As Shape
            Get
                Return _list.FirstOrDefault(Function(s) s.ID = id)
            End Get
        End Property
    End Class

    Public Class Shape

        Private _page As Page
        Private _cells As New Dictionary(Of String, Cell)(StringComparer.OrdinalIgnoreCase)
        Private _rows As New List(Of Cell)
        Private _glued As New List(Of Shape)

        Friend Sub New(ByVal page As Page, ByVal id As Integer, ByVal nameU As String)
            _page = page
            Me.ID = id
            Me.NameU = nameU
            Text = ""
            AddCell("Height", "1", VisSectionIndices.visSectionObject)
        End Sub

        Public ReadOnly Property ID As Integer
        Public ReadOnly Property NameU As String
        Public Property Text As String

        Public ReadOnly Property Name As String
            Get
                Return NameU
            End Get
        End Property

        ''' <summary>Nothing once the shape is deleted.</summary>
        Public ReadOnly Property ContainingPage As Page
            Get
                Return _page
            End Get
        End Property

        Friend ReadOnly Property Application As Application
            Get
                Return _page.Document.Application
            End Get
        End Property

        Friend Sub AddRow(ByVal row As String, ByVal formula As String)
            Dim name As String = "Prop." & row
            _rows.Add(AddCell(name, formula, VisSectionIndices.visSectionProp))
            For Each part In {"Prompt", "Label", "Format", "Type", "SortKey", "Invisible"}
                AddCell(name & "." & part, If(part = "Label", """" & row & """", ""), VisSectionIndices.visSectionProp)
            Next
        End Sub

        Friend Function AddCell(ByVal name As String, ByVal formula As String, ByVal section As VisSectionIndices) As Cell
            Dim c As New Cell(Me, name, section, formula)
            _cells(name) = c
            Return c
        End Function

        Friend Sub AddRowCell(ByVal c As Cell)
            _rows.Add(c)
        End Sub

        Friend ReadOnly Property AllCells As IEnumerable(Of Cell)
            Get
                Return _cells.Values
            End Get
        End Property

        ''' <summary>An unknown cell name throws, as in Visio.</summary>
        Public Function Cells(ByVal name As String) As Cell
            Dim c As Cell = Nothing
            If Not _cells.TryGetValue(name, c) Then Throw New ArgumentException("No cell named " & name & ".", name)
            Return c
        End Function

        Public Function CellsSRC(ByVal section As Short, ByVal row As Short, ByVal column As Short) As Cell
            ' Only custom property value cells can be reached by section, row and column, and any
            ' other request throws, while Visio's CellsSRC reaches cells in every section;
            ' RowCount likewise gives 0 for every section but the custom properties.
            If section <> VisSectionIndices.visSectionProp OrElse column <> VisCellIndices.visCustPropsValue Then Throw New ArgumentException("Only the custom property values are at hand.")
            Return _rows(row)
        End Function

        Public Function RowCount(ByVal section As Short) As Short
            Return CShort(If(section = VisSectionIndices.visSectionProp, _rows.Count, 0))
        End Function

        ''' <summary>The glued ends of a connector, start first; empty for any other shape.</summary>
        Public ReadOnly Property Connects As Connects
            Get
                Return New Connects(_glued.Select(Function(s) New Connect(Me, s)))
            End Get
        End Property

        Public Function Drop(ByVal master As Master, ByVal x As Double, ByVal y As Double) As Shape
            ' The x and y arguments are ignored here, while Visio places the dropped shape at
            ' those page coordinates.
            Dim s As Shape = _page.AddShape(master)
            Application.OnShapeAdded(s)
            Return s
        End Function

        ''' <summary>Adds a connector of the given master glued from this shape to the other.</summary>
        Public Sub AutoConnect(ByVal toShape As Shape, ByVal direction As VisAutoConnectDir, ByVal connector As Master)
            ' The direction is not read, so nothing is moved, while Visio places the target shape
            ' in the given direction unless it is visAutoConnectDirNone.
            Dim c As Shape = _page.AddShape(connector)
            c.Glue(Me)
            c.Glue(toShape)
            Application.OnShapeAdded(c)
            Application.OnConnectionsAdded(New Connects({New Connect(c, Me)}))
            Application.OnConnectionsAdded(New Connects({New Connect(c, toShape)}))
        End Sub

        Friend Sub Glue(ByVal target As Shape)
            _glued.Add(target)
        End Sub

        ''' <summary>Removes the shape from its page and unglues connectors from it.</summary>
        Public Sub Delete()
            Dim page As Page = _page
            If page Is Nothing Then Return
            Application.OnBeforeShapeDelete(Me)
            For Each s In page.Shapes
                s._glued.Remove(Me)
            Next
            page.Shapes.Remove(Me)
            _page = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' A cell holds a formula. A quoted literal gives its text, anything else the formula as it
    ''' stands.
    ''' </summary>
    Public Class Cell
        Private _formula As String

        Friend Sub New(ByVal shape As Shape, ByVal name As String, ByVal section As VisSectionIndices, ByVal formula As String)
            Me.Shape = shape
            Me.Name = name
            Me.Section = section
            _formula = formula
        End Sub

        Public ReadOnly Property Shape As Shape
        Public ReadOnly Property Name As String
        Public ReadOnly Property Section As Short

        Public ReadOnly Property LocalName As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>A leading = is dropped; a different formula raises CellChanged.</summary>
        Public Property Formula As String
            Get
                Return _formula
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If value.StartsWith("=") Then value = value.Substring(1)
                If value = _formula Then Return
                _formula = value
                If Shape.ContainingPage IsNot Nothing Then Shape.Application.OnCellChanged(Me)
            End Set
        End Property

        Public Function ResultStr(ByVal units As Object) As String
            ' The units argument is ignored and the formula is never evaluated: only a quoted
            ' literal is unwrapped, with doubled quotes made single, so a formula such as 2*3
            ' gives the text 2*3 and Result parses that text or gives 0. Visio computes the
            ' formula's result in the given units.
            If _formula.Length >= 2 AndAlso _formula.StartsWith("""") AndAlso _formula.EndsWith("""") Then
                Return _formula.Substring(1, _formula.Length - 2).Replace("""""", """")
            End If
            Return _formula
        End Function

        Public Function Result(ByVal units As Object) As Double
            Dim value As Double
            Return If(Double.TryParse(ResultStr(units), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value), value, 0)
        End Function
    End Class

    Public Class Connects
        Inherits VisioStandIn.Items(Of Connect)

        Friend Sub New(ByVal list As IEnumerable(Of Connect))
            _list.AddRange(list)
        End Sub

        ''' <summary>The shape glued to by the first connect.</summary>
        Public ReadOnly Property ToSheet As Shape
            Get
                Return _list(0).ToSheet
            End Get
        End Property
    End Class

    Public Class Connect
        Friend Sub New(ByVal fromSheet As Shape, ByVal toSheet As Shape)
            Me.FromSheet = fromSheet
            Me.ToSheet = toSheet
        End Sub

        Public ReadOnly Property FromSheet As Shape
        Public ReadOnly Property ToSheet As Shape
    End Class

    ''' <summary>The masters of a stencil, read from its text file: one a line, NAME|row|row=formula.</summary>
    Public Class Masters
        Inherits VisioStandIn.Items(Of Master)

        Friend Sub Load(ByVal lines As IEnumerable(Of String))
            For Each line In lines.Where(Function(l) l.Trim.Length > 0)
                Dim parts = line.Split("|"c)
                Dim m As New Master(parts(0).Trim)
                For Each row In parts.Skip(1)
                    Dim eq As Integer = row.IndexOf("="c)
                    m.Rows.Add(If(eq < 0, New KeyValuePair(Of String, String)(row.Trim, ""),
                                  New KeyValuePair(Of String, String)(row.Substring(0, eq).Trim, row.Substring(eq + 1))))
                Next
                _list.Add(m)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Master
            Get
                Dim m = _list.FirstOrDefault(Function(x) x.Name = name)
                If m Is Nothing Then Throw New ArgumentException("Object name not found.", name)
                Return m
            End Get
        End Property
    End Class

    Public Class Master
        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>Custom property rows: name and starting formula.</summary>
        Friend ReadOnly Property Rows As New List(Of KeyValuePair(Of String, String))
    End Class

    ''' <summary>The stand-in's own XML form of a drawing.</summary>
    Friend Module DrawingFile

        Sub Save(ByVal doc As Document, ByVal fileName As String)
            Dim xml As New XElement("drawing", New XAttribute("title", doc.Title), New XAttribute("category", doc.Category),
                doc.Pages.Select(Function(p) New XElement("page", New XAttribute("name", p.Name),
                    p.Shapes.Select(Function(s) New XElement("shape", New XAttribute("id", s.ID), New XAttribute("nameU", s.NameU),
                        New XAttribute("text", s.Text), New XAttribute("rows", String.Join("|", Enumerable.Range(0, s.RowCount(VisSectionIndices.visSectionProp)).Select(Function(r) s.CellsSRC(VisSectionIndices.visSectionProp, CShort(r), 0).Name))),
                        s.AllCells.Select(Function(c) New XElement("cell", New XAttribute("name", c.Name), New XAttribute("formula", c.Formula))),
                        s.Connects.Select(Function(c) New XElement("glue", New XAttribute("to", c.ToSheet.ID))))))))
            xml.Save(fileName)
        End Sub

        Function Load(ByVal app As Application, ByVal fileName As String) As Document
            Dim xml As XElement = XElement.Load(fileName)
            Dim doc As New Document(app, VisDocumentTypes.visTypeDrawing, Path.GetFileName(fileName), fileName)
            doc.SetProperties(xml.@title, xml.@category)
            For Each xp In xml.<page>
                Dim page As Page = doc.Pages.Add()
                page.Name = xp.@name
                For Each xs In xp.<shape>
                    Dim s As Shape = page.AddShape(Nothing, CInt(xs.@id), xs.@nameU)
                    s.Text = xs.@text
                    Dim rows = xs.@rows.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                    For Each xc In xs.<cell>
                        Dim name As String = xc.@name
                        Dim section = If(name.StartsWith("Prop."), VisSectionIndices.visSectionProp, VisSectionIndices.visSectionObject)
                        s.AddCell(name, xc.@formula, section)
                    Next
                    For Each row In rows
                        s.AddRowCell(s.Cells(row))
                    Next
                Next
                For Each xs In xp.<shape>
                    For Each xg In xs.<glue>
                        page.Shapes.ItemFromID(CInt(xs.@id)).Glue(page.Shapes.ItemFromID(CInt(xg.@to)))
                    Next
                Next
            Next
            Return doc
        End Function
    End Module

End Namespace

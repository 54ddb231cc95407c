' Sorts Visio shapes, from one page or from every page of a document, by how many connects each
' shape has. A shape with no connects goes into the disconnected list. A shape with two or more is
' wrapped as a Connection. A shape with exactly one is not kept. The ConnectionList is created
' from the Connection list when the container is built, and Starters and IsStarter read through
' it. Disconnected, Connected and Starters build a fresh ShapeList on every call.
Imports Microsoft.Office.Interop
'''<summary> Stellt Methoden zur Verfügung, welche für Visio-Dokumente gebraucht werden </summary>
Public NotInheritable Class ShapeContainer

#Region "Member"

	Private _connected As New List(Of Connection)
	Private _disconnected As New List(Of Visio.Shape)
	Private _connections As New ConnectionList(_connected)
	Private _name As String

#End Region

	Public Sub New()
		Me.New(String.Empty)
	End Sub

	Public Sub New(ByVal name As String)
		_name = name
	End Sub

	Public Sub New(ByVal doc As Visio.Document)
		Me.New()
		For Each page As Visio.Page In doc.Pages
			For Each s As Visio.Shape In page.Shapes
				Add(s)
			Next
		Next
	End Sub

	Public Sub New(ByVal doc As Visio.Document, ByVal pageNumber As Integer)
		Me.New()
		For Each s As Visio.Shape In doc.Pages(pageNumber).Shapes
			Add(s)
		Next
	End Sub

#Region "Methods"

	''' <summary>
	''' Empties both shape lists but keeps the name.
	''' </summary>
	Public Sub Clear()
		_connected.Clear()
		_disconnected.Clear()
	End Sub

	''' <summary>
	''' A count of exactly 1 matches neither case, so the shape is silently dropped. Nothing checks
	''' for duplicates, so adding the same shape twice stores it twice.
	''' </summary>
	Public Sub Add(ByVal s As Visio.Shape)
		Select Case s.Connects.Count
			Case 0
				_disconnected.Add(s)
			Case Is >= 2
				_connected.Add(New Connection(s))
		End Select
	End Sub

	''' <summary>
	''' Scans every stored connection and answers True as soon as the shape is at either end of one.
	''' </summary>
	Public Function IsConnected(ByVal s As Visio.Shape) As Boolean
		Dim value = False
		For Each con In _connected
			If con.From Is s Or con.To Is s Then
				value = True
				Exit For
			End If
		Next
		Return value
	End Function

	''' <summary>
	''' A shape counts as a starter when it is not a To end of any connection, so a shape never
	''' added at all also counts as a starter.
	''' </summary>
	Public Function IsStarter(ByVal s As Visio.Shape) As Boolean
		Return Not _connections.To.Contains(s)
	End Function

	Public Function GetProperties(ByVal shape As Visio.Shape) As ShapeProperties
		Return New ShapeProperties(shape)
	End Function

	Public Function PropertyCount(ByVal shape As Visio.Shape) As Integer
		Dim section As Int16 = CShort(Visio.VisSectionIndices.visSectionProp)
		Return shape.RowCount(section)
	End Function

	''' <summary>
	''' Returns the universal name up to its first dot, so "Decision.12" gives "Decision" and
	''' "Process" stays "Process". An empty name gives Nothing.
	''' </summary>
	Public Function GetShapeType(ByVal shape As Visio.Shape) As String
		Dim valueNameU As String = Nothing

		If shape.NameU.Length > 0 Then
			Dim index = shape.NameU.IndexOf(".")
			If index < 0 Then
				valueNameU = shape.NameU
			Else
				valueNameU = shape.NameU.Substring(0, index)
			End If
		End If
		Return valueNameU
	End Function

#End Region

#Region "Properties"

	''' <summary>
	''' Drops stored unconnected shapes that still appear as an endpoint of a stored connection.
	''' </summary>
	Public ReadOnly Property Disconnected() As ShapeList
		Get
			Dim result As New ShapeList
			For Each s In _disconnected
				If Not IsConnected(s) Then result.Add(s)
			Next
			Return result
		End Get
	End Property

	Public ReadOnly Property Connected() As ShapeList
		Get
			Dim value As New ShapeList
			For Each con In _connected
				If Not value.Contains(con.From) Then value.Add(con.From)
				If Not value.Contains(con.To) Then value.Add(con.To)
			Next
			Return value
		End Get
	End Property

	''' <summary>
	''' Collects the From end of each connection that is a starter. ShapeList.Add skips repeats, so
	''' a source with several outgoing connections is listed once.
	''' </summary>
	Public ReadOnly Property Starters() As ShapeList
		Get
			Dim value As New ShapeList
			For Each con In _connections
				If IsStarter(con.From) Then value.Add(con.From)
			Next
			Return value
		End Get
	End Property

	Public ReadOnly Property Connections() As ConnectionList
		Get
			Return _connections
		End Get
	End Property

	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal value As String)
			_name = value
		End Set
	End Property

#End Region

End Class

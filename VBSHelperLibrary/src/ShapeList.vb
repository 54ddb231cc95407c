' Holds Visio shapes in insertion order without repeats. It offers lookups and filters keyed on a
' shape's type, which is the part of its universal name before the first dot. Filter and Exclude
' share FilterHelper and return new lists. Join adds into this same list and returns it.
' ConvertInWayList wraps each shape as a NormalWay so the shapes can be used as a WayList.
Imports System.Linq
Imports Microsoft.Office.Interop
'''<summary> Ist eine Sammlung von Visio.Shapes </summary>
Public NotInheritable Class ShapeList
	Implements IEnumerable(Of Visio.Shape)

#Region "Member"

	Private _list As New List(Of Visio.Shape)

#End Region

	Public Sub New()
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
	''' Skips a shape that List.Contains already finds, so Count is the number of distinct shapes.
	''' </summary>
	Public Sub Add(ByVal shape As Visio.Shape)
		If Not _list.Contains(shape) Then _list.Add(shape)
	End Sub

	Public Function Contains(ByVal shape As Visio.Shape) As Boolean
		Return _list.Contains(shape)
	End Function

	''' <summary>
	''' Matches on type rather than on the full name, so "Process.3" is found by "Process".
	''' </summary>
	Public Function Contains(ByVal shapeName As String) As Boolean
		Dim value As Boolean = False
		Dim toFind() As String = {shapeName}
		For Each s In _list
			If GlobalFunctions.InArray(GetShapeType(s.NameU), toFind) Then
				value = True
				Exit For
			End If
		Next
		Return value
	End Function

	Public Sub Clear()
		_list.Clear()
	End Sub

	''' <summary>
	''' When include is True, keeps the shapes whose type is among names; when False, keeps the
	''' rest. With no names, Filter returns an empty list and Exclude returns every shape.
	''' </summary>
	Private Function FilterHelper(ByVal include As Boolean, ByVal ParamArray names() As String) As ShapeList
		Dim filtered As New ShapeList
		For Each s In _list
			If GlobalFunctions.InArray(GetShapeType(s.NameU), names) = include Then filtered.Add(s)
		Next
		Return filtered
	End Function

	Public Shared Function GetProperties(ByVal shape As Visio.Shape) As ShapeProperties
		Return New ShapeProperties(shape)
	End Function

	Public Shared Function PropertiesCount(ByVal shape As Visio.Shape) As Integer
		Dim section As Int16 = CShort(Visio.VisSectionIndices.visSectionProp)
		Return shape.RowCount(section)
	End Function

	Public Function Exclude(ByVal ParamArray names() As String) As ShapeList
		Return FilterHelper(False, names)
	End Function

	Public Function Filter(ByVal ParamArray names() As String) As ShapeList
		Return FilterHelper(True, names)
	End Function

	Public Shared Function GetShapeType(ByVal shape As Visio.Shape) As String
		Return GetShapeType(shape.NameU)
	End Function

	Public Shared Function GetShapeType(ByVal shapeNameU As String) As String
		Dim valueNameU As String = Nothing

		If shapeNameU.Length > 0 Then
			Dim index = shapeNameU.IndexOf(".")
			If index < 0 Then
				valueNameU = shapeNameU
			Else
				valueNameU = shapeNameU.Substring(0, index)
			End If
		End If
		Return valueNameU
	End Function

	''' <summary>
	''' Returns Nothing rather than an empty array when the list is empty. Each entry is a type, not
	''' a full name, and repeated types are kept.
	''' </summary>
	Public Function GetNames() As String()
		Dim value() As String = Nothing
		If _list.Count > 0 Then
			ReDim value(_list.Count - 1)
			For i As Integer = 0 To _list.Count - 1
				value(i) = GetShapeType(Item(i))
			Next
		End If
		Return value
	End Function

	'''<summary>vereinigt die OtherShapeList mit dieser ShapeList</summary>
	Public Function Join(ByVal otherShapeList As ShapeList) As ShapeList
		For Each s As Visio.Shape In otherShapeList
			Add(s)
		Next
		Return Me
	End Function

	'''<summary>konvertiert die shapes in normal ways, zur effizienteren Verwendung von WayLists</summary>
	Public Function ConvertInWayList() As WayList
		Dim wlist As New WayList
		For Each s As Visio.Shape In _list
			wlist.Add(New NormalWay(s))
		Next
		Return wlist
	End Function

#End Region

#Region "Properties"

	''' <summary>
	''' An index outside 0 to Count-1 returns Nothing instead of throwing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As Visio.Shape
		Get
			Dim value As Visio.Shape = Nothing
			If index >= 0 AndAlso index < _list.Count Then value = _list(index)
			Return value
		End Get
	End Property

	''' <summary>
	''' Compares the full universal name exactly, unlike Contains(String), and returns the first
	''' match or Nothing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal name As String) As Visio.Shape
		Get
			Dim found = From t In _list Where t.NameU = name _
					Select t
			Dim value As Visio.Shape = Nothing
			If found.Count > 0 Then value = found.First

			Return value
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Return _list.Count
		End Get
	End Property

#End Region

#Region "IEnumerable"

	Private Function GetEnumeratorGeneric1() As System.Collections.Generic.IEnumerator(Of Visio.Shape) Implements System.Collections.Generic.IEnumerable(Of Visio.Shape).GetEnumerator
		Return _list.GetEnumerator
	End Function

	Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return _list.GetEnumerator
	End Function

#End Region

End Class

' Reads a shape's custom property section into a dictionary. Each entry maps the cell's local
' name, with "Prop." removed, to the cell's trimmed string result. Entries can be read by name or
' by position.
Imports System.Linq
Imports Microsoft.Office.Interop
'''<summary> Repräsentiert die Dictionary eines Visio.Shapes, welche die Dictionary-Einträge beinhaltet </summary>
Public NotInheritable Class ShapeProperties
	'Gibt die Dictionary eines Visio.Shapes an, welche die Dictionary-Einträge beinhaltet
#Region "Member"

	Private _list As Dictionary(Of String, String)

#End Region

	Protected Friend Sub New(ByVal shape As Visio.Shape)
		Dim sectRow As Int16 = CShort(Visio.VisSectionIndices.visSectionProp)
		Dim col As Int16 = CShort(Visio.VisCellIndices.visCustPropsValue)
		Dim rowEnd As Int16 = 0
		' A Nothing shape leaves rowEnd at 0, so the loop is skipped and the dictionary stays
		' empty.
		If shape IsNot Nothing Then rowEnd = shape.RowCount(sectRow)

		_list = New Dictionary(Of String, String)

		For i As Integer = 0 To rowEnd - 1
			Dim cell = shape.CellsSRC(sectRow, CShort(i), col)
			' For example, "Prop.Cost" becomes the key "Cost". Dictionary.Add throws if two rows
			' produce the same key.
			Dim cellName = cell.LocalName.Replace("Prop.", String.Empty)
			_list.Add(cellName, cell.ResultStr(0).Trim)
		Next
	End Sub

	''' <summary>
	''' An unknown name throws KeyNotFoundException.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal name As String) As String
		Get
			Return _list(name)
		End Get
	End Property

	''' <summary>
	''' The position follows the dictionary's enumeration order, which is the same order Names uses.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As String
		Get
			Return _list.ElementAt(index).Value
		End Get
	End Property

	Public ReadOnly Property Names() As String()
		Get
			Return _list.Keys.ToArray
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Return _list.Count
		End Get
	End Property

End Class

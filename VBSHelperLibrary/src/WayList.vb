' Keeps an ordered list of IWay items and accepts repeats. It can look up a DecideWay by the shape
' that makes the decision.
Imports Microsoft.Office.Interop
'''<summary> Repräsentiert eine Liste von Wegabschnitten. (Hauptweg, der einzelne Wege abzeigt, muss auch vorhanden sein)</summary>
Public Class WayList
	Implements IEnumerable(Of IWay)

#Region "Member"

	Private _list As New List(Of IWay)

#End Region

	Public Sub Add(ByVal anyWay As IWay)
		_list.Add(anyWay)
	End Sub

#Region "Methods"

	Public Function HaveDecideWay(ByVal shape As Visio.Shape) As Boolean
		Return GetDecideWay(shape) IsNot Nothing
	End Function

	'''<summary>sucht eine Decide-Way mit dem angegebenen Visio.Shapes</summary>
	Public Function GetDecideWay(ByVal decideParentShape As Visio.Shape) As DecideWay
		Dim value As DecideWay = Nothing
		For Each w In _list
			If TypeOf w Is DecideWay Then
				Dim way = DirectCast(w, DecideWay)
				If way.DecideParent Is decideParentShape Then
					value = way
					Exit For
				End If
			End If
		Next
		Return value
	End Function

#End Region

#Region "Properties"
	Public ReadOnly Property Count() As Integer
		Get
			Return _list.Count
		End Get
	End Property

	''' <summary>
	''' An index out of range throws, unlike ShapeList.Item, which returns Nothing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal index As Integer) As IWay
		Get
			Return _list(index)
		End Get
	End Property
#End Region

#Region "IEnumerable"

	Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return _list.GetEnumerator
	End Function

	Private Function GetEnumeratorGeneric() As System.Collections.Generic.IEnumerator(Of IWay) Implements System.Collections.Generic.IEnumerable(Of IWay).GetEnumerator
		Return _list.GetEnumerator
	End Function

#End Region

End Class

Imports Microsoft.Office.Interop
'''<summary> Wird verwendet, um normale Pfade abzudbilden </summary>
Public Class NormalWay
	Implements IWay

#Region "Member"

	Private _shape As Visio.Shape = Nothing

#End Region

	''' <summary>
	''' Wraps one shape as a plain path step with no branch; the shape is not checked.
	''' </summary>
	Public Sub New(ByVal shape As Visio.Shape)
		_shape = shape
	End Sub

	Public ReadOnly Property Shape() As Visio.Shape
		Get
			Return _shape
		End Get
	End Property
End Class

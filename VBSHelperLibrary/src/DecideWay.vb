' Models a decision point in a flow built from Visio shapes: the deciding shape, a WayList for
' each branch, and a flag saying which branch, if any, loops. The constructor starts both branches
' empty and non-looping. Only code inside the assembly can set the deciding shape and the loop
' side. GetLoopBody uses the loop side to pick one branch.
Imports Microsoft.Office.Interop
'''<summary> Wird verwendet, um Entscheidungen abzubilden </summary>
Public Class DecideWay
	Implements IWay

#Region "Member"

	Private _decideParent As Visio.Shape = Nothing
	Private _trueSide As WayList = Nothing
	Private _falseSide As WayList = Nothing
	Private _loopSide As LoopSideEnum = LoopSideEnum.IsNotLoop

#End Region


#Region "Enumerationen" 'Enums to Declare "Where the loop is situated on"

	Public Enum LoopSideEnum
		IsNotLoop = 0
		LoopOnTrueSide = 1
		LoopOnFalseSide = 2
		LoopOnBothSides = 3
	End Enum

#End Region

	Protected Friend Sub New()
		_trueSide = New WayList
		_falseSide = New WayList
		_loopSide = LoopSideEnum.IsNotLoop
    End Sub

#Region "Properties"

	Public Property DecideParent() As Visio.Shape
		Get
			Return _decideParent
		End Get
		Protected Friend Set(ByVal value As Visio.Shape)
			_decideParent = value
		End Set
	End Property

	Public ReadOnly Property TrueSide() As WayList
		Get
			Return _trueSide
		End Get
	End Property

	Public ReadOnly Property FalseSide() As WayList
		Get
			Return _falseSide
		End Get
	End Property

	Public Property LoopSide() As LoopSideEnum
		Get
			Return _loopSide
		End Get
		Protected Friend Set(ByVal value As LoopSideEnum)
			_loopSide = value
		End Set
	End Property

#End Region

#Region "Methods"

	Public Function IsLoop() As Boolean
		Return (_loopSide <> LoopSideEnum.IsNotLoop)
    End Function

	''' <summary>
	''' With external False this returns the looping branch; with True it returns the other branch.
	''' For example, LoopOnTrueSide gives TrueSide, or FalseSide when external is True. For
	''' IsNotLoop and LoopOnBothSides neither test matches, so the result is Nothing.
	''' </summary>
	Public Function GetLoopBody(Optional ByVal external As Boolean = False) As WayList
		Dim loopBody As WayList = Nothing
		If Not external Then
			If LoopSide = LoopSideEnum.LoopOnTrueSide Then loopBody = TrueSide Else If LoopSide = LoopSideEnum.LoopOnFalseSide Then loopBody = FalseSide
		Else
			If LoopSide = LoopSideEnum.LoopOnTrueSide Then loopBody = FalseSide Else If LoopSide = LoopSideEnum.LoopOnFalseSide Then loopBody = TrueSide
		End If
		Return loopBody
	End Function

#End Region

End Class

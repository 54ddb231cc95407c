' Stand-in for Office's command bars (Microsoft.Office.Core), part of the add-in's host: not Office.
' Only the members the add-in calls.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Class CommandBars
        ''' <summary>Starts with the host's top-level menus.</summary>
        Public ReadOnly Property ActiveMenuBar As New CommandBar(
            {"&File", "&Edit", "&View", "&Insert", "F&ormat", "&Tools", "&Data", "&Shape", "&Window", "&Help"})
    End Class

    Public Class CommandBar
        Friend Sub New(ByVal menus As String())
            For Each caption In menus
                Controls.Add(MsoControlType.msoControlPopup).Caption = caption
            Next
        End Sub

        Public ReadOnly Property Controls As New CommandBarControls()

        ''' <summary>The first control with that tag, searched through the popups too, or Nothing.</summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing,
                                    Optional ByVal Tag As Object = Nothing) As CommandBarControl
            ' Type and Id are ignored in this stub and only Tag is matched, unlike Office, where
            ' FindControl can also select a control by its type and its id.
            Return Controls.Find(CStr(Tag))
        End Function
    End Class

    Public Class CommandBarControls
        Inherits VisioStandIn.Items(Of CommandBarControl)


        ''' <summary>Before is the 1-based position to insert at; without it the control goes last.</summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing,
                            Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing,
                            Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl
            ' Any type other than a popup gives a button in this stub, and Id, Parameter and
            ' Temporary are ignored, unlike Office, which builds the kind of control the type
            ' names and can copy a built-in control by Id.
            If CType(Type, MsoControlType) = MsoControlType.msoControlPopup Then
                control = New CommandBarPopup(Me)
            Else
                control = New CommandBarButton(Me)
            End If
            If Before Is Nothing Then
                _list.Add(control)
            Else
                _list.Insert(CInt(Before) - 1, control)
            End If
            Return control
        End Function

        Friend Sub Remove(ByVal control As CommandBarControl)
            _list.Remove(control)
        End Sub

        Friend Function Find(ByVal tag As String) As CommandBarControl
            For Each c In _list
                If c.Tag = tag Then Return c
                If TypeOf c Is CommandBarPopup Then
                    Dim inner = DirectCast(c, CommandBarPopup).Controls.Find(tag)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public MustInherit Class CommandBarControl
        Private _parent As CommandBarControls

        Friend Sub New(ByVal parent As CommandBarControls)
            _parent = parent
        End Sub

        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property BeginGroup As Boolean

        Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
            _parent.Remove(Me)
        End Sub

        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Friend Sub New(ByVal parent As CommandBarControls)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property Controls As New CommandBarControls()
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal parent As CommandBarControls)
            MyBase.New(parent)
        End Sub

        Public Property FaceId As Integer

        ''' <summary>Runs the button: raises Click.</summary>
        Public Overrides Sub Execute()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

End Namespace

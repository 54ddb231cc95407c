''' <summary>
''' Gives the add-in's code the running add-in; the add-in sets it when the host initializes it.
''' </summary>
Friend NotInheritable Class Globals
    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn As ThisAddIn
End Class

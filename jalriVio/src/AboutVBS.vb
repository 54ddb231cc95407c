''' <summary>
''' On load, the version label shows the application's product version.
''' </summary>
Public Class AboutVBS

    Private Sub AboutVBS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = String.Format("Version {0}", ProductVersion)
    End Sub

End Class

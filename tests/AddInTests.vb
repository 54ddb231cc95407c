''' <summary>The add-in's menu jobs, through the stand-in's typed commands.</summary>
Public Class AddInTests
    Implements IDisposable

    Private ReadOnly s As New Session

    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
    End Sub

    <Fact>
    Public Sub MenuHasTheVbsButtons()
        Dim menu = s.Run("menu")
        Assert.Contains("V&BS" & vbLf & "    &New Simulation" & vbLf & "    &Open With Stencils" & vbLf &
                        "    &Generate Simulation Code" & vbLf & "    &About Visio Basic for Simulations", menu.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutBox()
        Dim run = s.Begin("click About Visio Basic for Simulations")
        Dim about = s.WaitFor("AboutVBS")
        Assert.Equal("Visio Basic for Simulations", s.UI(Function() Session.Find(Of Label)(about, "lblTitle").Text))
        s.Click(about, "btnOk")
        Assert.Contains("clicked", s.Finish(run))
    End Sub
End Class

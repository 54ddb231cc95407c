Public Class Scratch
    <Fact>
    Public Sub NewSim()
        Using s As New Session
            s.NewBank()
            Console.WriteLine(s.Run("docs"))
            Console.WriteLine(s.Run("pages"))
            Console.WriteLine(s.Run("page 2") & s.Run("show") & s.Run("page 3") & s.Run("show") & s.Run("page 1"))
            Dim gen = s.Begin("click Generate Simulation Code")
            Console.WriteLine("MSG: " & s.Answer())
            Console.WriteLine(s.Finish(gen))
            Dim cw = s.WaitFor("Compile")
            Console.WriteLine(s.UI(Function() Session.Find(Of TextBox)(cw, "txtSourceCode").Text))
            Console.WriteLine(s.UI(Function() String.Join(vbLf, Session.Find(Of DataGridView)(cw, "grdDebug").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value & "|" & r.Cells(2).Value))))
            Console.WriteLine(s.UI(Function() Session.Find(Of CheckBox)(cw, "chkErrors").Text & " " & Session.Find(Of CheckBox)(cw, "chkWarnings").Text))
            Dim ex = s.BeginClick(cw, "btnExecute")
            Console.WriteLine(s.UI(Function() String.Join(vbLf, Session.Find(Of DataGridView)(cw, "grdDebug").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value & "|" & r.Cells(2).Value))))
            Dim rep = s.WaitFor("frmReport")
            Console.WriteLine(s.UI(Function() String.Join(vbLf, Session.Find(Of DataGridView)(rep, "grdStatistics").Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))))
            Console.WriteLine(s.UI(Function() String.Join(vbLf, Session.Find(Of DataGridView)(rep, "grdHistory").Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))))
            s.Click(rep, "btnClose")
            s.Finish(ex)
            Console.WriteLine(s.Run("page 2"))
            Console.WriteLine(s.Run("show"))
        End Using
    End Sub
End Class

''' <summary>
''' Shows a simulation's queue and resource statistics and its event history in two grids, and can
''' export the grid on the selected tab as a CSV file. The constructor stores the simulation and a
''' cutoff time, builds the form's controls, and then fills both grids through Draw. Draw must run
''' after InitializeComponent because it writes into the grids. Export picks a grid by tab index,
''' turns it into text with GridToCSV, and writes that text to the file chosen in the save dialog.
''' </summary>
Public Class frmReport
    Private _simulation As BSFSimulation
    ''' <summary>
    ''' Cutoff time: it is passed to AverageLen, and Draw highlights history events that come later
    ''' than it.
    ''' </summary>
    Private _time As Integer
    Public Sub New(ByVal simulation As BSFSimulation, ByVal time As Integer)
        _simulation = simulation
        _time = time
        InitializeComponent()
        Draw()
    End Sub
    Public Sub Draw()
        Me.Cursor = Cursors.WaitCursor
        ' Clearing both grids first lets Draw be called again without adding duplicate rows.
        grdStatistics.Rows.Clear()
        grdHistory.Rows.Clear()
        For Each item As String In _simulation.Queues
            Dim simQueue As Queue = _simulation.Queues(item)
            ' Queue and resource rows fill the same seven columns, and the second column tells
            ' them apart.
            grdStatistics.Rows.Add(item, "Queue", simQueue.In, simQueue.Out, simQueue.Now, simQueue.AverageStay, simQueue.AverageLen(_time))
        Next
        For Each item As String In _simulation.Resources
            Dim simResource As Resource = _simulation.Resources(item)
            grdStatistics.Rows.Add(item, "Resource", simResource.In, simResource.Out, simResource.Now, simResource.AverageStay, simResource.AverageLen(_time))
        Next
        For Each item As Integer In _simulation.FutureEvents.History.Keys
            Dim fEvent As FutureEvents.Event = _simulation.FutureEvents.History(item)
            grdHistory.Rows.Add(item, fEvent.Name, fEvent.Time)
            ' Only events later than the cutoff turn red: with _time 100, an event at 120 is
            ' marked and one at 100 is not.
            If fEvent.Time > _time Then
                grdHistory.Rows(grdHistory.Rows.Count - 1).DefaultCellStyle.BackColor = Color.Red
            End If
        Next
        Me.Cursor = Cursors.Default
    End Sub

    Private Function GridToCSV(ByVal grid As DataGridView) As String
        Dim sb As New System.Text.StringBuilder()
        Dim row, header As String

        ' Header starts as Nothing so the first column gets no leading comma, because
        ' concatenating Nothing with a string gives just the string.
        header = Nothing
        For iCol As Integer = 0 To grid.Columns.Count - 1
            If header IsNot Nothing Then
                header = header & ","
            End If
            header = header & """" + grid.Columns(iCol).HeaderText + """"
        Next
        sb.AppendLine(header)

        For Each R As DataGridViewRow In grid.Rows
            row = Nothing
            For Each C As DataGridViewCell In R.Cells
                If row IsNot Nothing Then
                    row = row & ","
                End If
                ' In numeric cells, commas become periods so a decimal comma such as 3,5 is
                ' written as "3.5" and does not split the field. Other values have embedded quotes
                ' doubled.
                If IsNumeric(C.Value) Then
                    row = row + """" + CStr(C.Value).Replace(",", ".") + """"
                Else
                    row = row & ("""" & CStr(C.Value).Replace("""", """""") & """")
                End If
            Next
            ' Row stays Nothing only for a row with no cells, and such rows are skipped.
            If row IsNot Nothing Then
                sb.AppendLine(row)
            End If
        Next

        Return sb.ToString
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub Export()
        With SaveFileDialog1
            .FileName = TabControl1.SelectedTab.Text
            .Title = "Export " & .FileName & " (.csv)"
            .Filter = "Comma-separated values |*.csv"
            If .ShowDialog <> DialogResult.Cancel Then
                Me.Cursor = Cursors.WaitCursor
                Dim writer As System.IO.StreamWriter = Nothing
                Try
                    writer = New System.IO.StreamWriter(.FileName)
                    writer.AutoFlush = False
                    ' Index 0 is the statistics tab, and any other tab exports the history grid.
                    writer.Write(GridToCSV(If(TabControl1.SelectedIndex = 0, grdStatistics, grdHistory)))
                    writer.Flush()
                    writer.Close()
                    MsgBox("File successfully exported.", MsgBoxStyle.Information)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Finally
                    ' Closes the file also when writing it failed.
                    If writer IsNot Nothing Then writer.Close()
                    writer = Nothing
                    Me.Cursor = Cursors.Default
                End Try
            End If
        End With
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Export()
    End Sub
End Class

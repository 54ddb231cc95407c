<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.Statistics = New System.Windows.Forms.TabPage
        Me.grdStatistics = New System.Windows.Forms.DataGridView
        Me.ObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.InCount = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OutCount = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.NowCount = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AvgStay = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AvgLen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.History = New System.Windows.Forms.TabPage
        Me.grdHistory = New System.Windows.Forms.DataGridView
        Me.EventID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.EventName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ExecutedAt = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.TabControl1.SuspendLayout()
        Me.Statistics.SuspendLayout()
        CType(Me.grdStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.History.SuspendLayout()
        CType(Me.grdHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.Statistics)
        Me.TabControl1.Controls.Add(Me.History)
        Me.TabControl1.Location = New System.Drawing.Point(1, 1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(585, 406)
        Me.TabControl1.TabIndex = 0
        '
        'Statistics
        '
        Me.Statistics.Controls.Add(Me.grdStatistics)
        Me.Statistics.Location = New System.Drawing.Point(4, 22)
        Me.Statistics.Name = "Statistics"
        Me.Statistics.Padding = New System.Windows.Forms.Padding(3)
        Me.Statistics.Size = New System.Drawing.Size(577, 380)
        Me.Statistics.TabIndex = 0
        Me.Statistics.Text = "Statistics"
        Me.Statistics.UseVisualStyleBackColor = True
        '
        'grdStatistics
        '
        Me.grdStatistics.AllowUserToAddRows = False
        Me.grdStatistics.AllowUserToDeleteRows = False
        Me.grdStatistics.AllowUserToResizeRows = False
        Me.grdStatistics.BackgroundColor = System.Drawing.SystemColors.Control
        Me.grdStatistics.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdStatistics.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdStatistics.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ObjectName, Me.ObjectType, Me.InCount, Me.OutCount, Me.NowCount, Me.AvgStay, Me.AvgLen})
        Me.grdStatistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdStatistics.Location = New System.Drawing.Point(3, 3)
        Me.grdStatistics.MultiSelect = False
        Me.grdStatistics.Name = "grdStatistics"
        Me.grdStatistics.ReadOnly = True
        Me.grdStatistics.RowHeadersVisible = False
        Me.grdStatistics.Size = New System.Drawing.Size(571, 374)
        Me.grdStatistics.TabIndex = 0
        '
        'ObjectName
        '
        Me.ObjectName.HeaderText = "Name"
        Me.ObjectName.Name = "ObjectName"
        Me.ObjectName.ReadOnly = True
        Me.ObjectName.Width = 200
        '
        'ObjectType
        '
        Me.ObjectType.HeaderText = "Type"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        Me.ObjectType.Width = 70
        '
        'InCount
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.InCount.DefaultCellStyle = DataGridViewCellStyle1
        Me.InCount.HeaderText = "IN"
        Me.InCount.Name = "InCount"
        Me.InCount.ReadOnly = True
        Me.InCount.Width = 50
        '
        'OutCount
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.OutCount.DefaultCellStyle = DataGridViewCellStyle2
        Me.OutCount.HeaderText = "OUT"
        Me.OutCount.Name = "OutCount"
        Me.OutCount.ReadOnly = True
        Me.OutCount.Width = 50
        '
        'NowCount
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.NowCount.DefaultCellStyle = DataGridViewCellStyle3
        Me.NowCount.HeaderText = "Now"
        Me.NowCount.Name = "NowCount"
        Me.NowCount.ReadOnly = True
        Me.NowCount.Width = 50
        '
        'AvgStay
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.AvgStay.DefaultCellStyle = DataGridViewCellStyle4
        Me.AvgStay.HeaderText = "AvgStay"
        Me.AvgStay.Name = "AvgStay"
        Me.AvgStay.ReadOnly = True
        Me.AvgStay.Width = 75
        '
        'AvgLen
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.AvgLen.DefaultCellStyle = DataGridViewCellStyle5
        Me.AvgLen.HeaderText = "AvgLen"
        Me.AvgLen.Name = "AvgLen"
        Me.AvgLen.ReadOnly = True
        Me.AvgLen.Width = 75
        '
        'History
        '
        Me.History.Controls.Add(Me.grdHistory)
        Me.History.Location = New System.Drawing.Point(4, 22)
        Me.History.Name = "History"
        Me.History.Padding = New System.Windows.Forms.Padding(3)
        Me.History.Size = New System.Drawing.Size(577, 380)
        Me.History.TabIndex = 1
        Me.History.Text = "History"
        Me.History.UseVisualStyleBackColor = True
        '
        'grdHistory
        '
        Me.grdHistory.AllowUserToAddRows = False
        Me.grdHistory.AllowUserToDeleteRows = False
        Me.grdHistory.AllowUserToResizeRows = False
        Me.grdHistory.BackgroundColor = System.Drawing.SystemColors.Control
        Me.grdHistory.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdHistory.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.EventID, Me.EventName, Me.ExecutedAt})
        Me.grdHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdHistory.Location = New System.Drawing.Point(3, 3)
        Me.grdHistory.MultiSelect = False
        Me.grdHistory.Name = "grdHistory"
        Me.grdHistory.ReadOnly = True
        Me.grdHistory.RowHeadersVisible = False
        Me.grdHistory.Size = New System.Drawing.Size(571, 374)
        Me.grdHistory.TabIndex = 2
        '
        'EventID
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.EventID.DefaultCellStyle = DataGridViewCellStyle6
        Me.EventID.HeaderText = "Event ID"
        Me.EventID.Name = "EventID"
        Me.EventID.ReadOnly = True
        '
        'EventName
        '
        Me.EventName.HeaderText = "EventName"
        Me.EventName.Name = "EventName"
        Me.EventName.ReadOnly = True
        Me.EventName.Width = 345
        '
        'ExecutedAt
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.ExecutedAt.DefaultCellStyle = DataGridViewCellStyle7
        Me.ExecutedAt.HeaderText = "ExecutedAt"
        Me.ExecutedAt.Name = "ExecutedAt"
        Me.ExecutedAt.ReadOnly = True
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnExport.Location = New System.Drawing.Point(412, 412)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(82, 23)
        Me.btnExport.TabIndex = 1
        Me.btnExport.Text = "Export (.csv)"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(500, 412)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(82, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 440)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Simulation Report"
        Me.TabControl1.ResumeLayout(False)
        Me.Statistics.ResumeLayout(False)
        CType(Me.grdStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.History.ResumeLayout(False)
        CType(Me.grdHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents grdStatistics As System.Windows.Forms.DataGridView
    Friend WithEvents History As System.Windows.Forms.TabPage
    Friend WithEvents Statistics As System.Windows.Forms.TabPage
    Friend WithEvents grdHistory As System.Windows.Forms.DataGridView
    Friend WithEvents ObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OutCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NowCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AvgStay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AvgLen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents EventID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EventName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExecutedAt As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

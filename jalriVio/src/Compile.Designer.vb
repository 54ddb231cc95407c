<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Compile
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
        Me.components = New System.ComponentModel.Container()
        Me.btnCompile = New System.Windows.Forms.Button()
        Me.chkErrors = New System.Windows.Forms.CheckBox()
        Me.chkWarnings = New System.Windows.Forms.CheckBox()
        Me.btnExecute = New System.Windows.Forms.Button()
        Me.tabDebug = New System.Windows.Forms.TabControl()
        Me.Messages = New System.Windows.Forms.TabPage()
        Me.grdDebug = New System.Windows.Forms.DataGridView()
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PageName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ShapesDebug = New System.Windows.Forms.TabPage()
        Me.txtPagina = New System.Windows.Forms.TextBox()
        Me.btnShowShapes = New System.Windows.Forms.Button()
        Me.lstProperties = New System.Windows.Forms.ListBox()
        Me.lstStarters = New System.Windows.Forms.ListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lstDisconnected = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstConnected = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblProperties = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSourceCode = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TextFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisualBasicFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisualBasicProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.chkCompact = New System.Windows.Forms.CheckBox()
        Me.tabDebug.SuspendLayout()
        Me.Messages.SuspendLayout()
        CType(Me.grdDebug, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ShapesDebug.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCompile
        '
        Me.btnCompile.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCompile.Location = New System.Drawing.Point(103, 274)
        Me.btnCompile.Name = "btnCompile"
        Me.btnCompile.Size = New System.Drawing.Size(103, 24)
        Me.btnCompile.TabIndex = 1
        Me.btnCompile.Text = "Refresh Code"
        Me.btnCompile.UseVisualStyleBackColor = True
        '
        'chkErrors
        '
        Me.chkErrors.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkErrors.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkErrors.Checked = True
        Me.chkErrors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkErrors.Enabled = False
        Me.chkErrors.Location = New System.Drawing.Point(505, 274)
        Me.chkErrors.Name = "chkErrors"
        Me.chkErrors.Size = New System.Drawing.Size(100, 24)
        Me.chkErrors.TabIndex = 3
        Me.chkErrors.Text = "0 Errors"
        Me.chkErrors.UseVisualStyleBackColor = True
        '
        'chkWarnings
        '
        Me.chkWarnings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkWarnings.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkWarnings.Checked = True
        Me.chkWarnings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWarnings.Enabled = False
        Me.chkWarnings.Location = New System.Drawing.Point(609, 274)
        Me.chkWarnings.Name = "chkWarnings"
        Me.chkWarnings.Size = New System.Drawing.Size(102, 24)
        Me.chkWarnings.TabIndex = 4
        Me.chkWarnings.Text = "0 Warnings"
        Me.chkWarnings.UseVisualStyleBackColor = True
        '
        'btnExecute
        '
        Me.btnExecute.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnExecute.Enabled = False
        Me.btnExecute.Location = New System.Drawing.Point(212, 274)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(103, 24)
        Me.btnExecute.TabIndex = 2
        Me.btnExecute.Text = "Run Code"
        Me.btnExecute.UseVisualStyleBackColor = True
        '
        'tabDebug
        '
        Me.tabDebug.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabDebug.Controls.Add(Me.Messages)
        Me.tabDebug.Controls.Add(Me.ShapesDebug)
        Me.tabDebug.Location = New System.Drawing.Point(4, 306)
        Me.tabDebug.Name = "tabDebug"
        Me.tabDebug.SelectedIndex = 0
        Me.tabDebug.Size = New System.Drawing.Size(708, 163)
        Me.tabDebug.TabIndex = 5
        '
        'Messages
        '
        Me.Messages.Controls.Add(Me.grdDebug)
        Me.Messages.Location = New System.Drawing.Point(4, 22)
        Me.Messages.Name = "Messages"
        Me.Messages.Padding = New System.Windows.Forms.Padding(3)
        Me.Messages.Size = New System.Drawing.Size(700, 137)
        Me.Messages.TabIndex = 0
        Me.Messages.Text = "Messages"
        Me.Messages.UseVisualStyleBackColor = True
        '
        'grdDebug
        '
        Me.grdDebug.AllowUserToAddRows = False
        Me.grdDebug.AllowUserToDeleteRows = False
        Me.grdDebug.AllowUserToResizeRows = False
        Me.grdDebug.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdDebug.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdDebug.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Type, Me.Description, Me.PageName})
        Me.grdDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdDebug.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdDebug.Location = New System.Drawing.Point(3, 3)
        Me.grdDebug.MultiSelect = False
        Me.grdDebug.Name = "grdDebug"
        Me.grdDebug.RowHeadersVisible = False
        Me.grdDebug.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDebug.Size = New System.Drawing.Size(694, 131)
        Me.grdDebug.TabIndex = 6
        '
        'Type
        '
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        Me.Type.ReadOnly = True
        Me.Type.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Type.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Description
        '
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.Description.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Description.Width = 426
        '
        'PageName
        '
        Me.PageName.HeaderText = "Location"
        Me.PageName.Name = "PageName"
        Me.PageName.ReadOnly = True
        Me.PageName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PageName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PageName.Width = 150
        '
        'ShapesDebug
        '
        Me.ShapesDebug.Controls.Add(Me.txtPagina)
        Me.ShapesDebug.Controls.Add(Me.btnShowShapes)
        Me.ShapesDebug.Controls.Add(Me.lstProperties)
        Me.ShapesDebug.Controls.Add(Me.lstStarters)
        Me.ShapesDebug.Controls.Add(Me.Label4)
        Me.ShapesDebug.Controls.Add(Me.lstDisconnected)
        Me.ShapesDebug.Controls.Add(Me.Label2)
        Me.ShapesDebug.Controls.Add(Me.lstConnected)
        Me.ShapesDebug.Controls.Add(Me.Label1)
        Me.ShapesDebug.Controls.Add(Me.lblProperties)
        Me.ShapesDebug.Controls.Add(Me.Label3)
        Me.ShapesDebug.Location = New System.Drawing.Point(4, 22)
        Me.ShapesDebug.Name = "ShapesDebug"
        Me.ShapesDebug.Padding = New System.Windows.Forms.Padding(3)
        Me.ShapesDebug.Size = New System.Drawing.Size(700, 137)
        Me.ShapesDebug.TabIndex = 1
        Me.ShapesDebug.Text = "ShapeInspector"
        Me.ShapesDebug.UseVisualStyleBackColor = True
        '
        'txtPagina
        '
        Me.txtPagina.Location = New System.Drawing.Point(35, 6)
        Me.txtPagina.Name = "txtPagina"
        Me.txtPagina.Size = New System.Drawing.Size(29, 21)
        Me.txtPagina.TabIndex = 7
        Me.txtPagina.Text = "1"
        Me.txtPagina.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnShowShapes
        '
        Me.btnShowShapes.Location = New System.Drawing.Point(66, 5)
        Me.btnShowShapes.Name = "btnShowShapes"
        Me.btnShowShapes.Size = New System.Drawing.Size(50, 23)
        Me.btnShowShapes.TabIndex = 8
        Me.btnShowShapes.Text = "Show"
        Me.btnShowShapes.UseVisualStyleBackColor = True
        '
        'lstProperties
        '
        Me.lstProperties.FormattingEnabled = True
        Me.lstProperties.Location = New System.Drawing.Point(463, 19)
        Me.lstProperties.Name = "lstProperties"
        Me.lstProperties.Size = New System.Drawing.Size(220, 108)
        Me.lstProperties.TabIndex = 12
        '
        'lstStarters
        '
        Me.lstStarters.FormattingEnabled = True
        Me.lstStarters.Location = New System.Drawing.Point(238, 86)
        Me.lstStarters.Name = "lstStarters"
        Me.lstStarters.Size = New System.Drawing.Size(202, 43)
        Me.lstStarters.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(235, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Starters:"
        '
        'lstDisconnected
        '
        Me.lstDisconnected.FormattingEnabled = True
        Me.lstDisconnected.Location = New System.Drawing.Point(238, 19)
        Me.lstDisconnected.Name = "lstDisconnected"
        Me.lstDisconnected.Size = New System.Drawing.Size(202, 43)
        Me.lstDisconnected.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(235, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Disconnected:"
        '
        'lstConnected
        '
        Me.lstConnected.FormattingEnabled = True
        Me.lstConnected.Location = New System.Drawing.Point(6, 47)
        Me.lstConnected.Name = "lstConnected"
        Me.lstConnected.Size = New System.Drawing.Size(210, 82)
        Me.lstConnected.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Connected:"
        '
        'lblProperties
        '
        Me.lblProperties.AutoSize = True
        Me.lblProperties.Location = New System.Drawing.Point(460, 3)
        Me.lblProperties.Name = "lblProperties"
        Me.lblProperties.Size = New System.Drawing.Size(60, 13)
        Me.lblProperties.TabIndex = 22
        Me.lblProperties.Text = "Properties:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Page:"
        '
        'txtSourceCode
        '
        Me.txtSourceCode.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSourceCode.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSourceCode.Location = New System.Drawing.Point(6, 23)
        Me.txtSourceCode.Multiline = True
        Me.txtSourceCode.Name = "txtSourceCode"
        Me.txtSourceCode.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSourceCode.Size = New System.Drawing.Size(704, 245)
        Me.txtSourceCode.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 13)
        Me.Label5.TabIndex = 27
        Me.Label5.Text = "Source Code Generated:"
        '
        'btnExport
        '
        Me.btnExport.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnExport.Enabled = False
        Me.btnExport.Location = New System.Drawing.Point(321, 274)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(103, 24)
        Me.btnExport.TabIndex = 3
        Me.btnExport.Text = "Export Code"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextFileToolStripMenuItem, Me.VisualBasicFileToolStripMenuItem, Me.VisualBasicProjectToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(176, 70)
        '
        'TextFileToolStripMenuItem
        '
        Me.TextFileToolStripMenuItem.Name = "TextFileToolStripMenuItem"
        Me.TextFileToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.TextFileToolStripMenuItem.Text = "Text File"
        '
        'VisualBasicFileToolStripMenuItem
        '
        Me.VisualBasicFileToolStripMenuItem.Name = "VisualBasicFileToolStripMenuItem"
        Me.VisualBasicFileToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.VisualBasicFileToolStripMenuItem.Text = "Visual Basic File"
        '
        'VisualBasicProjectToolStripMenuItem
        '
        Me.VisualBasicProjectToolStripMenuItem.Name = "VisualBasicProjectToolStripMenuItem"
        Me.VisualBasicProjectToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.VisualBasicProjectToolStripMenuItem.Text = "Visual Basic Project"
        '
        'chkCompact
        '
        Me.chkCompact.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCompact.AutoSize = True
        Me.chkCompact.Location = New System.Drawing.Point(612, 4)
        Me.chkCompact.Name = "chkCompact"
        Me.chkCompact.Size = New System.Drawing.Size(96, 17)
        Me.chkCompact.TabIndex = 28
        Me.chkCompact.TabStop = False
        Me.chkCompact.Text = "Compact Code"
        Me.chkCompact.UseVisualStyleBackColor = True
        '
        'Compile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 473)
        Me.Controls.Add(Me.chkCompact)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtSourceCode)
        Me.Controls.Add(Me.tabDebug)
        Me.Controls.Add(Me.btnExecute)
        Me.Controls.Add(Me.chkWarnings)
        Me.Controls.Add(Me.chkErrors)
        Me.Controls.Add(Me.btnCompile)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Compile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Visio Shapes Analyser"
        Me.tabDebug.ResumeLayout(False)
        Me.Messages.ResumeLayout(False)
        CType(Me.grdDebug, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ShapesDebug.ResumeLayout(False)
        Me.ShapesDebug.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCompile As System.Windows.Forms.Button
    Friend WithEvents chkErrors As System.Windows.Forms.CheckBox
    Friend WithEvents chkWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents btnExecute As System.Windows.Forms.Button
    Friend WithEvents tabDebug As System.Windows.Forms.TabControl
    Friend WithEvents Messages As System.Windows.Forms.TabPage
    Friend WithEvents grdDebug As System.Windows.Forms.DataGridView
    Friend WithEvents ShapesDebug As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPagina As System.Windows.Forms.TextBox
    Friend WithEvents btnShowShapes As System.Windows.Forms.Button
    Friend WithEvents lblProperties As System.Windows.Forms.Label
    Friend WithEvents lstProperties As System.Windows.Forms.ListBox
    Friend WithEvents lstStarters As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lstDisconnected As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstConnected As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSourceCode As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TextFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisualBasicFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisualBasicProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PageName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkCompact As System.Windows.Forms.CheckBox
End Class

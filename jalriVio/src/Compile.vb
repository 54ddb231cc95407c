' A Windows Forms dialog over a running Visio application that lists the shapes of one page of the
' active document, compiles the whole document into VBS source text, runs that text and exports
' it. Processar fills novaLista from the chosen page and three list boxes from its Connected,
' Disconnected and Starters collections, and the selection handlers read back from those
' collections by index. Compile and btnExecute_Click share documentProcessor, whose DebugList
' FillDebugGrid shows in the grid. The exports write txtSourceCode's current text, including any
' edits made in the box.
Imports Microsoft.Office.Interop
Imports VBSHelperLibrary
Imports VBSInterop

Public Class Compile

    ''' <summary>
    ''' Visio instance given to the constructor; each action reads ActiveDocument at the moment it
    ''' runs rather than keeping a document.
    ''' </summary>
    Dim AppVisio As Visio.Application
    ''' <summary>
    ''' Set by Compile, or by btnExecute_Click while still Nothing; FillDebugGrid reads its
    ''' DebugList, so it must be set before the grid is filled.
    ''' </summary>
    Dim documentProcessor As DocumentProcessor = Nothing
    ''' <summary>
    ''' Shapes of the page last listed by Processar; the list boxes hold names in the same order as
    ''' its collections, and the selection handlers depend on that.
    ''' </summary>
    Dim novaLista As ShapeContainer = Nothing

    ''' <summary>
    ''' Only keeps the application; nothing is read from Visio until a button is used.
    ''' </summary>
    Sub New(ByVal app As Visio.Application)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AppVisio = app

    End Sub

    ''' <summary>
    ''' Validates the page number in txtPagina, then lists that page's shapes. With a three-page
    ''' document, "abc" or "0" gives the integer message, "4" gives the range message and "2" goes
    ''' on; "1.6" passes IsNumeric and CInt rounds it to 2.
    ''' </summary>
    Public Sub Processar()
        If AppVisio.ActiveDocument Is Nothing Then
            MsgBox("First you must open a Microsoft Visio File!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim pagina As Integer = 0
        If IsNumeric(txtPagina.Text) AndAlso CInt(txtPagina.Text) > 0 Then
            pagina = CInt(txtPagina.Text)
            If pagina > AppVisio.ActiveDocument.Pages.Count Then
                MsgBox(String.Format("You must specify a number between 1 and {0}.", AppVisio.ActiveDocument.Pages.Count), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        Else
            MsgBox("Please enter a integer value greater than zero.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' A fresh container per run, so shapes from a page listed earlier do not carry over.
        novaLista = New ShapeContainer

        lstConnected.Items.Clear()
        lstDisconnected.Items.Clear()
        lstStarters.Items.Clear()
        lstProperties.Items.Clear()
        ' Visio's Pages collection is indexed from 1, which is why zero is rejected above.
        Me.Text = String.Format("{0} v.{1} - {2}", ProductName, ProductVersion, AppVisio.ActiveDocument.Pages(pagina).Name)

        For Each shape As Microsoft.Office.Interop.Visio.Shape In AppVisio.ActiveDocument.Pages(pagina).Shapes
            novaLista.Add(shape)
        Next

        ' Names are added in collection order so a list box index maps straight back to the same
        ' shape in the selection handlers.
        For Each itemConnected As Microsoft.Office.Interop.Visio.Shape In novaLista.Connected
            lstConnected.Items.Add(itemConnected.NameU)
        Next

        For Each itemDisconnected As Microsoft.Office.Interop.Visio.Shape In novaLista.Disconnected
            lstDisconnected.Items.Add(itemDisconnected.NameU)
        Next

        For Each itemStarter As Microsoft.Office.Interop.Visio.Shape In novaLista.Starters
            lstStarters.Items.Add(itemStarter.NameU)
        Next

    End Sub

    ''' <summary>
    ''' Compiles the whole active document, not just the page chosen in Processar, into
    ''' txtSourceCode, shows all errors and warnings, and enables the controls that work on compiled
    ''' code.
    ''' </summary>
    Public Sub Compile(Optional ByVal onlyCheckForErrors As Boolean = False)
        If Not AppVisio.ActiveDocument Is Nothing Then

            ' A new processor per compile replaces any made by btnExecute_Click; CompactCode is
            ' set before Compile so the checkbox applies to this run.
            documentProcessor = New DocumentProcessor()
            documentProcessor.CompactCode = chkCompact.Checked

            txtSourceCode.Text = documentProcessor.Compile(AppVisio.ActiveDocument).Text
            FillDebugGrid(True, True)

            chkErrors.Enabled = True
            chkWarnings.Enabled = True
            btnExecute.Enabled = True
            btnExport.Enabled = True

            If documentProcessor.DebugList.Errors.Count = 0 Then
                MsgBox("You have no errors.", MsgBoxStyle.Information)
            Else
                MsgBox(String.Format("You have {0} errors!", documentProcessor.DebugList.Errors.Count), MsgBoxStyle.Exclamation)
            End If
        Else
            MsgBox("First you must open a Microsoft Visio File!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a file name with the filter for the chosen format, then writes through the path
    ''' overload, keeping the library reference line. The Boolean argument selects this overload
    ''' rather than the one taking a path.
    ''' </summary>
    Private Sub ExportFile(ByVal text As Boolean)

        With SaveFileDialog1
            .Title = "Export VBS File"
            .FileName = "Module1"
            If text Then
                .Filter = "Text File |*.txt"
            Else
                .Filter = "Visual Basic File |*.vb"
            End If
        End With

        ' Only Cancel counts as declining; any other result writes the file.
        If SaveFileDialog1.ShowDialog <> DialogResult.Cancel Then
            Me.Cursor = Cursors.WaitCursor
            ExportFile(SaveFileDialog1.FileName)
            Me.Cursor = Cursors.Default
            MsgBox("File successfully exported.", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Writes the comment header, a blank line and the source text. reference adds the line about
    ''' BSFLibrary.dll, which ExportProject omits because it copies that file beside the code.
    ''' CreateText replaces an existing file.
    ''' </summary>
    Private Sub ExportFile(ByVal destination As String, Optional ByVal reference As Boolean = True)
        Dim file As New System.IO.FileInfo(destination)
        Dim writer As System.IO.StreamWriter = file.CreateText()
        If reference Then writer.WriteLine("'To run this code you need to reference the file BSFLibrary.dll")
        writer.WriteLine(String.Format("'This code was automatically generated at {0} by the VBS application", Date.Now))
        writer.WriteLine("")
        writer.Write(txtSourceCode.Text)
        writer.Flush()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Copies the template under the application's exp folder into the chosen folder, then writes
    ''' Module1.vb and copies BSFLibrary.dll beside it.
    ''' </summary>
    Public Sub ExportProject()

        FolderBrowserDialog1.Description = "Select the path to export the VBS code"
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.Cancel Then
            Me.Cursor = Cursors.WaitCursor

            Dim appDir As System.IO.DirectoryInfo
            Dim path As String = FolderBrowserDialog1.SelectedPath

            appDir = New System.IO.DirectoryInfo(String.Format("{0}\exp", SharedCode.AppDir()))

            ' Copies one level of subfolders: files directly inside each subfolder of exp, not
            ' those in deeper folders.
            For Each subDirectory As System.IO.DirectoryInfo In appDir.GetDirectories()

                System.IO.Directory.CreateDirectory(path & "\" & subDirectory.Name)

                For Each file As System.IO.FileInfo In subDirectory.GetFiles()
                    ' True overwrites existing files, so exporting twice to the same folder
                    ' succeeds.
                    System.IO.File.Copy(file.FullName, path & "\" & subDirectory.Name & "\" & file.Name, True)
                Next

            Next

            For Each file As System.IO.FileInfo In appDir.GetFiles()
                System.IO.File.Copy(file.FullName, path & "\" & file.Name, True)
            Next

            ExportFile(path & "\Module1.vb", False)
            System.IO.File.Copy(SharedCode.AppDir & "\BSFLibrary.dll", path & "\BSFLibrary.dll", True)

            Me.Cursor = Cursors.Default

            MsgBox("Project successfully exported.", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Shows the debug entries matching the two flags; the checkbox captions always show the full
    ''' error and warning totals regardless of the flags.
    ''' </summary>
    Private Sub FillDebugGrid(ByVal showErrors As Boolean, ByVal showWarnings As Boolean)
        Dim list As DebugList = Nothing
        Me.Cursor = Cursors.WaitCursor
        chkErrors.Text = String.Format("Errors: {0}", documentProcessor.DebugList.Errors.Count)
        chkWarnings.Text = String.Format("Warnings: {0}", documentProcessor.DebugList.Warnings.Count)

        ' Setting Checked from code does not raise Click, so this does not re-enter through
        ' chkErrors_Click.
        chkErrors.Checked = showErrors
        chkWarnings.Checked = showWarnings

        grdDebug.Rows.Clear()

        ' Both flags show the full DebugList, one flag its filtered sublist; with neither, list
        ' stays Nothing and the grid stays empty.
        If showErrors AndAlso showWarnings Then
            list = documentProcessor.DebugList
        ElseIf showErrors Then
            list = documentProcessor.DebugList.Errors
        ElseIf showWarnings Then
            list = documentProcessor.DebugList.Warnings
        End If

        If Not list Is Nothing Then
            For Each itemError As DebugError In list
                grdDebug.Rows.Add(If(itemError.IsError, "Error", "Warning"), itemError.Name, itemError.Page)
            Next
        End If

        SizeDebugList()
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Lists each property name and value of the shape in lstProperties, or "-none-" when it has
    ''' none.
    ''' </summary>
    Private Sub ShowProperties(ByVal shape As Microsoft.Office.Interop.Visio.Shape)

        Dim shapeProperties As VBSHelperLibrary.ShapeProperties = Nothing

        If Not shape Is Nothing Then
            shapeProperties = VBSHelperLibrary.ShapeList.GetProperties(shape)

            lblProperties.Text = String.Format("{0} Properties", shape.NameU)
            lstProperties.Items.Clear()

            If shapeProperties.Count > 0 Then

                For Each propertyName As String In shapeProperties.Names
                    lstProperties.Items.Add(String.Format("{0}: {1}", propertyName, shapeProperties(propertyName)))
                Next

            Else
                lstProperties.Items.Add("-none-")
            End If

        Else
            VBSHelperLibrary.ShapeList.GetProperties(shape)
        End If
    End Sub

    ''' <summary>
    ''' Sizes the name column from the tab width; with more than six rows it is made 16 pixels
    ''' narrower than with six or fewer.
    ''' </summary>
    Private Sub SizeDebugList()
        With grdDebug
            If .Rows.Count > 6 Then
                .Columns(1).Width = tabDebug.Width - 282
            Else
                .Columns(1).Width = tabDebug.Width - 266
            End If
        End With
    End Sub

    Private Sub Compile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Initial title; Processar later adds the product name and page name.
        Me.Text = String.Format("{0} v.{1}", "VBS Visio Add-In", ProductVersion)
    End Sub

    Private Sub btnCompile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompile.Click
        Me.Cursor = Cursors.WaitCursor
        Compile()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shared by both checkboxes, so either click refilters the grid from the current state of the
    ''' two.
    ''' </summary>
    Private Sub chkErrors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkErrors.Click, chkWarnings.Click
        FillDebugGrid(chkErrors.Checked, chkWarnings.Checked)
    End Sub

    ''' <summary>
    ''' Runs whatever the source box holds, even if it was edited or never compiled, creating a
    ''' processor if Compile has not run.
    ''' </summary>
    Private Sub btnExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecute.Click
        Me.Cursor = Cursors.WaitCursor

        If documentProcessor Is Nothing Then
            documentProcessor = New DocumentProcessor()
        End If

        grdDebug.Rows.Clear()

        documentProcessor.ExecuteScript(txtSourceCode.Text)
        FillDebugGrid(chkErrors.Checked, chkWarnings.Checked)
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lstConnected_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstConnected.SelectedIndexChanged
        ' A cleared or unselected list reports -1, which cannot index novaLista.
        If lstConnected.SelectedIndex < 0 Then Exit Sub
        ShowProperties(novaLista.Connected(lstConnected.SelectedIndex))
    End Sub

    Private Sub lstDisconnected_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDisconnected.SelectedIndexChanged
        If lstDisconnected.SelectedIndex < 0 Then Exit Sub
        ShowProperties(novaLista.Disconnected(lstDisconnected.SelectedIndex))
    End Sub

    Private Sub lstStarters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstStarters.SelectedIndexChanged
        If lstStarters.SelectedIndex < 0 Then Exit Sub
        ShowProperties(novaLista.Starters(lstStarters.SelectedIndex))
    End Sub

    Private Sub btnShowShapes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowShapes.Click
        Processar()
    End Sub

    Private Sub Compile_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        SizeDebugList()
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' Opens the export menu just below the button, offering project, text file and Visual
        ' Basic file exports.
        ContextMenuStrip1.Show(btnExport, 0, btnExport.Height)
    End Sub

    Private Sub VisualBasicProjectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VisualBasicProjectToolStripMenuItem.Click
        ExportProject()
    End Sub

    Private Sub TextFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextFileToolStripMenuItem.Click
        ExportFile(True)
    End Sub

    Private Sub VisualBasicFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisualBasicFileToolStripMenuItem.Click
        ExportFile(False)
    End Sub

End Class

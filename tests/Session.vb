Imports System.Threading.Tasks
Imports VisioStandIn

''' <summary>
''' The stand-in Visio program's host, run in this process with the add-in loaded as the program loads
''' it. A test types its commands and answers the windows they open: dialogs, message boxes.
''' </summary>
Partial Public NotInheritable Class Session
    Implements IDisposable

    Public Shared ReadOnly AppDir As String = IO.Path.GetDirectoryName(GetType(Session).Assembly.Location)
    Public ReadOnly Host As Host = Host.Start(IO.Path.Combine(AppDir, "jalriVio.dll"))

    Public ReadOnly Property Visio As Microsoft.Office.Interop.Visio.Application
        Get
            Return Host.Visio
        End Get
    End Property

    ''' <summary>Starts a command; it finishes once the windows it opens are closed.</summary>
    Public Function Begin(ByVal command As String) As Task(Of String)
        Return Task.Run(Function() Host.Execute(command))
    End Function

    ''' <summary>Runs a command that opens no window.</summary>
    Public Function Run(ByVal command As String) As String
        Return Finish(Begin(command))
    End Function

    Public Function Finish(ByVal command As Task(Of String)) As String
        If Not command.Wait(60000) Then Throw New TimeoutException("The command did not finish: " & Answer())
        Return command.Result
    End Function

    Public Sub UI(ByVal work As Action)
        Host.Invoke(Function()
                        work()
                        Return True
                    End Function)
    End Sub

    Public Function UI(Of T)(ByVal work As Func(Of T)) As T
        Return Host.Invoke(work)
    End Function

    ''' <summary>Waits for a shown window whose type name is given.</summary>
    Public Function WaitFor(ByVal typeName As String) As Form
        For i As Integer = 1 To 400
            Dim found = UI(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType.Name = typeName))
            If found IsNot Nothing Then Return found
            Threading.Thread.Sleep(50)
        Next
        Throw New TimeoutException("No window " & typeName & " was shown.")
    End Function

    ''' <summary>Reads the message box shown, closes it and gives its text.</summary>
    Public Function Answer() As String
        Dim box As Form = WaitFor("MessageBoxForm")
        Return UI(Function()
                      Dim text = CStr(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                      box.Close()
                      Return text
                  End Function)
    End Function

    Public Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single, T)
    End Function

    Public Sub Click(ByVal form As Form, ByVal button As String)
        UI(Sub() Find(Of Button)(form, button).PerformClick())
    End Sub

    ''' <summary>Clicks a button whose work opens a window; done once that window is closed.</summary>
    Public Function BeginClick(ByVal form As Form, ByVal button As String) As Task(Of String)
        Return Task.Run(Function()
                            Click(form, button)
                            Return button
                        End Function)
    End Function

    ''' <summary>Answers the file dialog shown: types the path and presses Save or Open.</summary>
    Public Sub AnswerFileDialog(ByVal path As String)
        Dim dlg = WaitFor("DialogForm")
        UI(Sub()
               dlg.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
               dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
           End Sub)
    End Sub

    ''' <summary>A part of a window by its name: a control, a menu item or a dialog.</summary>
    Public Shared Function Part(Of T)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.GetType.GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(form), T)
    End Function

    ''' <summary>Clicks a check box as a user does: it flips, then raises Click.</summary>
    Public Sub Toggle(ByVal form As Form, ByVal name As String)
        UI(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Find(Of CheckBox)(form, name), {EventArgs.Empty}))
    End Sub

    Public Function Rows(ByVal form As Form, ByVal grid As String) As String()
        Return UI(Function() Find(Of DataGridView)(form, grid).Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToArray)
    End Function

    Public Function Text(ByVal form As Form, ByVal control As String) As String
        Return UI(Function() Find(Of Control)(form, control).Text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Quit()
    End Sub
End Class

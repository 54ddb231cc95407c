' Stand-in for the Visio program: not Visio. It loads an add-in as the add-in's installer and the host
' would, runs the Windows Forms message loop and takes typed commands from standard input, one a line.
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Visio = Microsoft.Office.Interop.Visio

Namespace VisioStandIn

    Public Module Program
        Public Function Main(ByVal args As String()) As Integer
            If args.Length < 1 Then
                Console.Error.WriteLine("usage: Visio.exe ADDIN.dll")
                Return 2
            End If
            Dim host As Host = Host.Start(args(0))
            Console.WriteLine("add-in loaded: {0}", IO.Path.GetFileName(args(0)))
            Do
                Dim line As String = Console.ReadLine()
                If line Is Nothing OrElse line.Trim = "quit" Then Exit Do
                If line.Trim.Length > 0 Then Console.Write(host.Execute(line))
            Loop
            host.Quit()
            Return 0
        End Function
    End Module

    ''' <summary>The host: its Application, the loaded add-in, and the UI thread that runs the commands.</summary>
    Public Class Host
        Public Const AddInKey As String = "HKEY_CURRENT_USER\Software\Microsoft\Visio\AddIns\SOLROTIA.JalvoVan.VBSAddIn"

        ''' <summary>The one UI thread of the process; under Mono a second one does not end its loop.</summary>
        Private Shared _ui As Control
        ''' <summary>The windows seen open, kept to be closed on the UI thread when the host quits.</summary>
        Private _windows As New List(Of Form)

        Public Property Visio As Visio.Application
        Public Property AddIn As Microsoft.Office.Tools.AddIn

        ''' <summary>
        ''' Records the add-in's folder as its AppDir, starts the UI thread with its message loop, and
        ''' loads the add-in on it.
        ''' </summary>
        Public Shared Function Start(ByVal addInPath As String) As Host
            Dim fullPath As String = IO.Path.GetFullPath(addInPath)
            Microsoft.Win32.Registry.SetValue(AddInKey, "AppDir", IO.Path.GetDirectoryName(fullPath))
            If _ui Is Nothing Then
                Dim ready As New ManualResetEvent(False)
                Dim thread As New Thread(
                    Sub()
                        _ui = New Control()
                        _ui.CreateControl()
                        ready.Set()
                        System.Windows.Forms.Application.Run()
                    End Sub)
                thread.SetApartmentState(ApartmentState.STA)
                thread.IsBackground = True
                thread.Start()
                ready.WaitOne()
            End If
            Dim host As New Host()
            host.Invoke(Function() host.Load(fullPath))
            Return host
        End Function

        Private Function Load(ByVal path As String) As Boolean
            Visio = New Visio.Application()
            ' As the host does, the add-in's folder is where its references are found.
            Dim folder As String = IO.Path.GetDirectoryName(path)
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(sender, e)
                    Dim file As String = IO.Path.Combine(folder, New Reflection.AssemblyName(e.Name).Name & ".dll")
                    Return If(IO.File.Exists(file), Reflection.Assembly.LoadFrom(file), Nothing)
                End Function
            Dim assembly = Reflection.Assembly.LoadFrom(path)
            ' Unlike Office, whose loader takes the add-in class named as the entry point in the
            ' add-in's manifest, this stub takes the first type in the assembly that derives from
            ' AddIn, and First throws when there is none.
            Dim type = assembly.GetTypes().First(Function(t) GetType(Microsoft.Office.Tools.AddIn).IsAssignableFrom(t))
            AddIn = CType(Activator.CreateInstance(type), Microsoft.Office.Tools.AddIn)
            AddIn.HostApplication = Visio
            Dim entry = CType(AddIn, Microsoft.VisualStudio.Tools.Office.IOfficeEntryPoint)
            entry.Initialize()
            entry.InitializeDataBindings()
            entry.FinishInitialization()
            Return True
        End Function

        ''' <summary>Runs work on the UI thread and waits for it, modal windows included.</summary>
        Public Function Invoke(Of T)(ByVal work As Func(Of T)) As T
            Return CType(_ui.Invoke(Function()
                                        _windows.AddRange(System.Windows.Forms.Application.OpenForms.Cast(Of Form).Except(_windows).ToList)
                                        Return work()
                                    End Function), T)
        End Function

        ''' <summary>Closes the windows left open.</summary>
        Public Sub Quit()
            Invoke(Function()
                       For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
                           f.Dispose()
                       Next
                       ' Under Mono a closed dialog finalized after the window that owned it crashes the process.
                       For Each f In _windows
                           GC.SuppressFinalize(f)
                       Next
                       Return True
                   End Function)
        End Sub

        ''' <summary>Runs one typed command on the UI thread and gives what it printed.</summary>
        Public Function Execute(ByVal line As String) As String
            Return Invoke(Function() Run(line))
        End Function

        Private Function Run(ByVal line As String) As String
            Dim out As New StringBuilder()
            Dim words = line.Trim.Split({" "c}, 2)
            Dim rest As String = If(words.Length > 1, words(1).Trim, "")
            Try
                Select Case words(0).ToLower
                    Case "menu" : ListMenu(out)
                    Case "click" : Click(rest, out)
                    Case "docs"
                        For Each d As Visio.Document In Visio.Documents
                            out.AppendFormat("{0} {1} [{2}] {3}", If(d Is Visio.ActiveDocument, "*", " "), d.Name,
                                             If(d.Type = Microsoft.Office.Interop.Visio.VisDocumentTypes.visTypeStencil, "stencil", "drawing"), d.Category).AppendLine()
                        Next
                    Case "pages"
                        For i As Integer = 1 To Document.Pages.Count
                            out.AppendFormat("{0} {1} {2}", If(Document.Pages(i) Is Page, "*", " "), i, Document.Pages(i).Name).AppendLine()
                        Next
                    Case "page"
                        Visio.ActivePage = Document.Pages(CInt(rest))
                        out.AppendFormat("page {0} {1}", rest, Visio.ActivePage.Name).AppendLine()
                    Case "drop" : Drop(rest, out)
                    Case "show" : Show(rest, out)
                    Case "set"
                        Dim parts = rest.Split({" "c}, 3)
                        Dim cell = ShapeAt(parts(0)).Cells(parts(1))
                        cell.Formula = If(parts.Length > 2, parts(2), "")
                        out.AppendFormat("{0} {1} = {2}", parts(0), cell.Name, cell.Formula).AppendLine()
                    Case "connect"
                        Dim parts = rest.Split({" "c}, 3)
                        Dim master = Stencil("Links").Masters(If(parts.Length > 2, parts(2), "Arrow"))
                        ShapeAt(parts(0)).AutoConnect(ShapeAt(parts(1)), Microsoft.Office.Interop.Visio.VisAutoConnectDir.visAutoConnectDirNone, master)
                        Dim connector = Page.Shapes.Last()
                        out.AppendFormat("{0} {1}", connector.ID, connector.NameU).AppendLine()
                    Case "delete"
                        ShapeAt(rest).Delete()
                        out.AppendFormat("deleted {0}", rest).AppendLine()
                    Case "save"
                        Document.SaveAs(rest)
                        out.AppendFormat("saved {0}", Document.FullName).AppendLine()
                    Case "open"
                        Dim d = Visio.Documents.Open(rest)
                        out.AppendFormat("opened {0}", d.Name).AppendLine()
                    Case Else
                        out.AppendLine("unknown command: " & words(0))
                End Select
            Catch ex As Exception
                out.AppendLine("error: " & ex.Message)
            End Try
            Return out.ToString
        End Function

        Private ReadOnly Property Document As Visio.Document
            Get
                If Visio.ActiveDocument Is Nothing Then Throw New InvalidOperationException("No drawing is open.")
                Return Visio.ActiveDocument
            End Get
        End Property

        Private ReadOnly Property Page As Visio.Page
            Get
                If Visio.ActivePage Is Nothing OrElse Visio.ActivePage.Document IsNot Document Then Visio.ActivePage = Document.Pages(1)
                Return Visio.ActivePage
            End Get
        End Property

        Private Function ShapeAt(ByVal id As String) As Visio.Shape
            Dim s = Page.Shapes.ItemFromID(CInt(id))
            If s Is Nothing Then Throw New ArgumentException("No shape " & id & " on this page.")
            Return s
        End Function

        Private Function Stencil(ByVal name As String) As Visio.Document
            Dim d = Visio.Documents.FirstOrDefault(Function(x) x.Type = Microsoft.Office.Interop.Visio.VisDocumentTypes.visTypeStencil AndAlso
                                                      String.Equals(IO.Path.GetFileNameWithoutExtension(x.Name), name, StringComparison.OrdinalIgnoreCase))
            If d Is Nothing Then Throw New ArgumentException("The stencil " & name & " is not open.")
            Return d
        End Function

        Private Sub ListMenu(ByVal out As StringBuilder)
            For Each c As CommandBarControl In Visio.CommandBars.ActiveMenuBar.Controls
                out.AppendLine(c.Caption)
                If TypeOf c Is CommandBarPopup Then
                    For Each b As CommandBarControl In DirectCast(c, CommandBarPopup).Controls
                        out.AppendLine("    " & b.Caption)
                    Next
                End If
            Next
        End Sub

        Private Sub Click(ByVal caption As String, ByVal out As StringBuilder)
            For Each c As CommandBarControl In Visio.CommandBars.ActiveMenuBar.Controls
                If TypeOf c Is CommandBarPopup Then
                    For Each b As CommandBarControl In DirectCast(c, CommandBarPopup).Controls
                        If String.Equals(b.Caption.Replace("&", ""), caption.Replace("&", ""), StringComparison.OrdinalIgnoreCase) Then
                            b.Execute()
                            out.AppendLine("clicked " & b.Caption)
                            Return
                        End If
                    Next
                End If
            Next
            out.AppendLine("no button " & caption)
        End Sub

        Private Sub Drop(ByVal rest As String, ByVal out As StringBuilder)
            Dim parts = rest.Split({" "c}, 2)
            Dim s = Page.PageSheet.Drop(Stencil(parts(0)).Masters(parts(1).Trim), 0, 0)
            out.AppendFormat("{0} {1}{2}", s.ID, s.NameU, If(s.ContainingPage Is Nothing, " (removed)", "")).AppendLine()
        End Sub

        Private Sub Show(ByVal id As String, ByVal out As StringBuilder)
            If id.Length = 0 Then
                For Each s As Visio.Shape In Page.Shapes
                    out.AppendFormat("{0} {1} ""{2}""", s.ID, s.NameU, s.Text)
                    If s.Connects.Count > 0 Then out.Append(" " & String.Join(" -> ", s.Connects.Select(Function(c) c.ToSheet.ID)))
                    out.AppendLine()
                Next
            Else
                Dim s = ShapeAt(id)
                out.AppendFormat("{0} {1} ""{2}""", s.ID, s.NameU, s.Text).AppendLine()
                For Each c In s.AllCells
                    out.AppendFormat("    {0} = {1}", c.Name, c.Formula).AppendLine()
                Next
            End If
        End Sub
    End Class

End Namespace

' Keeps the per-page analysis state and the shared DebugList. CheckForErrors walks a Visio
' document page by page: it builds a ShapeContainer for each page, publishes that page's derived
' lists through the Active properties, then calls the DocumentAnalyser checks, which read those
' properties back. Compile runs the checks, copies CompactCode into VBCodeSyntaxe and passes
' itself to a new CodeComposer. ExecuteScript and OpenScript compile VB source in memory, call its
' Main, and record compile or runtime problems in the same DebugList. After a run, the Active
' members still describe the last page.
Imports Visio = Microsoft.Office.Interop.Visio
Imports System.CodeDom.Compiler
Imports System.IO
Imports VBSHelperLibrary

Public NotInheritable Class DocumentProcessor
    Dim _appVisio As Visio.Application
    ''' <summary>
    ''' Holds one container per page index; it is sized in CheckForErrors and stays readable through
    ''' Containers after the run.
    ''' </summary>
    Dim _shapeContainer() As ShapeContainer

    Dim _debugList As DebugList = Nothing
    Dim _shapesAllowed As BlockList = Nothing
    ''' <summary>
    ''' Starts at -1 so that the first increment in the page loop yields page 0.
    ''' </summary>
    Dim _activePageNumber As Integer = -1
    Dim _activePageObject As Visio.Page = Nothing
    Dim _activeContainer As ShapeContainer = Nothing
    Dim _activeConnectedList As ShapeList = Nothing
    Dim _activeConnections As ConnectionList = Nothing
    Dim _activeDisconnectedList As ShapeList = Nothing
    Dim _activeStarterList As ShapeList = Nothing
    Dim _compactCode As Boolean = False

    ''' <summary>
    ''' Builds the 22-entry catalogue the analyser filters by block type and connection way; only
    ''' the four DECLARE entries are marked Disconnect.
    ''' </summary>
    Public Sub New()
        _debugList = New DebugList
        _shapesAllowed = New BlockList

        _shapesAllowed.Add("QUEUE EMPTY", BlockTypeEnum.Decision, ConnectWayEnum.Connected)
        _shapesAllowed.Add("RESOURCE FREE", BlockTypeEnum.Decision, ConnectWayEnum.Connected)
        _shapesAllowed.Add("DECLARE EVENT", BlockTypeEnum.Declarator, ConnectWayEnum.Disconnect)
        _shapesAllowed.Add("PLAN", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("IDENTIFY", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("EXECUTE", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("DECLARE GVAR", BlockTypeEnum.Declarator, ConnectWayEnum.Disconnect)
        _shapesAllowed.Add("ASSIGN", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("DECIDE", BlockTypeEnum.Decision, ConnectWayEnum.Connected)
        _shapesAllowed.Add("Arrow", BlockTypeEnum.Connector, ConnectWayEnum.Connected)
        _shapesAllowed.Add("Arrow (T)", BlockTypeEnum.Connector, ConnectWayEnum.Connected)
        _shapesAllowed.Add("Arrow (F)", BlockTypeEnum.Connector, ConnectWayEnum.Connected)
        _shapesAllowed.Add("RETURN", BlockTypeEnum.Terminator, ConnectWayEnum.Connected)
        _shapesAllowed.Add("MAIN", BlockTypeEnum.Initiator, ConnectWayEnum.Connected)
        _shapesAllowed.Add("REPORT", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("EVENT", BlockTypeEnum.Initiator, ConnectWayEnum.Connected)
        _shapesAllowed.Add("DECLARE QUEUE", BlockTypeEnum.Declarator, ConnectWayEnum.Disconnect)
        _shapesAllowed.Add("INSERT", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("REMOVE", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("DECLARE RESOURCE", BlockTypeEnum.Declarator, ConnectWayEnum.Disconnect)
        _shapesAllowed.Add("SEIZE", BlockTypeEnum.Other, ConnectWayEnum.Connected)
        _shapesAllowed.Add("RELEASE", BlockTypeEnum.Other, ConnectWayEnum.Connected)

    End Sub

    Public ReadOnly Property Containers() As ShapeContainer()
        Get
            Return _shapeContainer
        End Get
    End Property

    Public ReadOnly Property DebugList() As DebugList
        Get
            Return _debugList
        End Get
    End Property

    ''' <summary>
    ''' Blocks and ShapesAllowed return the same catalogue object.
    ''' </summary>
    Public ReadOnly Property Blocks() As BlockList
        Get
            Return _shapesAllowed
        End Get
    End Property

    Public ReadOnly Property Application() As Visio.Application
        Get
            Return _appVisio
        End Get
    End Property

    Public ReadOnly Property ActivePageNumber() As Integer
        Get
            Return _activePageNumber
        End Get
    End Property

    Public ReadOnly Property ActivePageObject() As Visio.Page
        Get
            Return _activePageObject
        End Get
    End Property

    Public ReadOnly Property ActiveContainer() As ShapeContainer
        Get
            Return _activeContainer
        End Get
    End Property

    Public ReadOnly Property ActiveConnectedList() As ShapeList
        Get
            Return _activeConnectedList
        End Get
    End Property

    Public ReadOnly Property ActiveConnections() As ConnectionList
        Get
            Return _activeConnections
        End Get
    End Property

    Public ReadOnly Property ActiveDisconnectedList() As ShapeList
        Get
            Return _activeDisconnectedList
        End Get
    End Property

    Public ReadOnly Property ActiveStarterList() As ShapeList
        Get
            Return _activeStarterList
        End Get
    End Property

    Public ReadOnly Property ShapesAllowed() As BlockList
        Get
            Return _shapesAllowed
        End Get
    End Property

    ''' <summary>
    ''' Its only use here is in Compile, which copies it to VBCodeSyntaxe.CompactConditions.
    ''' </summary>
    Public Property CompactCode() As Boolean
        Get
            Return _compactCode
        End Get
        Set(ByVal value As Boolean)
            _compactCode = value
        End Set
    End Property

    Public Sub CheckForErrors(ByVal visioDocument As Visio.Document)
        _appVisio = visioDocument.Application
        ' Clearing limits the list to this run's findings, and it also removes any script errors
        ' recorded earlier.
        _debugList.Clear()
        _activePageNumber = -1

        ' With zero pages the array is not resized, but the loop below never runs, so only
        ' CheckPageCount reports.
        If visioDocument.Pages.Count > 0 Then
            ReDim _shapeContainer(visioDocument.Pages.Count - 1)
        End If

        ' validate the page count at this point
        Dim dAnalyser As New DocumentAnalyser(Me)
        ' Runs once before the loop, so its error has no page name.
        dAnalyser.CheckPageCount()

        For Each iPage As Visio.Page In visioDocument.Pages
            _activePageNumber += 1
            _activePageObject = iPage
            ' A new container for each page and each run keeps shapes from an earlier run from
            ' carrying over.
            _shapeContainer(_activePageNumber) = New ShapeContainer(iPage.Name)
            _activeContainer = _shapeContainer(_activePageNumber)

            For Each Shape As Visio.Shape In iPage.Shapes
                _activeContainer.Add(Shape)
            Next

            ' These must be set before the checks below, which read them only through the Active
            ' properties.
            _activeConnectedList = _activeContainer.Connected
            _activeDisconnectedList = _activeContainer.Disconnected
            _activeStarterList = _activeContainer.Starters
            _activeConnections = _activeContainer.Connections

            ' Starting checking at the page level.
            dAnalyser.EnsureUniqueStartPoint()
            dAnalyser.EnsureMasterShape()
            dAnalyser.CheckPageType()
            dAnalyser.EnsureDeclaresOnFirstPage()
            dAnalyser.EnsureMotorBlocksOnFirstPage()
            dAnalyser.EnsureConnectedShapes()
            dAnalyser.EnsureDisconnectedShapes()
            dAnalyser.CheckDecisionShapes()
            dAnalyser.CheckForNotBSFShapes()
            dAnalyser.CheckPageForEndShape()
        Next
    End Sub

    Public Function Compile(ByVal visioDocument As Visio.Document) As CodeComposer

        ' A CodeComposer is returned whether or not errors were recorded.
        CheckForErrors(visioDocument)

        ' Asign the required variables to the synthax helper class
        VBCodeSyntaxe.CompactConditions = Me.CompactCode

        Return New CodeComposer(Me)
    End Function

    Public Sub ExecuteScript(ByVal scriptBody As String)
        ' Compiled with VB and no extra references beyond those Scripting adds itself.
        Dim cr As CompilerResults = Scripting.CompileScript(scriptBody, Scripting.LanguagesEnum.VB)

        If cr.Errors.Count = 0 Then

            ' Assembly.GetType matches the full type name, so Module1 must lie outside any
            ' namespace to be found.
            Dim ty As Type = cr.CompiledAssembly.[GetType]("Module1")

            If ty IsNot Nothing Then
                ' GetMethod with a name alone finds public methods only; Module members are
                ' shared, so Invoke needs no instance.
                Dim mi As System.Reflection.MethodInfo = ty.GetMethod("Main")

                If mi IsNot Nothing Then
                    Try
                        ' Main is called with no arguments, so it must take no parameters.
                        mi.Invoke(Nothing, Nothing)
                    Catch ex As Exception
                        ' Invoke wraps exceptions thrown inside Main, so the inner message is
                        ' the script's own. That message is recorded as an error: the run failed.
                        If ex.InnerException IsNot Nothing Then
                            AddScriptError(ex.InnerException.Message, "Script")
                        Else
                            AddScriptError(ex.Message)
                        End If
                    End Try

                Else
                    AddScriptError("Could not locate the 'Main()' procedure in the script.")
                End If

            Else
                AddScriptError("The script must be a module with the name 'Simulation'.")
            End If

        Else ' compile error
            ' The collection holds warnings too, so a script whose only diagnostics are warnings
            ' lands here and Main is not called. Each diagnostic becomes its own entry with a
            ' source such as "Script line: 12".
            For Each ce As CompilerError In cr.Errors
                Dim errorSource As String = String.Format("{0} line: {1}", "Script", ce.Line)
                AddScriptError(ce.ErrorText, errorSource, ce.IsWarning)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A missing file is recorded in DebugList instead of throwing; otherwise the whole file is
    ''' read as ASCII and run.
    ''' </summary>
    Public Sub OpenScript(ByVal fileName As String)

        If File.Exists(fileName) Then
            Using cs As New StreamReader(fileName, System.Text.Encoding.ASCII)
                ExecuteScript(cs.ReadToEnd)
            End Using

        Else
            AddScriptError(String.Format("Could not find the file '{0}'", fileName))
        End If
    End Sub

    ''' <summary>
    ''' Routes script problems into DebugList with the source defaulting to "Script" and the
    ''' severity defaulting to error.
    ''' </summary>
    Private Sub AddScriptError(ByVal text As String, Optional ByVal errorSource As String = "Script", Optional ByVal isWarning As Boolean = False)
        If isWarning = False Then
            DebugList.AddError(text, errorSource)
        Else
            DebugList.AddWarning(text, errorSource)
        End If
    End Sub

End Class

' Applies validation rules to the page that DocumentProcessor currently has active and records
' each failure in the processor's DebugList, tagged with that page's name. The checks read
' prepared state through the processor's Active members (connected, disconnected and starter shape
' lists, connections, page number and page object), so they are only meaningful after
' CheckForErrors has set that state for the current page. Which shapes a rule targets is decided
' by name lists drawn from the ShapesAllowed catalogue, filtered by block type or required
' connection way. The checks are independent of one another, so a single page can collect several
' errors.
Imports Visio = Microsoft.Office.Interop.Visio
Imports VBSHelperLibrary

Friend NotInheritable Class DocumentAnalyser

    Dim dp As DocumentProcessor

    Friend Sub New(ByVal dp As DocumentProcessor)
        Me.dp = dp
    End Sub

    ''' <summary>
    ''' This is a whole-document rule run once before the page loop, so its error carries no page
    ''' name; a document with 0 or 1 pages fails it.
    ''' </summary>
    Friend Sub CheckPageCount()
        Dim visioApp As Visio.Application = dp.Application
        Dim visioDoc As Visio.Document = visioApp.ActiveDocument

        'There are less than two pages
        If visioDoc.Pages.Count < 2 Then
            dp.DebugList.AddError("The document must have two or more pages.")
        End If
    End Sub

    ''' <summary>
    ''' Exactly one starter adds nothing; zero and more than one produce different messages, so 2
    ''' starters give the "unique" error.
    ''' </summary>
    Friend Sub EnsureUniqueStartPoint()
        Dim StarterCount As Int32

        StarterCount = dp.ActiveStarterList.Count

        If StarterCount = 0 Then
            dp.DebugList.AddError("The page must have a start point.", dp.ActivePageObject.Name)

        ElseIf StarterCount > 1 Then
            dp.DebugList.AddError("The page must have a unique start point.", dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub EnsureMasterShape()

        ' With the catalogue built in DocumentProcessor, the initiator names are MAIN and EVENT.
        Dim NameList() As String = dp.ShapesAllowed.Filter(BlockTypeEnum.Initiator).GetNames

        Dim ConnectedCount As Int32 = dp.ActiveConnectedList.Filter(NameList).Count
        Dim DisconnectCount As Int32 = dp.ActiveDisconnectedList.Filter(NameList).Count

        ' A disconnected initiator is still counted in MainCount below, so a page whose only MAIN
        ' is disconnected gets this error alone.
        If DisconnectCount > 0 Then
            dp.DebugList.AddError( _
                                String.Format("The main type shapes can't be disconnected from other shapes.", dp.ActivePageObject.Name), dp.ActivePageObject.Name)
        End If

        ' Example: one connected MAIN plus one disconnected EVENT gives 1 + 1 = 2, recording both
        ' the disconnected error and the "more than one" error.
        Dim MainCount As Int32 = ConnectedCount + DisconnectCount

        If MainCount = 0 Then
            dp.DebugList.AddError( _
            String.Format("There is no main type shape in the '{0}' page.", dp.ActivePageObject.Name), dp.ActivePageObject.Name)

        ElseIf MainCount > 1 Then
            dp.DebugList.AddError( _
            String.Format("There is more than one main shape in the '{0}' page.", dp.ActivePageObject.Name), dp.ActivePageObject.Name)
        End If
    End Sub

    ''' <summary>
    ''' Runs its test only when there is exactly one starter; the zero and many cases are already
    ''' reported by EnsureUniqueStartPoint.
    ''' </summary>
    Friend Sub CheckPageType()

        Dim PageMasterStart As String
        Dim ActivePageShape As String

        If dp.ActiveStarterList.Count = 1 Then
            ' The page have only one start shape.
            ' you mus belong to the coreect pagetype (main => main, 
            ' or event => event)
            ActivePageShape = dp.ActiveContainer.GetShapeType(dp.ActiveStarterList.Item(0))

            ' Page numbers are zero-based as counted by CheckForErrors, so the third page has
            ' number 2 and must start with EVENT.
            If dp.ActivePageNumber = 0 Then
                ' First page => Main
                PageMasterStart = "MAIN"

            Else
                PageMasterStart = "EVENT"
            End If

            If ActivePageShape <> PageMasterStart Then
                dp.DebugList.AddError( _
                    String.Format("The first shape in the page must be of the '{0}' type instead of '{1}'.", _
                        PageMasterStart, ActivePageShape), dp.ActivePageObject.Name)
            End If
        End If
    End Sub

    Friend Sub EnsureConnectedShapes()
        ' Finds shapes whose catalogue entry demands a connection but that were found
        ' disconnected; all offending names go into a single comma-joined message.
        Dim NameList() As String = dp.ShapesAllowed.Filter(ConnectWayEnum.Connected).GetNames
        Dim found As ShapeList = dp.ActiveDisconnectedList.Filter(NameList)

        If found.Count > 0 Then
            dp.DebugList.AddError(String.Format("The '{0}' shapes must be connected to other shapes.", String.Join(",", found.GetNames)), dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub EnsureDisconnectedShapes()
        ' In the catalogue only the four DECLARE entries are marked Disconnect, so this reports
        ' any of them found attached to other shapes.
        Dim NameList() As String = dp.ShapesAllowed.Filter(ConnectWayEnum.Disconnect).GetNames
        Dim found As ShapeList = dp.ActiveConnectedList.Filter(NameList)

        If found.Count > 0 Then
            dp.DebugList.AddError(String.Format("The '{0}' shapes must be disconnected from other shapes.", String.Join(",", found.GetNames)), dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub EnsureDeclaresOnFirstPage()
        Dim NameCandidate() As String = dp.ShapesAllowed.Filter(BlockTypeEnum.Declarator).GetNames
        ' DECLARE GVAR is left out, so it may sit on any page. Example: DECLARE QUEUE on page 1 is
        ' reported, but on page 0 it passes.
        Dim found As ShapeList = dp.ActiveDisconnectedList.Filter(NameCandidate).Exclude("DECLARE GVAR")

        If (dp.ActivePageNumber > 0) AndAlso (found.Count > 0) Then
            dp.DebugList.AddError(String.Format("The '{0}' shapes must be placed in the first page.", String.Join(",", found.GetNames)), dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub EnsureMotorBlocksOnFirstPage()

        ' Page 0 is exempt. On later pages any connected EXECUTE, IDENTIFY or REPORT raises one
        ' error naming all three, not only those present.
        If dp.ActivePageNumber > 0 Then
            Dim NameCandidate() As String = {"EXECUTE", "IDENTIFY", "REPORT"}

            If dp.ActiveConnectedList.Filter(NameCandidate).Count > 0 Then
                dp.DebugList.AddError( _
                        String.Format("Specific motor type shapes ('{0}') are only permitted on the first page.", String.Join(", ", NameCandidate)), dp.ActivePageObject.Name)
            End If
        End If
    End Sub

    Friend Sub CheckPageForEndShape()
        ' In the catalogue only RETURN is a terminator. Only connected ones count, so a lone
        ' disconnected RETURN gives the "must have one" error here.
        Dim NameCandidate() As String = dp.ShapesAllowed.Filter(BlockTypeEnum.Terminator).GetNames
        Dim EndCount As Int32 = dp.ActiveConnectedList.Filter(NameCandidate).Count

        If EndCount > 1 Then
            dp.DebugList.AddError(String.Format("The page must have only one shape of type '{0}'.", String.Join(", ", NameCandidate)), dp.ActivePageObject.Name)

        ElseIf EndCount < 1 Then
            dp.DebugList.AddError(String.Format("The page must have one shape of type '{0}'.", String.Join(", ", NameCandidate)), dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub CheckForNotBSFShapes()
        ' Any shape name missing from the catalogue, from either list, is merged into one entry
        ' recorded as a warning, so it never appears in DebugList.Errors.
        Dim NameCandidate() As String = dp.ShapesAllowed.GetNames
        Dim found As ShapeList = dp.ActiveConnectedList.Exclude(NameCandidate).Join(dp.ActiveDisconnectedList.Exclude(NameCandidate))

        If found.Count > 0 Then
            dp.DebugList.AddWarning(String.Format("The '{0}' shapes  don't belong to the BSF stencils.", String.Join(",", found.GetNames)), dp.ActivePageObject.Name)
        End If
    End Sub

    Friend Sub CheckDecisionShapes()
        ' A decision's outgoing connectors must be exactly one "Arrow (T)" and one "Arrow (F)".
        Dim NameCandidate() As String = {"Arrow (T)", "Arrow (F)"}
        Dim GetOut As Boolean = False

        'filter all the decision shapes
        Dim NameList() As String = dp.ShapesAllowed.Filter(BlockTypeEnum.Decision).GetNames

        ' Covers each connected decision shape (QUEUE EMPTY, RESOURCE FREE, DECIDE); connections
        ' that start at it are its outcomes.
        For Each dShape As Visio.Shape In dp.ActiveConnectedList.Filter(NameList)
            ' Each decision shape is checked on its own.
            GetOut = False
            Dim CList As ConnectionList
            CList = dp.ActiveConnections.Filter(dShape, ConnectionList.TypeEnum.From)

            If CList.Count <> 2 Then
                GetOut = True
                ' This shape dont have only 2 outcomes
                dp.DebugList.AddError(String.Format("The decision shapes must have two connection points instead of {0}.", CList.Count), dp.ActivePageObject.Name)
            End If

            Dim cnList As ShapeList = CList.Connectors.Filter(NameCandidate)

            ' Example: outcomes "Arrow" and "Arrow (T)" give CList.Count 2 but cnList.Count 1, so
            ' this error is raised.
            If cnList.Count <> CList.Count Then
                GetOut = True
                ' Not all the decision outcomes have the conditions attach
                dp.DebugList.AddError("In the decision shapes you must use the appropriate connectores.", dp.ActivePageObject.Name)
            End If

            ' Two "Arrow (T)" outcomes pass the previous test (2 = 2) but give a T count of 2, so
            ' they are caught here.
            If cnList.Filter(NameCandidate(0)).Count <> 1 Then
                GetOut = True
                ' Not all the decision outcomes have the conditions attach
                dp.DebugList.AddError("In the decision shapes you must use distinct connectores.", dp.ActivePageObject.Name)
            End If

            ' At his point if there is no troubles with the future parsing process 
            ' CList must be have only two elements
            If (Not GetOut) AndAlso (CList.Count = 2) Then

                'so we can check for some unwanted loop
                GetOut = CList(0).IsDeadEnd Or _
                         CList(1).IsDeadEnd Or _
                         (CList(0).To Is CList(1).To)

                If GetOut Then
                    ' some infinite loop
                    dp.DebugList.AddError("In the decision shapes you must connect distinct shapes, avoiding infinite loop conditions.", dp.ActivePageObject.Name)
                End If
            End If
        Next
    End Sub

End Class

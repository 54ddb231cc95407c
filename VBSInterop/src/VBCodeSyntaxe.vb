' Builds Visual Basic source fragments as strings: each shared function formats one construct,
' such as an Imports line, a variable declaration, a module, a Sub or Function, an If block or a
' Do loop. Callers nest these by passing one result in as another's body. The private constructor
' leaves only the shared members. CreateCondition picks the normal or compact If form by the
' shared CompactConditions flag; the compact form uses RemoveEmptyLine and SameArrayText to move
' lines that both branches end with out of the If. VBCodeNormalizer calls Indent for every line it
' keeps.
Imports System.Text
Imports VBSHelperLibrary

Class VBCodeSyntaxe
    'Is created an compact condition
    Friend Shared CompactConditions As Boolean = False

    Private Sub New()
    End Sub

    'Helpers
    Private Shared Function CreateMethodHelper(ByVal name As String, ByVal body As String, ByVal isFunction As Boolean, ByVal ParamArray args As String()) As String
        Dim sb As New StringBuilder
        Dim declType As String = Nothing

        If isFunction = True Then
            declType = "Function"
        Else
            declType = "Sub"
        End If

        sb.AppendLine()
        If args IsNot Nothing Then
            sb.AppendLine(String.Format("{0} {1}({2})", declType, name, String.Join(", ", args)))
        Else
            sb.AppendLine(String.Format("{0} {1}()", declType, name))
        End If

        If body IsNot Nothing Then
            sb.AppendLine(body)
        End If

        sb.AppendLine(String.Format("End {0}", declType))
        Return sb.ToString
    End Function

    'Syntaxe
    Public Shared Function [Imports](ByVal objectName As String) As String
        Return String.Format("Imports {0}", objectName)
    End Function
    Public Enum VariableVisibilityEnum
        [Dim]
        [Private]
        [Public]
    End Enum
    Public Shared Function CreateProcedure(ByVal name As String, ByVal body As String, ByVal ParamArray args As String()) As String
        Return CreateMethodHelper(name, body, False, args)
    End Function
    Public Shared Function CreateProcedure(ByVal name As String, Optional ByVal body As String = Nothing) As String
        Return CreateMethodHelper(name, body, False, Nothing)
    End Function


    Public Shared Function CreateFunction(ByVal name As String, ByVal body As String, ByVal ParamArray args As String()) As String
        Return CreateMethodHelper(name, body, True, args)
    End Function

    Public Shared Function CreateFunction(ByVal name As String, ByVal body As String) As String
        Return CreateMethodHelper(name, body, True, Nothing)
    End Function


    ''' <summary>
    ''' defaultValue is inserted verbatim, so text values must carry their own quotes; an empty
    ''' default gives no initializer. Example: ("count", Dim, "Integer", "5.0") gives "Dim count As
    ''' Integer = 5".
    ''' </summary>
    Public Shared Function DeclareVariable(ByVal name As String, ByVal visibility As VariableVisibilityEnum, ByVal type As String, Optional ByVal defaultValue As String = "") As String
        If IsNumeric(defaultValue) Then
            ' Whole numeric defaults lose their decimals, so "5.0" becomes "5" while "2.5" stays.
            Dim decValue As Decimal = CDec(defaultValue)
            Dim intValue As Decimal = Math.Truncate(decValue)

            If decValue = intValue Then
                defaultValue = intValue.ToString()
            End If
        End If


        If defaultValue.Length > 0 Then
            ' visibility.ToString gives the enum member name, so Dim, Private or Public leads the
            ' line.
            Return String.Format("{0} {1} As {2} = {3}", visibility.ToString(), name, type, defaultValue)
        Else
            Return String.Format("{0} {1} As {2}", visibility.ToString(), name, type)
        End If
    End Function

    Public Shared Function Assign(ByVal variable As String, ByVal value As String) As String
        Return String.Format("{0} = {1}", variable, value)
    End Function

    Public Shared Function CreateModule(ByVal name As String, ByVal body As String) As String
        ' A blank line separates the body from the header and from the End line.
        Return String.Format("Module {0}", name) & vbCrLf & vbCrLf & body & vbCrLf & vbCrLf & "End Module"
    End Function

    Public Shared Function CreateCondition(ByVal expression As String, ByVal trueBody As String, Optional ByVal falseBody As String = Nothing) As String

        If CompactConditions Then
            Return CreateCompactCondition(expression, trueBody, falseBody)
        Else
            Return CreateNormalCondition(expression, trueBody, falseBody)
        End If
    End Function

    ''' <summary>
    ''' When trueBody is Nothing, or is empty while falseBody has text, the test is negated and only
    ''' the false branch is written: ("x &gt; 0", "", "y = 1") gives "If Not x &gt; 0 Then", "y =
    ''' 1", "End If". Else appears only when falseBody has text.
    ''' </summary>
    Public Shared Function CreateNormalCondition(ByVal expression As String, ByVal trueBody As String, Optional ByVal falseBody As String = Nothing) As String
        Dim sb As New StringBuilder

        If trueBody Is Nothing OrElse (trueBody.Length = 0 AndAlso falseBody IsNot Nothing AndAlso falseBody.Length > 0) Then
            sb.AppendLine(String.Format("If Not {0} Then", expression))
            sb.AppendLine(falseBody)
        Else
            sb.AppendLine(String.Format("If {0} Then", expression))
            sb.AppendLine(trueBody)

            If falseBody IsNot Nothing AndAlso falseBody.Length > 0 Then
                sb.AppendLine("Else")
                sb.AppendLine(falseBody)
            End If
        End If

        sb.AppendLine("End If")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Gives the same result as the normal form, except in one case. When one branch's lines are
    ''' the trailing lines of the other, those shared lines are written once after End If, and only
    ''' the extra leading lines stay inside the If.
    ''' </summary>
    Public Shared Function CreateCompactCondition(ByVal expression As String, ByVal trueBody As String, Optional ByVal falseBody As String = Nothing) As String
        'Must return same char in order to be sure than if then else is the same of if not then..end if
        Dim sb As New StringBuilder

        If trueBody Is Nothing OrElse (trueBody.Length = 0 AndAlso falseBody IsNot Nothing AndAlso falseBody.Length > 0) Then
            sb.AppendLine(String.Format("If Not {0} Then", expression))
            sb.AppendLine(falseBody)
            sb.AppendLine("End If")
        ElseIf falseBody IsNot Nothing AndAlso falseBody.Length > 0 Then
            ' Lines end with vbCrLf or a bare line feed.
            Dim arrTrueBody As String() = RemoveEmptyLine(trueBody.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None))
            Dim arrFalseBody As String() = RemoveEmptyLine(falseBody.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None))
            ' 0 means the false body is the tail of the true body, 1 means the reverse, and -1
            ' means no match or an empty side.
            Dim iSwitch As Integer = SameArrayText(arrTrueBody, arrFalseBody)

            If iSwitch > -1 Then
                Dim arr1 As String()
                Dim arr2 As String()

                If iSwitch = 0 Then
                    arr1 = arrTrueBody
                    arr2 = arrFalseBody
                    sb.AppendLine(String.Format("If {0} Then", expression))
                Else
                    arr1 = arrFalseBody
                    arr2 = arrTrueBody
                    sb.AppendLine(String.Format("If Not {0} Then", expression))
                End If

                ' Emits only the longer branch's extra leading lines. Example: true {"a = 1", "b =
                ' 2"} and false {"b = 2"} give iSwitch 0. The loop runs 0 To 0 and writes "a = 1",
                ' then End If, then "b = 2", which runs on both paths. Equal bodies leave the If
                ' empty.
                For i As Integer = 0 To arr1.Length - arr2.Length - 1
                    sb.AppendLine(arr1(i))
                Next

                sb.AppendLine("End If")

                If iSwitch = 0 Then
                    ' The whole shorter body, with its empty lines, follows End If.
                    sb.AppendLine(falseBody)
                Else
                    sb.AppendLine(trueBody)
                End If
            Else

                ' With no shared ending, both branches are written in full.
                sb.AppendLine(String.Format("If {0} Then", expression))
                sb.AppendLine(trueBody)
                sb.AppendLine("Else")
                sb.AppendLine(falseBody)
                sb.AppendLine("End If")
            End If
        Else
            sb.AppendLine(String.Format("If {0} Then", expression))
            sb.AppendLine(trueBody)
            sb.AppendLine("End If")
        End If

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Compares the shorter array with the end of the longer one, line by line after trimming. A
    ''' pair where both lines are blank counts as the same. Equal lengths count as the true side
    ''' being longer.
    ''' </summary>
    Private Shared Function SameArrayText(ByVal arrTrue As String(), ByVal arrFalse As String()) As Integer
        Dim result As Integer
        Dim trueIsLonger As Boolean = arrTrue.Length >= arrFalse.Length

        If arrTrue.Length > 0 AndAlso arrFalse.Length > 0 Then
            Dim arr1 As String()
            Dim arr2 As String()

            If trueIsLonger Then
                result = 0
                arr1 = arrTrue
                arr2 = arrFalse
            Else
                result = 1
                arr1 = arrFalse
                arr2 = arrTrue
            End If

            ' n aligns the shorter array with the end of the longer one: lengths 3 and 2 give n =
            ' 1, comparing arr1(1) with arr2(0) and arr1(2) with arr2(1).
            Dim n As Integer = arr1.Length - arr2.Length

            For i As Integer = 0 To arr2.GetUpperBound(0)
                Dim s1 As String = arr1(n + i).Trim
                Dim s2 As String = arr2(i).Trim

                If s1.Length > 0 OrElse s2.Length > 0 Then
                    If s1 <> s2 Then
                        result = -1 'end exploration
                        ' Debug.WriteLine runs only in builds where DEBUG is defined.
                        Diagnostics.Debug.WriteLine(Join(arr1, vbCrLf) & " : " & arr1.Length)
                        Diagnostics.Debug.WriteLine(Join(arr2, vbCrLf) & " : " & arr2.Length)
                        Exit For
                    End If
                End If
            Next
        Else
            ' An empty side never matches, so compact mode falls back to a full If/Else.
            result = -1
        End If

        Return result
    End Function

    ''' <summary>
    ''' Drops only zero-length entries; lines holding only whitespace are kept. With none left the
    ''' array is empty.
    ''' </summary>
    Private Shared Function RemoveEmptyLine(ByVal arr As String()) As String()
        Dim lst As New List(Of String)
        For Each s As String In arr
            If s.Length > 0 Then
                lst.Add(s)
            End If
        Next

        Return lst.ToArray
    End Function


    ''' <summary>
    ''' The condition is tested before each pass, so the body may run zero times; vbNewLine
    ''' separates the three parts.
    ''' </summary>
    Public Shared Function CreateLoopUntil(ByVal expression As String, ByVal body As String) As String
        Return String.Format("Do Until {0}", expression) & vbNewLine & _
                    body & vbNewLine & _
               "Loop"
    End Function


    Public Shared Function CreateLoopWhile(ByVal expression As String, ByVal body As String) As String
        Return String.Format("Do While {0}", expression) & vbNewLine & _
                    body & vbNewLine & _
               "Loop"
    End Function

    Public Shared Function CreateExpression(ByVal expression As String) As String
        Return expression
    End Function

    ''' <summary>
    ''' Adds four spaces per level; a zero or negative count returns text unchanged. Example: ("x =
    ''' 1", 2) gives eight spaces and then "x = 1".
    ''' </summary>
    Public Shared Function Indent(ByVal text As String, ByVal nTimes As Integer) As String
        Dim result As String = Nothing

        If nTimes > 0 Then
            Const SPACES As String = "    "
            Dim sb As New StringBuilder

            For i As Integer = 1 To nTimes
                sb.Append(SPACES)
            Next

            sb.Append(text)

            result = sb.ToString
        Else
            result = text
        End If

        Return result

    End Function
    ''' <summary>
    ''' Builds a VBCodeNormalizer, whose constructor does all the work, and returns its result.
    ''' </summary>
    Public Shared Function Normalize(ByVal code As String) As String
        Dim norm As New VBCodeNormalizer(code)

        Return norm.NormalizedText
    End Function
    ''' <summary>
    ''' Returns only the spaces, four per level, so 3 gives 12 spaces.
    ''' </summary>
    Public Shared Function Indent(ByVal nTimes As Integer) As String
        Return Indent("", nTimes)
    End Function
    ''' <summary>
    ''' Only spaces become underscores: "My Sub" gives "My_Sub", and other characters are left as
    ''' they are.
    ''' </summary>
    Public Shared Function NormalizeMethodName(ByVal name As String) As String
        Return name.Replace(" ", "_")
    End Function

End Class

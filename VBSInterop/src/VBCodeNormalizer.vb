' Re-indents Visual Basic source: the constructor runs Normalizer at once, so NormalizedText is
' ready as soon as the object exists. Normalizer takes each line's first word from GetCommandName
' and uses it to choose what to do. An opener is printed and then the indent grows, a closer is
' printed after the indent shrinks, and an ElseIf, Else or Case line is printed one level out.
' VBCodeSyntaxe.Indent turns each level into four spaces.
Imports System.Text
Imports VBSHelperLibrary

Public Class VBCodeNormalizer
    Private _originalText As String = Nothing
    Private _normalizedText As String = Nothing

    ''' <summary>
    ''' text must not be Nothing, since Normalizer calls Split on it.
    ''' </summary>
    Public Sub New(ByVal text As String)
        _originalText = text
        Normalizer(text)
    End Sub

    Private Sub Normalizer(ByVal code As String)
        Dim sbNormalized As New StringBuilder

        Dim declsBeginTerms As String() = New String() {"Module", "Class", "Sub", "If", "Do", "For", "Select"}
        Dim closeTerms As String() = New String() {"ElseIf", "Else", "Case"}
        ' Two-word closers can only match the whole trimmed line, since GetCommandName returns one
        ' word; Loop and Next also match as the first word, so "Next i" still closes its block.
        Dim declsEndTerms As String() = New String() {"End Module", "End Class", "End Sub", "End If", "Loop", "Next", "End Select"}

        ' Can drop below zero when closers outnumber openers; Indent then adds no spaces.
        Dim indentLevel As Integer = 0

        ' Carriage returns and line feeds both split lines; the blank entries between them are dropped.
        For Each line As String In code.Split(New Char() {ChrW(13), ChrW(10)})
            Dim aLine As String = line.Trim
            Dim command As String = Me.GetCommandName(line)

            If command IsNot Nothing Then
                ' A single-line If has its statement after Then, so it opens no block. A Next or
                ' Loop closes its block whatever follows it.
                If declsBeginTerms.ContainsInsensitive(command) AndAlso Not (String.Compare(command, "If", True) = 0 AndAlso Not aLine.EndsWith(" Then", StringComparison.OrdinalIgnoreCase)) Then
                    sbNormalized.AppendLine()
                    sbNormalized.AppendLine(VBCodeSyntaxe.Indent(aLine, indentLevel))
                    indentLevel += 1
                ElseIf declsEndTerms.ContainsInsensitive(aLine) OrElse declsEndTerms.ContainsInsensitive(command) Then
                    indentLevel -= 1
                    sbNormalized.AppendLine(VBCodeSyntaxe.Indent(aLine, indentLevel))
                    sbNormalized.AppendLine()
                ElseIf closeTerms.ContainsInsensitive(command) Then
                    ' Example: an If at level 0 raises the level to 1, so its body gets four
                    ' spaces while Else is printed at level 0, in line with the If.
                    sbNormalized.AppendLine(VBCodeSyntaxe.Indent(aLine, indentLevel - 1))
                Else
                    sbNormalized.AppendLine(VBCodeSyntaxe.Indent(aLine, indentLevel))
                End If
            Else
                If aLine.Length > 0 Then
                    sbNormalized.AppendLine(VBCodeSyntaxe.Indent(aLine, indentLevel))
                End If
            End If
        Next

        ' Trim drops the blank line added before a leading opener and the one after a trailing
        ' closer.
        _normalizedText = sbNormalized.ToString.Trim
    End Sub

    ''' <summary>
    ''' Returns the trimmed text up to the first space, the whole trimmed line if it has no space,
    ''' or Nothing if it is blank; "End If" gives "End".
    ''' </summary>
    Private Function GetCommandName(ByVal text As String) As String
        Dim result As String = Nothing

        Const SPACE As String = " "
        Dim pos As Integer = -1

        text = text.Trim

        If text IsNot Nothing AndAlso text.Length > 0 Then
            pos = text.IndexOf(SPACE, 0)
            If pos >= 0 Then
                result = text.Substring(0, pos)
            Else
                result = text
            End If
        End If

        Return result
    End Function

    Public ReadOnly Property NormalizedText As String
        Get
            Return _normalizedText
        End Get
    End Property

    Public ReadOnly Property OriginalText As String
        Get
            Return _originalText
        End Get
    End Property
End Class

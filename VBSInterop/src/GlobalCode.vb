''' <summary>
''' Checks a candidate identifier: Nothing or empty fails, a leading underscore needs at least one
''' more character, and any other text fails if IsNumeric accepts it, such as "12".
''' </summary>
Public Module GlobalCode

    Public Function NameIsValid(ByVal nameToCheck As String) As Boolean
        Dim IsOK As Boolean = False

        If Not nameToCheck Is Nothing AndAlso nameToCheck.Length > 0 Then
            If nameToCheck(0) = "_" Then
                If nameToCheck.Length > 1 Then
                    IsOK = True
                End If
            Else
                IsOK = Not IsNumeric(nameToCheck)
            End If
        End If

        Return IsOK
    End Function

End Module

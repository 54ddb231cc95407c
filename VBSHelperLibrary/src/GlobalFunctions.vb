'''<summary> Überprüft, ob ein Wert in einem Array enthalten ist </summary>
Friend Module GlobalFunctions

	''' <summary>
	''' Stops at the first match; an empty array gives False.
	''' </summary>
	Public Function InArray(ByVal text As String, ByVal array() As String) As Boolean
		Dim value As Boolean = False

		For Each s As String In array
			If s = text Then
				value = True
				Exit For
			End If
		Next
		Return value
	End Function

End Module

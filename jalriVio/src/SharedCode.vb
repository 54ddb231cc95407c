Module SharedCode
  Public stencilNames() As String = {"Main", "Event", "Queue", "Resource", "Expert", "Links"}
  Public seedName As String = "SimSeed"
  Public seedValue As String = "13"
  Public simName As String = String.Empty
  Public simTime As String = "SimTime"
  Public visioCategory As String = "VBSSimulation"

  Function AppDir() As String
    Dim rst As String = Nothing
    ' Per-user key; GetValue returns Nothing when the key or value is absent.
    rst = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Visio\AddIns\SOLROTIA.JalvoVan.VBSAddIn", "AppDir", Nothing))
    ' Removes only one trailing backslash, so "C:\App\" becomes "C:\App" and callers can append
    ' "\file". A missing or empty value is given back as it is.
    If rst <> "" AndAlso rst.Last = "\" Then rst = rst.Substring(0, rst.Length - 1) 'remove a \ final, se existir..
    Return rst
  End Function

End Module

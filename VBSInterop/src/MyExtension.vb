''' <summary>
''' ContainsInsensitive upper-cases each item and the value, returning True at the first match.
''' Scripting compiles source text into an in-memory library that is not an executable. The language
''' overload picks the VB or C# CodeDom provider and passes it to the provider overload. That
''' overload references System and Windows Forms, an add-in assembly whose folder comes from a
''' current-user registry value, and any extra paths given. The CompilerResults are returned
''' unchecked; DocumentProcessor.ExecuteScript inspects them.
''' </summary>
Friend Module MyExtensionMethods

    <System.Runtime.CompilerServices.Extension()>
    Public Function ContainsInsensitive(ByVal list As IEnumerable(Of String), ByVal value As String) As Boolean
        Dim alreadyExist As Boolean = False

        For Each item As String In list
            If item.ToUpper = value.ToUpper Then
                alreadyExist = True
                Exit For
            End If
        Next

        Return alreadyExist
    End Function

End Module

Public Class Scripting
    Public Shared Function CompileScript(ByVal Source As String, ByVal Language As LanguagesEnum, ByVal ParamArray References() As String) As CodeDom.Compiler.CompilerResults
        Dim Provider As CodeDom.Compiler.CodeDomProvider = Nothing

        Select Case Language
            Case LanguagesEnum.VB
                Provider = New Microsoft.VisualBasic.VBCodeProvider

            Case LanguagesEnum.CSharp
                Provider = New Microsoft.CSharp.CSharpCodeProvider
        End Select

        Return CompileScript(Source, Provider, References)
    End Function

    Public Shared Function CompileScript(ByVal Source As String, ByVal Provider As System.CodeDom.Compiler.CodeDomProvider, ByVal ParamArray References() As String) As CodeDom.Compiler.CompilerResults
        Dim Params As New CodeDom.Compiler.CompilerParameters
        Dim AddinInstallDir As String = Nothing

        With Params
            .GenerateExecutable = False
            .GenerateInMemory = True
            .IncludeDebugInformation = False
            .ReferencedAssemblies.Add("System.Windows.Forms.dll")
            .ReferencedAssemblies.Add("System.dll")

            ' Add the reference to the BSFLibrary base assembly.
            AddinInstallDir = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Visio\AddIns\SOLROTIA.JalvoVan.VBSAddIn", _
                                            "AppDir", Nothing))
            .ReferencedAssemblies.Add(String.Format("{0}\BSFLibrary.dll", AddinInstallDir))

            If Not References Is Nothing Then
                For Each Reference As String In References
                    .ReferencedAssemblies.Add(Reference)
                Next
            End If
        End With

        Return Provider.CompileAssemblyFromSource(Params, New String() {Source})
    End Function

    Public Enum LanguagesEnum As Integer
        VB
        CSharp
    End Enum
End Class

''' <summary>
''' The table of stencil names, each with its block type and whether the shape must be connected.
''' Filter returns a new list and GetNames gives the names in the order they were added.
''' </summary>
Public NotInheritable Class BlockList
    Private _names As New List(Of String)
    Private _types As New List(Of BlockTypeEnum)
    Private _ways As New List(Of ConnectWayEnum)

    Public Sub Add(ByVal name As String, ByVal blockType As BlockTypeEnum, ByVal connectWay As ConnectWayEnum)
        _names.Add(name)
        _types.Add(blockType)
        _ways.Add(connectWay)
    End Sub

    Public Function Filter(ByVal blockType As BlockTypeEnum) As BlockList
        Return Filter(Function(i) _types(i) = blockType)
    End Function

    Public Function Filter(ByVal connectWay As ConnectWayEnum) As BlockList
        Return Filter(Function(i) _ways(i) = connectWay)
    End Function

    Private Function Filter(ByVal keep As Func(Of Integer, Boolean)) As BlockList
        Dim result As New BlockList
        For i As Integer = 0 To _names.Count - 1
            If keep(i) Then result.Add(_names(i), _types(i), _ways(i))
        Next
        Return result
    End Function

    Public Function GetNames() As String()
        Return _names.ToArray
    End Function
End Class

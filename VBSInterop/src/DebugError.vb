''' <summary>
''' Holds one diagnostic: a description exposed as Name, the page it belongs to, and a warning flag.
''' IsWarning and IsError always return opposite values. ID starts at zero and can be changed only
''' from inside this assembly.
''' </summary>
Public NotInheritable Class DebugError
    Dim _id As Integer
    Dim _description As String
    Dim _isWarning As Boolean
    Dim _pageName As String = String.Empty

    Public Sub New(ByVal description As String, ByVal pageName As String, ByVal isWarning As Boolean)
        _description = description
        _pageName = pageName
        _isWarning = isWarning
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Page() As String
        Get
            Return _pageName
        End Get
    End Property

    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Protected Friend Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Function IsWarning() As Boolean
        Return _isWarning
    End Function

    Public Function IsError() As Boolean
        Return Not _isWarning
    End Function

End Class

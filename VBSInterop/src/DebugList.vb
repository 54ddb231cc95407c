''' <summary>
''' Collects DebugError entries in insertion order in a private List. Add skips an entry only when
''' that same object is already present: DebugError does not override Equals, so two entries with
''' identical text and page are both kept. AddError and AddWarning wrap text in a new entry, and an
''' omitted page name stays Nothing. Errors and Warnings build a new DebugList on every call,
''' holding the same entry objects filtered by IsError or IsWarning, so changing that result leaves
''' this list untouched. Item throws for an index outside 0 to Count - 1.
''' </summary>
Public Class DebugList
    Implements IEnumerable(Of DebugError)

    Dim _list As New List(Of DebugError)

    Public Sub Clear()
        _list.Clear()
    End Sub

    Public Sub Add(ByVal errorObj As DebugError)
        If _list.Contains(errorObj) = False Then
            _list.Add(errorObj)
        End If
    End Sub

    Public Sub AddError(ByVal description As String, Optional ByVal pageName As String = Nothing)
        Add(New DebugError(description, pageName, False))
    End Sub

    Public Sub AddWarning(ByVal description As String, Optional ByVal pageName As String = Nothing)
        Add(New DebugError(description, pageName, True))
    End Sub

    Public Sub Remove(ByVal errorObj As DebugError)
        If _list.Contains(errorObj) Then
            _list.Remove(errorObj)
        End If
    End Sub

    Public Function Contains(ByVal errorObj As DebugError) As Boolean
        Return _list.Contains(errorObj)
    End Function

    Default Public ReadOnly Property Item(ByVal index As Int32) As DebugError
        Get
            Return _list.Item(index)
        End Get
    End Property

    Public ReadOnly Property Errors() As DebugList
        Get
            Dim eList As New DebugList

            For Each entry As DebugError In _list
                If entry.IsError Then
                    eList.Add(entry)
                End If
            Next

            Return eList
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _list.Count
        End Get
    End Property

    Public ReadOnly Property Warnings() As DebugList
        Get
            Dim eList As New DebugList

            For Each entry As DebugError In _list
                If entry.IsWarning Then
                    eList.Add(entry)
                End If
            Next

            Return eList
        End Get
    End Property

    Private Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of DebugError) Implements System.Collections.Generic.IEnumerable(Of DebugError).GetEnumerator
        Return _list.GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function
End Class

Imports Microsoft.Office.Interop.Visio

''' <summary>
''' Contem todos os shapes que fazem parte da conexão (ligação).
''' </summary>
Public NotInheritable Class Connection
    Private _connector As Shape
    Private _from As Shape
    Private _to As Shape

    ''' <summary>
    ''' Requires exactly two glued ends. The first Connects entry becomes From and the second
    ''' becomes To, so direction follows the order of that collection. Zero, one or three glued ends
    ''' throw.
    ''' </summary>
    Protected Friend Sub New(ByVal ligador As Shape)
        Dim shapes As New List(Of Shape)
        Dim x As Connect

        For Each x In ligador.Connects
            shapes.Add(x.ToSheet)
        Next

        If shapes.Count = 2 Then
            _connector = ligador
            _from = shapes(0)
            _to = shapes(1)
        Else
            Throw New Exception("One connection must have two points.")
        End If

    End Sub

    ''' <summary>
    ''' Retorna o Shape que faz a conexão, ligando os seus elementos.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Connector() As Shape
        Get
            Return _connector
        End Get
    End Property

    ''' <summary>
    ''' Retorna o Shape de partida da conexão.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property From() As Shape
        Get
            Return _from
        End Get
    End Property

    ''' <summary>
    ''' Retorna o Shape do destino da conexão.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [To]() As Shape
        Get
            Return _to
        End Get
    End Property

    ''' <summary>
    ''' Retorna verdadeiro caso o To e From possuam o mesmo endereco
    ''' de memoria (apontem para o mesmo Shape).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsDeadEnd() As Boolean
        ' Is compares references, so this is true only when both ends hold the same Shape object.
        Return [To] Is From
    End Function

End Class

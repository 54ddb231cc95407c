Imports Microsoft.Office.Interop.Visio

''' <summary>
''' An ordered list of connections. The Filter and Get methods return new lists and leave this one
''' unchanged. Shape lookups compare by reference with Is, not by name.
''' </summary>
Public NotInheritable Class ConnectionList
    Implements IEnumerable(Of Connection)
    Private _list As List(Of Connection)
    ''' <summary>
    ''' The decide ways that DecideWayHelper is building, each with the side it is walking.
    ''' </summary>
    Private _walking As New Dictionary(Of DecideWay, WayList)

    Sub New()
        _list = New List(Of Connection)
    End Sub

    ''' <summary>
    ''' Wraps the given list without copying it, so a later Add here also changes the caller's list.
    ''' </summary>
    Protected Friend Sub New(ByVal ligador As List(Of Connection))
        _list = ligador
    End Sub

    ''' <summary>
    ''' Adiciona uma conexao na lista de conexões.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal connection As Connection)
        _list.Add(connection)
    End Sub

    ''' <summary>
    ''' Determina se um determinado Connection está na ConnectionList.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal connection As Connection) As Boolean
        Return _list.Contains(connection)
    End Function

    ''' <summary>
    ''' Metodo de filtragem para ConnectionList.
    ''' </summary>
    ''' <param name="shapeNames">Recebe uma lista de tipos do terceiro parametro para filtrar.</param>
    ''' <param name="connectionType">Especifica se os shapes a pesquisar podem ser o To, o From, o Connector,
    ''' todos eles ou apenas o To e o From. Então o shapesNames pode ser de qualquer tipo dependendo do 
    ''' valor passado neste parametro.</param>
    ''' <returns>Retorna uma nova instancia de ConnectionList com os elementos filtrados.</returns>
    ''' <remarks></remarks>
    Public Function Filter(ByVal connectionType As TypeEnum, ByVal ParamArray shapeNames() As String) As ConnectionList
        Dim y As New ConnectionList

        ' Result order follows this list. A connection is added at most once, even when several of
        ' its shapes match.
        For Each x As Connection In _list
            Dim myCondition As Boolean = False

            Select Case connectionType
                Case TypeEnum.Connector
                    ' NameU is the universal name, so matching does not depend on the names shown
                    ' in the user interface.
                    myCondition = InArray(x.Connector.NameU, shapeNames)
                Case TypeEnum.From
                    myCondition = InArray(x.From.NameU, shapeNames)
                Case TypeEnum.To
                    myCondition = InArray(x.To.NameU, shapeNames)
                Case TypeEnum.ExceptConnector
                    ' Matches when either end matches. Or evaluates both calls before combining
                    ' them.
                    myCondition = InArray(x.From.NameU, shapeNames) Or InArray(x.To.NameU, shapeNames)
                Case TypeEnum.All
                    myCondition = InArray(x.Connector.NameU, shapeNames) Or _
                        InArray(x.From.NameU, shapeNames) Or _
                        InArray(x.To.NameU, shapeNames)
            End Select

            If myCondition Then
                y.Add(x)
            End If
        Next

        Return y
    End Function

    ''' <summary>
    ''' Filtra a ConnectionList baseada no tipo da conexao (From, To, Connector, ExceptConnector ou All). 
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <param name="connectionType"></param>
    ''' <returns>Retorna uma nova lista com os elementes filtrados.</returns>
    ''' <remarks></remarks>
    Public Function Filter(ByVal shape As Shape, ByVal connectionType As TypeEnum) As ConnectionList
        ' Same rules as the name-based Filter, but each shape is compared by reference with the
        ' given one.
        Dim y As ConnectionList = New ConnectionList

        For Each x As Connection In _list
            Dim myCondition As Boolean = False

            Select Case connectionType
                Case TypeEnum.Connector
                    myCondition = x.Connector Is shape
                Case TypeEnum.From
                    myCondition = x.From Is shape
                Case TypeEnum.To
                    myCondition = x.To Is shape
                Case TypeEnum.ExceptConnector
                    myCondition = x.From Is shape Or x.To Is shape
                Case TypeEnum.All
                    myCondition = x.Connector Is shape Or x.From Is shape Or x.To Is shape
            End Select

            If myCondition Then
                y.Add(x)
            End If
        Next

        Return y
    End Function


    ''' <summary>
    ''' Percore a ConnectionList e retorna uma lista com shapes que fazem conexões entre 
    ''' fromShape e ToShape.
    ''' </summary>
    ''' <param name="fromShape">Shape de partida da conexão</param>
    ''' <param name="toShape">Shape de destino da conexão</param>
    ''' <returns>Retorna uma lista de Shape com as referências para todos os shapes entre
    ''' fromShape e toShape</returns>
    ''' <remarks></remarks>
    Public Function Filter(ByVal fromShape As Shape, ByVal toShape As Shape) As Shape()
        Dim shapeAtual As Shape = fromShape
        Dim list As New List(Of Shape)

        ' Follows the single outgoing connection of each shape. The result includes fromShape and
        ' excludes toShape. For A->B->C, Filter(A, C) gives {A, B}. If a shape on the way has no
        ' outgoing connection, FindConnection returns Nothing and .To throws. A walk that comes back
        ' to a shape it passed stops there, without toShape.
        While Not shapeAtual Is toShape AndAlso Not list.Contains(shapeAtual)
            list.Add(shapeAtual)
            shapeAtual = FindConnection(shapeAtual).To
        End While

        Return list.ToArray
    End Function

    Public Function FindFirstConnection(ByVal shapeName As String) As Connection
        Dim x As Connection = Nothing

        For Each y As Connection In _list
            ' Compares the type of the From shape, not its name, ignoring case. Returns the first
            ' match in list order, or Nothing.
            If ShapeList.GetShapeType(y.From.NameU).ToLower = shapeName.ToLower Then
                x = y
                Exit For
            End If
        Next

        Return x
    End Function

    ''' <summary>
    ''' Encontra a primeira conexão em que o fromShape seja o
    ''' especififcado.
    ''' </summary>
    ''' <param name="shape">fromShape a ser pesquisado na ConnectionList.</param>
    ''' <returns>Retorna uma instancia de um objeto Connection caso exista alguma conexão
    ''' com o fromshape. Caso contrário retorna Nothing.</returns>
    ''' <remarks></remarks>
    Public Function FindFirstConnection(ByVal shape As Shape) As Connection
        Dim x As Connection = Nothing

        For Each cnx As Connection In _list
            ' Returns the first connection leaving this exact shape in list order, or Nothing when
            ' none does.
            If cnx.From Is shape Then
                x = cnx
                Exit For
            End If
        Next

        Return x
    End Function

    ''' <summary>
    ''' Retorna as conexões da ConnectionList que possuam o fromShape
    ''' especificado.
    ''' Como pode ter mais de um fromShape com o mesmo valor, este metodo
    ''' retorna uma coleção de elementos ConnectionList.
    ''' </summary>
    ''' <param name="fromShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFromList(ByVal fromShape As Shape) As ConnectionList
        Dim x As New ConnectionList

        For Each it As Connection In _list
            If it.From Is fromShape Then x.Add(it)
        Next

        Return x
    End Function

    ''' <summary>
    ''' Retorna todas as conexões da ConnectionList que possuam o toShape
    ''' especificado.
    ''' Como pode ter mais de um To com o mesmo valor, este metodo
    ''' retorna uma coleção de elementos criada na propria classe ConnectionList.
    ''' </summary>
    ''' <param name="toShape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetToList(ByVal toShape As Shape) As ConnectionList
        Dim cnxList As New ConnectionList

        For Each cnx As Connection In _list
            If cnx.To Is toShape Then cnxList.Add(cnx)
        Next

        Return cnxList
    End Function

    ''' <summary>
    ''' Retorna uma lista de objetos do tipo Shape com os
    ''' tipos especificados no parametro shapeType.
    ''' Não retorna shapes duplicados.
    ''' </summary>
    ''' <param name="shapeType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FilterShapes(ByVal ParamArray shapeType As String()) As Shape()
        Dim shapes As New List(Of Shape)

        ' Pesquisa a lista das conexões e verifica
        ' se os fromShapes são de algum dos tipos
        ' especificados.
        For Each it As Connection In _list
            ' The type is upper-cased before the lookup. A shape is listed once, at the position
            ' of its first connection.
            If InArray(ShapeList.GetShapeType(it.From.NameU).ToUpper, shapeType) Then
                If Not shapes.Contains(it.From) Then
                    shapes.Add(it.From)
                End If
            End If
        Next

        Return shapes.ToArray
    End Function

    ''' <summary>
    ''' Encontra uma conexão com base no shape de entrada
    ''' que é sempre considerado o 'From', ou seja, o shape
    ''' de partida.
    ''' Este método espera apenas uma conexão com o fromShape;
    ''' caso tenha mais de uma, retorna a última encontrada.
    ''' </summary>
    ''' <param name="fromShape">Considerado o shape de inicio
    ''' para se encontrar a conexão.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindConnection(ByVal fromShape As Shape) As Connection
        ' Encontra a conexao que liga o shape de desvio com o
        ' proximo shape, no caso do SIM.
        Dim x As Connection = Nothing
        Dim y As Integer = 0

        ' Scans the whole list. With several outgoing connections the last one in list order wins,
        ' and with none the result is Nothing.
        For Each it As Connection In _list
            If it.From Is fromShape Then
                y += 1
                x = it
            End If
        Next

        ' Isto só funciona se o fluxograma não tiver o bug
        ' de 2 linhas sairem de um decide para o mesmo objeto.
        If y <> 1 Then
            ' Haverá casos em que realmente vai ser
            ' Nothing pois quando terminar de desenhar
            ' um loop esbarra bem aqui neste método e como
            ' não existe mais nenhuma conexão a frente, 
            ' x não é definido, fazendo ele retornar a
            ' variável inicializada com Nothing.
        End If

        Return x
    End Function

    ''' <summary>
    ''' Retorna uma objeto do tipo WayList contendo todos os NormalWay e DecideWay que 
    ''' serão usados para desenhas o fluxograma.
    ''' </summary>
    ''' <param name="firstShapeName"></param>
    ''' <param name="decideShapesNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWayList(ByVal firstShapeName As String, ByVal decideShapesNames As String(), ByVal trueArrow As String) As WayList
        Dim currentConnection As Connection
        Dim list As New WayList
        Dim walked As New List(Of Shape)

        ' Verifica se há conexão entre os dois shapes principais.
        currentConnection = FindFirstConnection(firstShapeName)
        ' The walk starts at the first connection whose From shape has the type firstShapeName. If
        ' none exists, the returned WayList is empty.
        If currentConnection IsNot Nothing Then
            ' Adiciona a condição de verificação do DO.
            list.Add(New NormalWay(currentConnection.From))
        End If

        ' Walks straight ahead until the first decide shape or a shape with no outgoing
        ' connection. Everything after the first decide is built by DecideWayHelper. For S->A->D,
        ' with D a decide, the list is S, A, D, D and then DecideWay(D). A shape met again closes a
        ' loop with no decide in it, so the walk stops there.
        While currentConnection IsNot Nothing AndAlso Not walked.Contains(currentConnection.To)
            walked.Add(currentConnection.To)
            ' Caso a conexão seja encontrada,
            ' então é feita a busca pelo próximo
            ' shape, ou seja, o toShape.
            ' Depois é feita quebra da lista em duas 
            ' partes (caso for um decideShape).
            list.Add(New NormalWay(currentConnection.To))

            If currentConnection IsNot Nothing AndAlso IsDecideBlock(currentConnection.To, decideShapesNames) Then
                list.Add(New NormalWay(currentConnection.To))
                list.Add(DecideWayHelper(currentConnection.To, decideShapesNames, trueArrow))
                Exit While
            End If

            ' When several connections leave the shape, FindConnection picks the last one in list
            ' order.
            currentConnection = FindConnection(currentConnection.To)
        End While

        Return list
    End Function

    ''' <summary>
    ''' Recebe o shape de partida e recursivamente cria todo o fluxograma.
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <param name="decideShapesNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DecideWayHelper(ByVal shape As Shape, ByVal decideShapesNames As String(), ByVal trueArrow As String) As DecideWay
        ' Traz as conexões que possuem o shape especificado.
        ' Pode acontecer de um decideShape iniciar dois caminhos,
        ' então deve-se prever isso. Porém, só é considerado
        ' o primeiro caminho de cada lado.
        Dim connections() As Connection = (From it In _list Where it.From Is shape Select it).ToArray
        Dim connectionLatest As Connection = Nothing
        Dim sideList As WayList
        ' DecideParent is set first because each path is checked against it, and against the
        ' decides being built around this one, to detect a loop back to a decide.
        Dim returnValue As New DecideWay With {.DecideParent = shape} ' Valor de entrada

        For Each it As Connection In connections
            ' Each side starts from one of the decide's outgoing connections and walks forward
            ' from there.
            connectionLatest = it
            Dim walked As New List(Of Shape)

            ' The arrow type is upper-cased on both sides, so the comparison with trueArrow
            ' ignores case. Any other arrow type goes to FalseSide. If two arrows are both the
            ' true type, both paths go to TrueSide.
            Dim connectionType As String = ShapeList.GetShapeType(it.Connector).ToUpper

            ' Se for a setinha de SIM, então 
            ' insere no TrueSide, senão é FalseSide.
            If connectionType = trueArrow.ToUpper Then
                sideList = returnValue.TrueSide
            Else
                sideList = returnValue.FalseSide
            End If
            _walking(returnValue) = sideList

            ' Enquanto não acabar uma conexão, vai adicionando shapes
            ' à sideList. A shape met again closes a loop with no decide in it.
            While connectionLatest IsNot Nothing AndAlso Not walked.Contains(connectionLatest.To)
                walked.Add(connectionLatest.To)
                ' Se o caminho cair no decideParent (que inicia o processo, é o loop).
                ' Normalmente deverá entrar somente uma vez para evitar erro de infinity loop.
                ' A path that comes back to a decide that this one lies on a side of closes the
                ' loop of that decide.
                Dim loopWay As DecideWay = _walking.Keys.FirstOrDefault(Function(w) w.DecideParent Is connectionLatest.To)
                If loopWay IsNot Nothing Then
                    ' Adiciona o loop no lado True ou False. The side that decide is walking is
                    ' compared by reference to find which side loops.
                    Dim loopSide As DecideWay.LoopSideEnum = DecideWay.LoopSideEnum.LoopOnFalseSide
                    If _walking(loopWay) Is loopWay.TrueSide Then loopSide = DecideWay.LoopSideEnum.LoopOnTrueSide
                    If loopWay.LoopSide = DecideWay.LoopSideEnum.IsNotLoop OrElse loopWay.LoopSide = loopSide Then
                        ' Caso seja a primeira vez que está entrando em loop.
                        loopWay.LoopSide = loopSide
                    Else
                        ' Caso já tenha entrado em loop (on the other side), então
                        ' passa a ser loop nos dois lados (true e false).
                        loopWay.LoopSide = DecideWay.LoopSideEnum.LoopOnBothSides
                    End If
                    ' A path that returns to a decide being built ends here. The decide itself is
                    ' not added to the side.
                    Exit While
                Else
                    ' Normal shape.
                    sideList.Add(New NormalWay(connectionLatest.To))
                End If

                ' Obtem a próxima conexão.
                connectionLatest = FindConnection(connectionLatest.To)

                ' Verifica se o próximo Shape (connectionLatest.From) é um decide.
                If connectionLatest IsNot Nothing Then
                    ' The From of the next connection is the shape just added. A nested decide
                    ' therefore appears first as a NormalWay and then as its own DecideWay.
                    ' Caso o shape seja um DECIDE
                    If IsDecideBlock(connectionLatest.From, decideShapesNames) Then
                        ' One recursion level per nested decide, never one being built. The
                        ' nested DecideWay takes over the rest of this path.
                        sideList.Add(DecideWayHelper(connectionLatest.From, decideShapesNames, trueArrow))
                        Exit While
                    End If
                End If
            End While
        Next
        _walking.Remove(returnValue)

        Return returnValue
    End Function

    ''' <summary>
    ''' Verifica se um shape está na lista dos decideShapesNames.
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <param name="decideShapesNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsDecideBlock(ByVal shape As Shape, ByVal decideShapesNames As String()) As Boolean
        ' The type is derived from NameU.
        Return InArray(ShapeList.GetShapeType(shape.NameU), decideShapesNames)
    End Function

    ''' <summary>
    ''' Retorna uma lista apenas com os Connectors
    ''' filtrados de ConnectionList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Connectors() As ShapeList
        Get
            ' Skips connectors already collected, keeping the order of first appearance.
            Dim list As New ShapeList

            For Each it As Connection In _list
                If Not list.Contains(it.Connector) Then
                    list.Add(it.Connector)
                End If
            Next

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Retorna apenas os shape From de todas as conexões da ConnectionList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property From() As ShapeList
        Get
            ' Same rule for From shapes. A shape with several outgoing connections is listed once.
            Dim list As New ShapeList

            For Each it As Connection In _list
                If Not list.Contains(it.From) Then
                    list.Add(it.From)
                End If
            Next

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Retorna apenas os shape To de todas as conexões da ConnectionList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [To]() As ShapeList
        Get
            ' Same rule for To shapes.
            Dim list As New ShapeList

            For Each it As Connection In _list
                If Not list.Contains(it.To) Then
                    list.Add(it.To)
                End If
            Next

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Retorna a quantidade de conexões presentes ConnectionList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count As Integer
        Get
            Return _list.Count
        End Get
    End Property

    Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Yields connections in insertion order. Adding to this list while enumerating makes the
        ' List enumerator throw InvalidOperationException.
        Return _list.GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of Connection) Implements System.Collections.Generic.IEnumerable(Of Connection).GetEnumerator
        Return _list.GetEnumerator
    End Function

    ''' <summary>
    ''' Retorna uma conexão com base em seu indice.
    ''' </summary>
    ''' <param name="index">Indice da conexão desejada</param>
    ''' <value></value>
    ''' <returns>Retorna uma instancia do objeto Connection com base no indice 
    ''' passado como parametro.</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Connection
        Get
            ' Zero-based. An index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
            Return _list(index)
        End Get
    End Property

    ''' <summary>
    ''' Especifica o contexto dos elementos a serem filtrados.
    ''' From: Apenas os Shapes FROM das conexões.
    ''' To: Apenas os Shapes TO das conexões.
    ''' Connector: Apenas os CONNECTORS das conexões.
    ''' All: Todos os Shapes FROM, TO e CONNECTOR das conexões.
    ''' ExceptConnector: Todos menos os CONNECTORS
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TypeEnum
        From
        [To]
        Connector
        All
        ExceptConnector
    End Enum
End Class

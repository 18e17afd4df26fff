Imports Arch

''' <summary>
''' The building floor the hero is on: building and peopling it, and drawing its cells.
''' </summary>
Module InsideMap

    Friend Function CheckBoundsX(ByVal x As Integer) As Integer
        If x < 0 Then Return 0
        If x > m_arrLevel.GetLength(0) - 1 Then Return m_arrLevel.GetLength(0) - 1
        Return x
    End Function

    Friend Function CheckBoundsY(ByVal y As Integer) As Integer
        If y < 0 Then Return 0
        If y > m_arrLevel.GetLength(1) - 1 Then Return m_arrLevel.GetLength(1) - 1
        Return y
    End Function

    ''' <summary>
    ''' Draws the floor of one cell. Remembered cells out of sight are drawn dimmer.
    ''' </summary>
    Friend Sub FixFloor(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal outOfSight As Boolean)
        Dim strSymbol As String
        Dim intColor As Integer

        With m_arrLevel(x, y, z)
            Select Case .FloorType
                Case SquareType.Wall
                    strSymbol = "#" : intColor = ConsoleColor.Gray
                Case SquareType.Door_Closed, SquareType.Door_Locked
                    strSymbol = "+" : intColor = ConsoleColor.DarkYellow
                Case SquareType.OpenDoor
                    strSymbol = "'" : intColor = ConsoleColor.DarkYellow
                Case Floor.StairsUp
                    strSymbol = "<" : intColor = ConsoleColor.White
                Case Floor.StairsDown
                    strSymbol = ">" : intColor = ConsoleColor.White
                Case Floor.Dirt
                    strSymbol = "." : intColor = ConsoleColor.DarkYellow
                Case Floor.Mould
                    strSymbol = "." : intColor = ConsoleColor.DarkGreen
                Case Floor.Stone
                    strSymbol = "." : intColor = ConsoleColor.Gray
                Case Else
                    strSymbol = " " : intColor = ConsoleColor.Black
            End Select
            If .TrapType <> TrapType.None And .TrapDiscovered Then
                strSymbol = "^" : intColor = ConsoleColor.Magenta
            End If
        End With

        If outOfSight And intColor <> ConsoleColor.Black Then intColor = ConsoleColor.DarkGray
        WriteAt(x, y, strSymbol, intColor, 0, False)
    End Sub

    ''' <summary>
    ''' True when every cell from (x, y) to (x + width, y + height) is floor with no creature,
    ''' item or stairs. Width and height are highest offsets, as FurnitureSet gives them.
    ''' </summary>
    Friend Function isFreeSpace(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        If x < 0 Or y < 0 Or x + width > m_arrLevel.GetLength(0) - 1 Or y + height > m_arrLevel.GetLength(1) - 1 Then Return False
        For i As Integer = x To x + width
            For j As Integer = y To y + height
                With m_arrLevel(i, j, 0)
                    Select Case .FloorType
                        Case Floor.Dirt, Floor.Mould, Floor.Stone
                        Case Else
                            Return False
                    End Select
                    If .Monster <> -1 Or .itemcount > 0 Then Return False
                End With
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' A random floor cell with no creature, item or stairs.
    ''' </summary>
    Friend Function GetFreeFloor() As coord
        Dim c As coord
        Do
            c.x = RND.Next(0, m_arrLevel.GetLength(0))
            c.y = RND.Next(0, m_arrLevel.GetLength(1))
        Loop Until isFreeSpace(c.x, c.y, 0, 0) And Not (c.x = m_Hero.LocX And c.y = m_Hero.LocY)
        Return c
    End Function

    ''' <summary>
    ''' One of m_Items' classes that lie about on a floor. Gold comes as a pile of 1 to 50 coins.
    ''' </summary>
    Private Function RandomItem() As m_Items.Item
        Select Case RND.Next(1, 19)
            Case 1 : Return New m_Items.Apple
            Case 2 : Return New m_Items.Bread
            Case 3 : Return New m_Items.Ration
            Case 4 : Return New m_Items.PickAxe
            Case 5 : Return New m_Items.PoWater
            Case 6 : Return New m_Items.PoHealing
            Case 7 : Return New m_Items.PoExtraHealing
            Case 8 : Return New m_Items.PoPoison
            Case 9 : Return New m_Items.AoStrength
            Case 10 : Return New m_Items.GoldAmulet
            Case 11 : Return New m_Items.RoProtection
            Case 12 : Return New m_Items.RoInvisibility
            Case 13 : Return New m_Items.SoMagicMap
            Case 14 : Return New m_Items.BlankScroll
            Case 15 : Return New m_Items.LeatherGirdle
            Case 16 : Return New m_Items.WoMagMap
            Case 17 : Return New m_Items.Gem
            Case Else
                Dim gold As New m_Items.Gold
                gold.Quantity = CShort(RND.Next(1, 51))
                Return gold
        End Select
    End Function

    ''' <summary>
    ''' Builds a new floor and peoples it: creatures, items and the furniture sets. The hero is
    ''' left for the caller to place; m_stairsUp and m_stairsDn hold the floor's stairs.
    ''' </summary>
    Friend Sub NewFloor()
        Dim c As coord

        BuildIt()
        m_arrMonster.Clear()
        For x As Integer = 0 To m_arrLevel.GetLength(0) - 1
            For y As Integer = 0 To m_arrLevel.GetLength(1) - 1
                For z As Integer = 0 To m_arrLevel.GetLength(2) - 1
                    m_arrLevel(x, y, z).Monster = -1
                Next
            Next
        Next
        m_stairsUp = New coord
        m_stairsDn = New coord
        FindStairs()

        For i As Integer = 1 To RND.Next(m_minMonsters, m_maxMonsters + 1)
            c = GetFreeFloor()
            RandomMonster(c.x, c.y, 0)
            m_arrLevel(c.x, c.y, 0).Monster = m_arrMonster.Count - 1
        Next

        For i As Integer = 1 To RND.Next(MINITEMSPERLEVEL, MAXITEMSPERLEVEL + 1)
            c = GetFreeFloor()
            m_arrLevel(c.x, c.y, 0).items = New ArrayList
            m_arrLevel(c.x, c.y, 0).items.Add(RandomItem())
            m_arrLevel(c.x, c.y, 0).itemcount = 1
        Next

        ' A set goes where InsertIntoMap finds room for it; after 100 tries it is left out.
        For Each fSet As FurnitureSet In FurnitureSetList
            For tries As Integer = 1 To 100
                If fSet.InsertIntoMap(RND.Next(0, m_arrLevel.GetLength(0)), RND.Next(0, m_arrLevel.GetLength(1))) Then Exit For
            Next
        Next
    End Sub

End Module

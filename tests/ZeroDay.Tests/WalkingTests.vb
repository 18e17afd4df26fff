''' <summary>
''' Walking, auto-walk, doors, kicking, traps and searching, on a floor emptied to bare dirt with
''' the hero at (10, 10).
''' </summary>
Public Class WalkingTests

    ''' <summary>
    ''' After a fresh game, the monsters are cleared and every cell of floor 0 is replaced by dirt
    ''' with no monster, so only the squares that a test sets can block or trigger anything.
    ''' </summary>
    Private Sub StartOnBareFloor()
        StartGame()
        m_arrMonster.Clear()
        For x As Integer = 0 To m_arrLevel.GetLength(0) - 1
            For y As Integer = 0 To m_arrLevel.GetLength(1) - 1
                ' Each new GridCell drops whatever items, doors or traps the generated cell held.
                m_arrLevel(x, y, 0) = New GridCell With {.FloorType = Floor.Dirt, .Monster = -1}
            Next
        Next
        m_Hero.LocX = 10
        m_Hero.LocY = 10
    End Sub

    <Fact>
    Public Sub AStepOntoFloorMovesTheHeroAndTakesATurn()
        StartOnBareFloor()
        Dim intTurn As Integer = m_Hero.TurnCount
        ' kbDirection returns True for a step taken. Key 3 moves one square in both x and y, from
        ' (10, 10) to (11, 11), for one turn.
        Assert.True(kbDirection("3", ""))
        Assert.Equal({11, 11, intTurn + 1}, {m_Hero.LocX, m_Hero.LocY, m_Hero.TurnCount})
    End Sub

    <Fact>
    Public Sub AWallAShutDoorOrATableStopsTheHeroWithNoTurn()
        StartOnBareFloor()
        ' All four sides are blocked: a wall east (key 6), a closed door west (4), a locked door
        ' at y - 1 (8) and a table at y + 1 (2).
        m_arrLevel(11, 10, 0).FloorType = SquareType.Wall
        m_arrLevel(9, 10, 0).FloorType = SquareType.Door_Closed
        m_arrLevel(10, 9, 0).FloorType = SquareType.Door_Locked
        m_arrLevel(10, 11, 0).items = New ArrayList From {New m_Items.Table}
        ' itemcount is set by hand to keep it equal to the list, as the start-up test requires.
        m_arrLevel(10, 11, 0).itemcount = 1
        Dim intTurn As Integer = m_Hero.TurnCount
        For Each strKey As String In {"6", "4", "8", "2"}
            Dim strMessage As String = ""
            Assert.False(kbDirection(strKey, strMessage))
            Assert.EndsWith("in the way. ", strMessage)
        Next
        Assert.Equal({10, 10, intTurn}, {m_Hero.LocX, m_Hero.LocY, m_Hero.TurnCount})
    End Sub

    <Fact>
    Public Sub ADoorOpensAndClosesButALockedOneStaysShut()
        StartOnBareFloor()
        m_arrLevel(11, 10, 0).FloorType = SquareType.Door_Closed
        m_arrLevel(9, 10, 0).FloorType = SquareType.Door_Locked
        Dim bolValid As Boolean
        ' No direction, or no door there, costs no turn.
        Assert.Equal("That is not a direction. ", OpenDoor("5", bolValid))
        Assert.False(bolValid)
        Assert.Equal("There is no door there. ", CloseDoor("2", bolValid))
        Assert.False(bolValid)
        ' A door that opens sets bolValid True and becomes OpenDoor.
        OpenDoor("6", bolValid)
        Assert.True(bolValid)
        Assert.Equal(SquareType.OpenDoor, CType(m_arrLevel(11, 10, 0).FloorType, SquareType))
        OpenDoor("4", bolValid)
        Assert.Equal(SquareType.Door_Locked, CType(m_arrLevel(9, 10, 0).FloorType, SquareType))

        ' Monster index 0 in the doorway stops the close; the index is reset to -1 before the
        ' close that succeeds.
        m_arrLevel(11, 10, 0).Monster = 0
        Assert.Equal("Something is in the way. ", CloseDoor("6", bolValid))
        m_arrLevel(11, 10, 0).Monster = -1
        CloseDoor("6", bolValid)
        Assert.Equal(SquareType.Door_Closed, CType(m_arrLevel(11, 10, 0).FloorType, SquareType))
    End Sub

    <Fact>
    Public Sub AKickOrABashBurstsADoorIntoRubbishByStrength()
        StartOnBareFloor()
        m_arrLevel(11, 10, 0).FloorType = SquareType.Door_Closed
        m_Hero.EStrength = -10 ' d20 - 10 never reaches the DC
        Assert.Equal("WHAMM! The door holds. ", Kick("6"))
        m_Hero.EStrength = 40 ' d20 + 15 always does
        Kick("6")
        ' A burst door leaves dirt floor holding one DoorRubbish item.
        Assert.Equal(CInt(Floor.Dirt), m_arrLevel(11, 10, 0).FloorType)
        Assert.IsType(Of m_Items.DoorRubbish)(m_arrLevel(11, 10, 0).items(0))
        Assert.Equal(1, m_arrLevel(11, 10, 0).itemcount)

        ' A zombie at (13, 12) bashes the door at (12, 11) with its own strength.
        m_arrMonster.Add(New Hero With {.LocX = 13, .LocY = 12, .EStrength = 40})
        ' The monster list was cleared, so the new monster is index 0, and its cell is marked to
        ' match. BashDoor is given the door's square and level.
        m_arrLevel(13, 12, 0).Monster = 0
        m_arrLevel(12, 11, 0).FloorType = SquareType.Door_Closed
        MonsterMovement.BashDoor(12, 11, 0)
        ' One rubbish item on the door square shows that the bash burst the door.
        Assert.Equal(1, m_arrLevel(12, 11, 0).itemcount)
    End Sub

    <Fact>
    Public Sub AutoWalkKeepsItsDirectionUntilTheStepIsBlocked()
        StartOnBareFloor()
        ' The wall is two squares east, so the first step to (11, 10) succeeds and the next one is
        ' blocked.
        m_arrLevel(12, 10, 0).FloorType = SquareType.Wall
        m_Hero.AutoWalk = True
        ' While the next step is open, EvaluateDirection returns the key and leaves AutoWalk on;
        ' when the step is blocked, it returns "" and clears AutoWalk.
        Assert.Equal("6", EvaluateDirection(6))
        kbDirection("6", "")
        Assert.True(m_Hero.AutoWalk)
        Assert.Equal("", EvaluateDirection(6))
        Assert.False(m_Hero.AutoWalk)

        ' 5 is no direction: the walk ends at once.
        m_Hero.AutoWalk = True
        Assert.Equal("", EvaluateDirection(5))
        Assert.False(m_Hero.AutoWalk)
    End Sub

    <Fact>
    Public Sub ATrapSpringsOnceAndStaysDiscovered()
        StartOnBareFloor()
        m_arrLevel(11, 10, 0).TrapType = TrapType.confusion
        ' Stepping onto the confusion trap confuses the hero and marks the trap discovered.
        kbDirection("6", "")
        Dim intDuration As Integer = m_Hero.ConfusionDuration
        Assert.True(m_Hero.Confused And m_arrLevel(11, 10, 0).TrapDiscovered)
        kbDirection("4", "")
        kbDirection("6", "")
        ' Stepping off and back on leaves ConfusionDuration unchanged, so the trap fires only the
        ' first time.
        Assert.Equal(intDuration, CInt(m_Hero.ConfusionDuration))
    End Sub

    <Fact>
    Public Sub ASearchFindsAHiddenTrapThatStillSprings()
        StartOnBareFloor()
        ' The bare floor holds no traps yet.
        Assert.Equal("You find nothing. ", kbSearch())
        ' The pit is diagonal to the hero, one of the squares the search covers.
        m_arrLevel(11, 11, 0).TrapType = TrapType.pit
        m_Hero.EWisdom = 60 ' d20 + 25 always finds it
        Assert.Equal("You find a trap: pit. ", kbSearch())
        Assert.True(m_arrLevel(11, 11, 0).TrapDiscovered)
        Dim intHP As Integer = m_Hero.CurrentHP
        ' A discovered trap still springs: stepping onto it with key 3 lowers CurrentHP.
        kbDirection("3", "")
        Assert.True(m_Hero.CurrentHP < intHP)
    End Sub

End Class

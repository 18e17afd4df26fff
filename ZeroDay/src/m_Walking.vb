Imports Arch

''' <summary>
''' The hero's walking and door commands, and the traps he steps on.
''' </summary>
Module m_Walking

    ' A door bursts when d20 + Str modifier reaches DOORDC; a hidden trap is found when d20 +
    ' Search ranks + Wis modifier reaches SEARCHDC.
    Private Const DOORDC As Integer = 15
    Private Const SEARCHDC As Integer = 15

    ' X and Y offsets of the keypad directions 0 to 9, as Walk moves: 8 is up, 2 is down, 5 stays.
    Private arrDX() As Integer = {0, -1, 0, 1, -1, 0, 1, -1, 0, 1}
    Private arrDY() As Integer = {0, 1, 1, 1, 0, 0, 0, -1, -1, -1}

    ''' <summary>
    ''' A step of the hero ("1" to "9"). A creature there is attacked. A wall, a shut door or a
    ''' blocking item stops him and gives False, so no turn passes. A trap where he lands, hidden
    ''' or found, springs.
    ''' </summary>
    Friend Function kbDirection(ByVal strCommand As String, ByRef strMessage As String) As Boolean
        If m_Hero.Overland Then
            Dim intOldX As Integer = m_Hero.OverX
            Dim intOldY As Integer = m_Hero.OverY
            m_Hero.Walk(CInt(strCommand))
            ' The edge of the map stops the hero; the bump costs no turn.
            If m_Hero.OverX < 0 Or m_Hero.OverX > OverlandMap_maxX Or m_Hero.OverY < OverlandMap_minY Or m_Hero.OverY > OverlandMap_maxY Then
                m_Hero.OverX = intOldX
                m_Hero.OverY = intOldY
                strMessage = "You can go no further that way. "
                Return False
            End If
            DrawTerrain(intOldX, intOldY, m_OverlandMap(intOldX, intOldY).TerrainType)
            strMessage = WalkoverMsg()
            DoTurnCounter()
            Return True
        End If

        Dim x, y As Integer
        Dim z As Integer = m_Hero.LocZ
        Neighbour(CInt(strCommand), x, y)

        If m_arrLevel(x, y, z).Monster > -1 Then
            strMessage = Combat.Attack(m_Hero, m_arrMonster(m_arrLevel(x, y, z).Monster))
        Else
            strMessage = InTheWay(x, y, z)
            If strMessage <> "" Then Return False

            m_Hero.Walk(CInt(strCommand))
            RedrawCell(m_Hero.OldLocX, m_Hero.OldLocY, z)
            strMessage = WalkoverMsg()
            If m_arrLevel(m_Hero.LocX, m_Hero.LocY, z).TrapType > 0 Then strMessage &= SpringTrap()
        End If

        DoTurnCounter()
        Return True
    End Function

    ''' <summary>
    ''' The key of the next auto-walk step in a direction. The walk stops, giving "", when that
    ''' step is blocked or is 5 (no direction), a creature is in sight, or the hero stands on items
    ''' or stairs.
    ''' </summary>
    Friend Function EvaluateDirection(ByVal direction As Integer) As String
        Dim x, y As Integer
        Neighbour(direction, x, y)

        Dim bolStop As Boolean = direction = 5 Or InTheWay(x, y, m_Hero.LocZ) <> "" Or m_arrLevel(x, y, m_Hero.LocZ).Monster > -1
        With m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ)
            If .itemcount > 0 Or .FloorType = Floor.StairsUp Or .FloorType = Floor.StairsDown Then bolStop = True
        End With
        For Each creature As Hero In m_arrMonster
            If Not creature.Dead And canHeroSee(creature) Then bolStop = True
        Next

        If bolStop Then
            m_Hero.AutoWalk = False
            Return ""
        End If
        Return CStr(direction)
    End Function

    ''' <summary>
    ''' bolValid comes back False when there was no door to open or close, so no turn passes.
    ''' </summary>
    Friend Function kbOpen(ByRef bolValid As Boolean) As String
        If m_Hero.Overland Then bolValid = False : Return "There is no door here. "
        Return OpenDoor(AskDirection(), bolValid)
    End Function

    Friend Function kbClose(ByRef bolValid As Boolean) As String
        If m_Hero.Overland Then bolValid = False : Return "There is no door here. "
        Return CloseDoor(AskDirection(), bolValid)
    End Function

    Friend Function kbKick() As String
        If m_Hero.Overland Then Return "You kick at the air. "
        Return Kick(AskDirection())
    End Function

    ''' <summary>
    ''' Opens the closed door next to the hero in a direction key. A locked door stays shut.
    ''' </summary>
    Friend Function OpenDoor(ByVal strDirection As String, ByRef bolValid As Boolean) As String
        Dim x, y As Integer
        bolValid = False
        If Not Target(strDirection, x, y) Then Return "That is not a direction. "

        bolValid = True
        Select Case m_arrLevel(x, y, m_Hero.LocZ).FloorType
            Case SquareType.Door_Closed
                m_arrLevel(x, y, m_Hero.LocZ).FloorType = SquareType.OpenDoor
                RedrawCell(x, y, m_Hero.LocZ)
                Return "You open the door. "
            Case SquareType.Door_Locked
                Return "This door is locked. "
            Case SquareType.OpenDoor
                Return "This door is already open. "
        End Select
        bolValid = False
        Return "There is no door there. "
    End Function

    ''' <summary>
    ''' Closes the open door next to the hero in a direction key, unless a creature or an item is
    ''' in the doorway.
    ''' </summary>
    Friend Function CloseDoor(ByVal strDirection As String, ByRef bolValid As Boolean) As String
        Dim x, y As Integer
        bolValid = False
        If Not Target(strDirection, x, y) Then Return "That is not a direction. "

        bolValid = True
        With m_arrLevel(x, y, m_Hero.LocZ)
            Select Case .FloorType
                Case SquareType.OpenDoor
                    If .Monster > -1 Or .itemcount > 0 Then Return "Something is in the way. "
                    .FloorType = SquareType.Door_Closed
                    RedrawCell(x, y, m_Hero.LocZ)
                    Return "You close the door. "
                Case SquareType.Door_Closed, SquareType.Door_Locked
                    Return "This door is already closed. "
            End Select
        End With
        bolValid = False
        Return "There is no door there. "
    End Function

    ''' <summary>
    ''' Kicks in a direction key: a creature there is attacked, and a shut door may burst.
    ''' </summary>
    Friend Function Kick(ByVal strDirection As String) As String
        Dim x, y As Integer
        If Not Target(strDirection, x, y) Then Return "That is not a direction. "

        If m_arrLevel(x, y, m_Hero.LocZ).Monster > -1 Then Return Combat.Attack(m_Hero, m_arrMonster(m_arrLevel(x, y, m_Hero.LocZ).Monster))
        Select Case m_arrLevel(x, y, m_Hero.LocZ).FloorType
            Case SquareType.Door_Closed, SquareType.Door_Locked
                If BurstDoor(x, y, m_Hero.LocZ, m_Hero.EStrength) Then Return "You kick the door and it bursts into splinters! "
                Return "WHAMM! The door holds. "
            Case SquareType.Wall
                Return "You kick the wall. Ouch! "
        End Select
        Return "You kick at the air. "
    End Function

    ''' <summary>
    ''' A Search check, d20 + Search ranks + Wis modifier, against each hidden trap around the
    ''' hero. A trap found is discovered and drawn.
    ''' </summary>
    Friend Function kbSearch() As String
        Dim strMessage As String = ""
        If m_Hero.Overland Then Return "You find nothing. "

        For x As Integer = CheckBoundsX(m_Hero.LocX - 1) To CheckBoundsX(m_Hero.LocX + 1)
            For y As Integer = CheckBoundsY(m_Hero.LocY - 1) To CheckBoundsY(m_Hero.LocY + 1)
                With m_arrLevel(x, y, m_Hero.LocZ)
                    If .TrapType > 0 And Not .TrapDiscovered Then
                        If D20() + GetSkillRank(m_Hero, New Skills.Search) + AbilityMod(m_Hero.EWisdom) >= SEARCHDC Then
                            .TrapDiscovered = True
                            FixFloor(x, y, m_Hero.LocZ, False)
                            strMessage &= "You find a trap: " & GetTrap(.TrapType) & ". "
                        End If
                    End If
                End With
            Next
        Next

        If strMessage = "" Then strMessage = "You find nothing. "
        Return strMessage
    End Function

    ''' <summary>
    ''' Springs the trap under the hero. A sprung trap is discovered and keeps its kind as a
    ''' negative TrapType, so it is still drawn but never springs again.
    ''' </summary>
    Private Function SpringTrap() As String
        Dim strMessage As String = ""
        Dim intDamage As Integer
        Dim c As coord

        Dim intTrap As Integer = m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).TrapType
        m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).TrapDiscovered = True
        m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).TrapType = -intTrap
        Select Case intTrap
            Case TrapType.sleep
                strMessage = "A cloud of gas hisses up around you. " & SleepHero()
            Case TrapType.poison
                strMessage = "A needle pricks your foot. "
                PoisonHero()
            Case TrapType.explosion
                strMessage = "The floor explodes beneath you! "
                intDamage = D12()
            Case TrapType.pit
                strMessage = "You fall into a pit! "
                intDamage = D6()
            Case TrapType.snake
                strMessage = "A snake bites you! "
                intDamage = D4()
            Case TrapType.rock
                strMessage = "A rock falls on your head! "
                intDamage = D8()
            Case TrapType.confusion
                strMessage = "A flash of light dazzles you. "
                ConfuseHero()
            Case TrapType.teleport
                strMessage = "The world twists around you. "
                FixFloor(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ, False)
                c = GetFreeFloor()
                m_Hero.LocX = c.x
                m_Hero.LocY = c.y
        End Select

        If intDamage > 0 Then
            m_Hero.CurrentHP -= intDamage
            UpdateHPDisplay()
            If m_Hero.CurrentHP <= 0 Then
                m_Hero.Dead = True
                m_Hero.KilledBy = "trap"
                strMessage &= "You die."
            End If
        End If

        Return strMessage
    End Function

    ''' <summary>
    ''' The door-bursting rule of a kick and a bash: d20 + Str modifier against DOORDC. A burst
    ''' door becomes floor holding a pile of splintered wood.
    ''' </summary>
    Friend Function BurstDoor(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal intStrength As Integer) As Boolean
        If D20() + AbilityMod(intStrength) < DOORDC Then Return False

        m_arrLevel(x, y, z).FloorType = Floor.Dirt
        If m_arrLevel(x, y, z).items Is Nothing Then m_arrLevel(x, y, z).items = New ArrayList
        m_arrLevel(x, y, z).items.Add(New m_Items.DoorRubbish)
        m_arrLevel(x, y, z).itemcount += 1
        If m_arrLevel(x, y, z).InLoS Then RedrawCell(x, y, z)
        Return True
    End Function

    ''' <summary>
    ''' What stops a step into (x, y, z), as a message, or "" when the hero may step there.
    ''' Creatures are not counted here.
    ''' </summary>
    Friend Function InTheWay(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As String
        With m_arrLevel(x, y, z)
            Select Case .FloorType
                Case SquareType.Door_Closed
                    Return "There is a closed door in the way. "
                Case SquareType.Door_Locked
                    Return "There is a locked door in the way. "
                Case SquareType.OpenDoor, Floor.StairsUp, Floor.StairsDown, Floor.Dirt, Floor.Mould, Floor.Stone
                    For i As Integer = 0 To .itemcount - 1
                        If .items(i).IsBlock Then Return "There is a " & .items(i).Name & " in the way. "
                    Next
                    Return ""
            End Select
        End With
        Return "There is a wall in the way. "
    End Function

    ''' <summary>
    ''' Redraws a cell that holds no creature: its first item, or else its floor.
    ''' </summary>
    Friend Sub RedrawCell(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer)
        If m_arrLevel(x, y, z).itemcount > 0 Then
            WriteAt(x, y, m_arrLevel(x, y, z).items(0).Symbol, m_arrLevel(x, y, z).items(0).Color, 0, False)
        Else
            FixFloor(x, y, z, False)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a direction in the message line, as the auto-walk command does, and gives the
    ''' key pressed.
    ''' </summary>
    Friend Function AskDirection() As String
        WriteAt(1, 0, CLEARSPACE, ConsoleColor.White, ConsoleColor.Black, False) 'clear top line
        MessageHandler("Please select a direction: (1-9)", 0, ConsoleColor.White)
        Console.CursorLeft = 34
        Console.CursorTop = 0
        Console.CursorVisible = True
        Dim strKey As String = Console.ReadKey().KeyChar.ToString
        Console.CursorVisible = False
        Return strKey
    End Function

    ''' <summary>
    ''' The cell next to the hero for a direction key "1" to "9" other than "5". False for any
    ''' other key.
    ''' </summary>
    Friend Function Target(ByVal strDirection As String, ByRef x As Integer, ByRef y As Integer) As Boolean
        If Len(strDirection) <> 1 OrElse InStr("12346789", strDirection) = 0 Then Return False
        Neighbour(CInt(strDirection), x, y)
        Return True
    End Function

    Private Sub Neighbour(ByVal intDirection As Integer, ByRef x As Integer, ByRef y As Integer)
        x = CheckBoundsX(m_Hero.LocX + arrDX(intDirection))
        y = CheckBoundsY(m_Hero.LocY + arrDY(intDirection))
    End Sub

End Module

Module MonsterMovement

    ''' <summary>
    ''' A creature next to the shut door at (x, y, z) bashes it, by the door-bursting rule of a
    ''' kick with its own strength. The message is the hero's, and empty unless he sees or hears
    ''' it.
    ''' </summary>
    Friend Function BashDoor(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As String
        Dim basher As Hero = Nothing
        Dim strHeard As String

        For i As Integer = CheckBoundsX(x - 1) To CheckBoundsX(x + 1)
            For j As Integer = CheckBoundsY(y - 1) To CheckBoundsY(y + 1)
                If m_arrLevel(i, j, z).Monster > -1 Then basher = m_arrMonster(m_arrLevel(i, j, z).Monster)
            Next
        Next

        Dim bolBurst As Boolean = BurstDoor(x, y, z, basher.EStrength)
        If m_arrLevel(x, y, z).InLoS Then
            If bolBurst Then Return basher.DescribeSelf(True) & " smashes the door to splinters! "
            Return basher.DescribeSelf(True) & " pounds on the door. "
        End If

        strHeard = canHeroHear(basher)
        If strHeard = "" Then Return ""
        If bolBurst Then Return "You hear a crash from the " & strHeard & ". "
        Return "You hear a pounding from the " & strHeard & ". "
    End Function

End Module

' Runs the game from start to finish. Main sets up the console, initialises the world, runs the
' main menu and loads data, then hands control to MainLoop, which repeats one turn per pass until
' the hero dies. Each turn MainLoop gets an action from a keypress, an active auto-walk or sleep,
' and passes it to ProcessKeyStroke. ProcessKeyStroke sets the ByRef flag bolValid, which decides
' whether monsters, encounters and status checks run that turn. State is shared through m_Hero,
' m_arrLevel and the overland and town maps: BuildIt fills m_arrLevel, and FindStairs, ReDrawMap
' and WalkoverMsg read it for the hero's current level.
Imports Arch

Module m_MainModule

    <MTAThread()> _
    Public Sub Main()

        ' The console title joins the game name and version with a single space.
        Console.Title = Globals.m_gameName & " " & Globals.m_version.ToString

        'Move window to top left and set dimensions
        Dim thisProcess As System.Diagnostics.Process
        thisProcess = System.Diagnostics.Process.GetCurrentProcess

        Dim intLeft, intTop As Integer
        intLeft = 50
        intTop = 50

        ' Places the game window at 50,50 with width 600 and height 1000, before the console size
        ' in characters is set below.
        Win32API.MoveWindow(thisProcess.MainWindowHandle, intLeft, intTop, 600, 1000, True)

        ' A terminal under Mono cannot be resized from inside; it must already be 120x52.
        Try
            Console.WindowHeight = Globals.WindowHeight
            Console.WindowWidth = Globals.WindowWidth
        Catch ex As NotSupportedException
        End Try

        'initialise things
        LogHandler.InitialiseLog()
        ' The title screen comes before any world data is built. The main menu runs only once the
        ' overland map, towns, types and names are initialised, and LoadData runs only after the
        ' menu returns.
        m_Screens.ZD_TitleScreen() 'do title screen
        OutsideMap.InitializeOverland()
        Towns.InitializeTowns()
        DataHandler.InitialiseTypes()
        m_RandomTables.InitialiseNames()

        'everything ready
        LogHandler.WriteToLog("* Launching main menu...")
        m_MainMenu.MainMenu()

        DataHandler.LoadData()

        ' When loading reported errors the game never starts; the errors are printed and a key is
        ' awaited before Main returns.
        If ErrorHandler.NoErrors Then

            ' The hero starts on the overland map with a hidden cursor, and MainLoop only returns
            ' normally once the hero has died.
            m_Hero.Overland = True
            Console.Clear()
            Console.CursorVisible = False
            DoStairs(2)

            MainLoop()

            ' After the loop, a hero who died inside a dungeon gets the full level map shown
            ' before the message buffer and the scoreboard.
            If Not m_Hero.Overland Then m_Screens.ShowFullMapScreen()


            m_Screens.ShowMessageBuffer() 'display contents of message buffer on game exit

            'FINALLY: show scoreboard when game ends
            m_Screens.HighScoreScreen()

            ' The death screen and the closing log line appear only for a dead hero.
            If m_Hero.Dead Then
                m_Screens.DeathScreen()
                LogHandler.WriteToLog("Program exited normally.")
            End If

        Else

            ErrorHandler.WriteErrors()
            Console.ReadKey()

        End If

    End Sub

    ''' <summary>
    ''' Maps one key to its action and returns the message to show. strMessage comes in as the
    ''' previous turn's message from MainLoop, so a branch that assigns nothing returns it
    ''' unchanged. bolValid arrives True, and only branches that set it False keep MainLoop from
    ''' running the monster and status phase. strAutoWalkDirection is ByRef so the direction chosen
    ''' under "w" persists into later turns.
    ''' </summary>
    Private Function ProcessKeyStroke(ByVal strCommand As String, ByVal strMessage As String, ByRef strAutoWalkDirection As String, ByRef bolValid As Boolean, ByVal GameOver As Boolean) As String
        'This handles all commands from the user- as far as this function
        'is concerned- if it isn't a command it is ignored and resolved when
        'the game logic takes over.

        Select Case strCommand
            ' Showing the key bindings costs no turn.
            Case "?"
                kbShowKeyBindings()
                bolValid = False
                strMessage = ""
            Case ","
                ' The turn counter advances for every pickup attempt, whatever kbGet returns.
                strMessage = kbGet(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ)
                DoTurnCounter()
            Case "w" '"Auto Walk"
                ' Auto-walk is refused in towns and on the overland map.
                If Not m_Hero.InTown And Not m_Hero.Overland Then
                    WriteAt(1, 0, CLEARSPACE, ConsoleColor.White, ConsoleColor.Black, False) 'clear top line
                    MessageHandler("Please select a direction: (1-9)", 0, ConsoleColor.White)
                    Console.CursorLeft = 34
                    Console.CursorTop = 0
                    Console.CursorVisible = True

                    Dim complete As Boolean = False

                    'get input
                    Dim keyinfo As ConsoleKeyInfo
                    ' The key is echoed after the prompt at column 34 because ReadKey is called
                    ' without intercept.
                    keyinfo = Console.ReadKey()
                    strAutoWalkDirection = If(keyinfo.KeyChar = Chr(0), keyinfo.Key.ToString, keyinfo.KeyChar.ToString) 'get auto-walk direction, arrows by their Key name as in MainLoop

                    ' Every case sets complete, so this loop always finishes after one pass.
                    While complete = False

                        Select Case strAutoWalkDirection
                            ' strAutoWalkDirection is a string here, so the range's bounds are taken
                            ' as "1" and "9": a digit matches, and a letter or an arrow's name does not.
                            Case 1 To 9
                                ' Only the flag and direction are stored here. MainLoop converts
                                ' strAutoWalkDirection into a move at the start of each later turn
                                ' while m_Hero.AutoWalk stays True, and bolValid True lets this
                                ' turn's monster phase run.
                                m_Hero.AutoWalk = True
                                strCommand = EvaluateDirection(CInt(strAutoWalkDirection))
                                bolValid = True
                                strMessage = "...and we're walking... "
                                complete = True

                            ' Arrows are turned into keypad digits (Up 8, Down 2, Left 4, Right 6)
                            ' so that CInt here and MainLoop's later CInt calls get a number.
                            Case "UpArrow", "DownArrow", "LeftArrow", "RightArrow"

                                Select Case strAutoWalkDirection
                                    Case "UpArrow"
                                        strAutoWalkDirection = CStr(8)
                                    Case "DownArrow"
                                        strAutoWalkDirection = CStr(2)
                                    Case "LeftArrow"
                                        strAutoWalkDirection = CStr(4)
                                    Case "RightArrow"
                                        strAutoWalkDirection = CStr(6)
                                End Select

                                m_Hero.AutoWalk = True
                                strCommand = EvaluateDirection(CInt(strAutoWalkDirection))
                                bolValid = True
                                strMessage = "...and we're walking... "
                                complete = True


                            ' Any other key cancels auto-walk; bolValid is left as it came in
                            ' (True from MainLoop), so the turn still passes.
                            Case Else
                                m_Hero.AutoWalk = False
                                strMessage = ""
                                complete = True
                        End Select
                    End While
                    Console.CursorVisible = False
                Else
                    ' The refusal also leaves bolValid True, so MainLoop still runs the monster
                    ' phase.
                    strMessage = "You cannot autowalk here."
                End If

            ' VB compares the "1" To "9" range as strings, so single digits match; arrows are
            ' listed by their Key names.
            Case "UpArrow", "DownArrow", "LeftArrow", "RightArrow", "1" To "9"

                ' A grappled hero spends the move on an opposed strength check instead of moving.
                If m_Hero.GrappleState = GrappleState.Grappled Then
                    strMessage = "You are being grappled! You try to break free. "
                    If DoOpposedStrengthCheck(m_Hero, CType(m_Hero.GrapplePartner, Hero)) Then
                        strMessage = strMessage & "You succeed. "
                        ' Both sides are released before the partner reference is cleared, because
                        ' the partner is reached through m_Hero.GrapplePartner; clearing that
                        ' first would lose the way to the other side.
                        m_Hero.GrappleState = GrappleState.None
                        m_Hero.GrapplePartner.GrappleState = GrappleState.None
                        m_Hero.GrapplePartner.GrapplePartner = Nothing
                        m_Hero.GrapplePartner = Nothing
                    Else
                        strMessage = strMessage & "You fail. "
                    End If
                Else
                    'convert keypad to numbers for simplicity
                    Select Case strCommand
                        Case "UpArrow"
                            strCommand = CStr(8)
                        Case "DownArrow"
                            strCommand = CStr(2)
                        Case "LeftArrow"
                            strCommand = CStr(4)
                        Case "RightArrow"
                            strCommand = CStr(6)
                    End Select

                    ' RND.Next(1, 10) excludes its upper bound, so a confused or catatonic hero
                    ' gets a random digit 1 to 9, which can be 5.
                    If m_Hero.Confused Or m_Hero.Despair >= DespairLevels.Catatonic Then strCommand = CStr(RND.Next(1, 10))

                    strMessage = "" 'clean message beforehand
                    ' kbDirection's result decides whether this move took a turn.
                    bolValid = kbDirection(strCommand, strMessage)
                End If

                If strMessage.Length > 0 Then Debug.WriteLine("strmessage = " & strMessage)
            Case "a"
                ' The turn counts only when a skill is actually attempted; the confusion and
                ' despair refusals keep bolValid False. kbSkills receives bolValid, but it is set
                ' True afterwards regardless.
                bolValid = False
                If m_Hero.Confused Then
                    strMessage = "Not while confused. "
                ElseIf m_Hero.Despair >= DespairLevels.LosingIt Then
                    strMessage = "You're too scared to concentrate. "
                Else
                    strMessage = kbSkills(bolValid)
                    bolValid = True
                    DoTurnCounter()
                End If
            Case "c" 'close
                ' Closing advances the turn counter only when kbClose reports success through
                ' bolValid.
                strMessage = kbClose(bolValid)
                If bolValid Then DoTurnCounter()
            Case "C" 'chat
                ' Chatting costs a turn even when confusion turns it into babble.
                If m_Hero.Confused Then
                    strMessage = "You attempt to speak, but can only babble. "
                Else
                    strMessage = kbChat()
                End If

                DoTurnCounter()
            Case "d"
                ' Dropping does not call DoTurnCounter here, though bolValid stays True so
                ' monsters still act.
                strMessage = kbDrop()
            Case "D" 'drink
                strMessage = kbDrink()
                DoTurnCounter()

            Case "i"
                kbInventory()
                strMessage = ""
                bolValid = False


            Case "k" 'kick
                strMessage = kbKick()
                DoTurnCounter()
            Case "o"

                ' After opening, line of sight is recomputed at once so the change shows: towns
                ' use TownLOS, and both the dungeon and the open overland use HeroLOS.
                strMessage = kbOpen(bolValid)

                If Not m_Hero.Overland Then
                    HeroLOS()
                ElseIf m_Hero.InTown Then
                    TownLOS(CType(m_Hero.Town, Towns.Town))
                Else
                    HeroLOS()
                End If

                If bolValid Then DoTurnCounter()

            Case "Q"
                ' If kbQuit returns True, Exit Function returns the default value Nothing, which
                ' MainLoop's Nothing check turns into an empty message; if it returns False the
                ' previous message is returned unchanged.
                If kbQuit() Then
                    Exit Function
                End If

            Case "@"
                bolValid = False
                HeroDisplay()
                strMessage = ""
            Case "s" 'search
                strMessage = kbSearch()
                DoTurnCounter()
            Case ">"
                strMessage = kbDown()
            Case "<"
                strMessage = kbUp()
            Case "^" 'debug code- gives experience to hero
                m_Hero.XP += 500
                GameUI.UpdateXPDisplay()
                strMessage = ""
            Case ")"
                ' These debug switches flip a flag and report its new value, e.g. "Invincible:
                ' True. ".
                debug_Invincible = Not debug_Invincible
                strMessage = "Invincible: " & debug_Invincible & ". "
            Case "("
                debug_DespairCheckInfo = Not debug_DespairCheckInfo
                strMessage = "Show Despair info: " & debug_DespairCheckInfo & ". "

            Case "*"
                debug_MassiveDamage = Not debug_MassiveDamage
                strMessage = "Massive Damage: " & debug_MassiveDamage & ". "

            Case "&"
                ' Sight cycles 20 to 3 to 10 and back to 20; any other value matches no case and
                ' is left alone, returning the previous message.
                Select Case m_Hero.Sight
                    Case 20 'toggle between torch and dark
                        m_Hero.Sight = 3
                        strMessage = "Light: Darkness (3). "
                    Case 3
                        m_Hero.Sight = 10
                        strMessage = "Light: Torch (10). "
                    Case 10
                        m_Hero.Sight = 20
                        strMessage = "Light: Daylight (20). "
                End Select
            Case "%"
                ' ZombiePriority toggles between 1 and 99, and at 99 MainLoop skips the hero's
                ' despair check; other values are left unchanged.
                Select Case m_Hero.ZombiePriority
                    Case 1
                        m_Hero.ZombiePriority = 99
                        strMessage = "Zombies are ignoring you. "
                    Case 99
                        m_Hero.ZombiePriority = 1
                        strMessage = "Zombies can see you. "
                End Select
            Case Else
                'do nothing
                bolValid = False
                strMessage = ""

        End Select

        Return strMessage

    End Function

    ''' <summary>
    ''' Each pass from the label to the GoTo is one turn, and the only way out is the Exit Sub taken
    ''' when the hero is dead.
    ''' </summary>
    Private Sub MainLoop()
        Dim bolValid As Boolean
        Dim strMessage As String = ""
        Dim strAction As String
        ' Starts at "5" and is replaced only by the "w" command, which stores the chosen digit
        ' here through ProcessKeyStroke's ByRef argument.
        Dim strAutoWalkDirection As String = "5"

        Dim GameOver As Boolean
        LogHandler.WriteToLog("* Entering main game loop...")
        LogHandler.WriteToLog("+++")

SkipToNextTurn:

        ' Each turn assumes the action costs time; ProcessKeyStroke clears bolValid for free
        ' actions.
        bolValid = True

        'get keypress/action

        'Auto Walk handler
        If m_Hero.AutoWalk Then
            ' While auto-walking no key is read; the stored direction is turned into an action by
            ' EvaluateDirection.
            strAction = EvaluateDirection(CInt(strAutoWalkDirection))
        ElseIf m_Hero.Sleeping Then
            ' This "5" is never processed, because a sleeping hero bypasses ProcessKeyStroke below
            ' and only advances the turn counter and counts his sleep down.
            strAction = "5"
        Else
            'regular
            Dim keyinfo As ConsoleKeyInfo
            ' Keys are read without echo; keys with no character, such as arrows, report Chr(0) as
            ' KeyChar, so their ConsoleKey name is used instead.
            keyinfo = Console.ReadKey(True)
            If keyinfo.KeyChar = Chr(0) Then
                strAction = keyinfo.Key.ToString
            Else
                strAction = keyinfo.KeyChar.ToString
            End If

        End If


        '==============================
        Debug.WriteLine("Sorting Characters/Monsters by initiative")
        ' The hero and every monster in m_arrMonster are sorted with AvatarSorter into a fresh
        ' list each turn.
        Dim initiativelist As New List(Of Avatar)
        initiativelist.Add(m_Hero)
        For Each monster As Hero In m_arrMonster
            initiativelist.Add(monster)
        Next
        initiativelist.Sort(New AvatarSorter())
        '==========================================

        m_Hero.ListenBonus = 0

        'do action, if action takes a turn return true
        If Not m_Hero.Sleeping Then
            ' The previous turn's message is passed in, and the returned one replaces it.
            strMessage = ProcessKeyStroke(strAction, strMessage, strAutoWalkDirection, bolValid, GameOver)
        Else
            strMessage = ""
            DoTurnCounter()
            ' SleepDuration is counted down as a Short (1S) one turn at a time, and the hero wakes
            ' on the turn it reaches 0.
            m_Hero.SleepDuration -= 1S
            If m_Hero.SleepDuration = 0 Then
                ' Colours 0, 0 are ConsoleColor.Black for both foreground and background, so this
                ' blanks the Sleeping label at 61,22.
                WriteAt(61, 22, "Sleeping", 0, 0, False)
                strMessage = "You wake up. "
                m_Hero.Sleeping = False
            End If
        End If

        ' Only a turn that took time runs encounters or monsters, redraws and status checks; a
        ' free action just shows its message.
        If bolValid Then
            If m_Hero.Overland Then
                ' On the overland map, towns included, the turn only checks for an encounter; item
                ' rot, despair cleanup and monster moves happen only off it.
                strMessage = CheckForOverlandEncounter(strMessage)
            Else
                DoItemRot()
                DoDespairCleanUp()

                'Call Monster Action
                strMessage = MonsterAction(strMessage)

            End If

            ' Or does not short-circuit, but comparing Nothing with "" is True in VB rather than
            ' an error, so a Nothing message becomes an empty string.
            If strMessage Is Nothing Or strMessage = "" Then
                strMessage = ""
            Else
                Debug.WriteLine("strmessage = " & strMessage)
            End If

            If Not m_Hero.Dead Then
                ' The redraw takes the first matching view: town, then zoomed terrain, then the
                ' overland map, then the dungeon, which also redraws monsters.
                If m_Hero.InTown Then
                    TownLOS(CType(m_Hero.Town, Towns.Town))

                ElseIf m_Hero.TerrainZoom Then
                    'redraw map
                    TerrainLOS(CType(m_OverlandMap(m_Hero.OverX, m_Hero.OverY).TerrainType, OutsideMap.TerrainType))


                ElseIf m_Hero.Overland Then
                    'redraw map
                    HeroLOS()

                Else

                    HeroLOS()
                    RefreshMonstersOnMap()

                End If

                'Any selfcare or constitution handling should come before
                'these functions so that any messages are displayed last.
                strMessage = CheckForPoison(strMessage)
                strMessage = CheckForConfusion(strMessage)
                ' Infection and despair add to the message instead of replacing it; a hero with
                ' ZombiePriority 99 skips the despair check.
                strMessage &= InfectionProgression(m_Hero)
                If m_Hero.ZombiePriority <> 99 Then
                    strMessage &= DoDespairCheck(m_Hero)
                End If
            End If

            MessageHandler(strMessage, 0, ConsoleColor.White)

            'This function checks if the hero is dead
            If m_Hero.Dead Then
                Debug.WriteLine("Hero is dead.")
                ' More is called two columns right of the cursor after the final message, before
                ' the loop exits to Main.
                More(Console.CursorLeft + 2, Console.CursorTop)
                GameOver = True
                Exit Sub
            Else
                ' Healing and level-up checks run only on turns that took time and left the hero
                ' alive.
                HeroHealing()
                HeroLevelUpCheck()
            End If

        ElseIf strMessage.Length > 0 Then
            'display error messages if any
            'But don't go to enemy turn
            MessageHandler(strMessage, 0, ConsoleColor.White)
        End If


        GoTo SkipToNextTurn


    End Sub

    ''' <summary>
    ''' Chooses a building type and generates its ground floor into m_arrLevel. The D100 roll picks
    ''' Barracks only when it exceeds 100, otherwise SmallWarehouse, and a command line of exactly
    ''' "-droom" overrides this with building value 99. Sizes: value 99 and SmallWarehouse use 100
    ''' by 50, Barracks 69 by 28.
    ''' </summary>
    Friend Function BuildIt() As Boolean
        Dim sbString As New System.Text.StringBuilder
        Dim intScore As Integer
        Dim building As Building
        Dim level As ArchGen1

        intScore = Dice.D100
        If intScore > 100 Then
            building = Building.Barracks
        Else
            building = Building.SmallWarehouse
        End If

        If Command() = "-droom" Then
            building = CType(99, Building)
        End If

        Console.Clear()
        WriteAt(1, 1, "The zombies are building...", ConsoleColor.Yellow, ConsoleColor.Black, False)

        LogHandler.WriteToLog("* Generating building floor...")
        Select Case building
            Case CType(99, Building)
                level = New ArchGen1(100, 50) 'huge
            Case Building.Barracks
                level = New ArchGen1(69, 28)
            Case Building.SmallWarehouse
                level = New ArchGen1(100, 50)
            Case Else

        End Select

        'pass the first floor of the building to build
        m_arrLevel = CType(level.Build(building, Floor.GroundFloor), GridCell(,,))

        ' Returns True once the floor is stored in m_arrLevel.
        BuildIt = True
        level = Nothing

    End Function
    ''' <summary>
    ''' Scans the hero's current level and records the up and down stair positions in m_stairsUp and
    ''' m_stairsDn. The loops stop at GetLength - 2, so the last column and row are skipped: a 100
    ''' by 50 level is scanned for x 0 to 98 and y 0 to 48. A repeated stair type keeps the last one
    ''' found in row order, and a missing one leaves the old coordinates. The screen is cleared as a
    ''' side effect.
    ''' </summary>
    Friend Sub FindStairs()

        Dim intZ As Integer
        Dim intColumns, tmpX, tmpY As Integer

        intZ = m_Hero.LocZ

        Console.Clear()
        Console.CursorVisible = False

        intColumns = m_arrLevel.GetLength(0) - 2
        Dim intRows As Integer = m_arrLevel.GetLength(1) - 2

        For tmpY = 0 To intRows
            For tmpX = 0 To intColumns
                Select Case m_arrLevel(tmpX, tmpY, intZ).FloorType
                    Case Floor.StairsUp
                        m_stairsUp.x = tmpX
                        m_stairsUp.y = tmpY
                    Case Floor.StairsDown
                        m_stairsDn.x = tmpX
                        m_stairsDn.y = tmpY

                End Select
            Next
        Next

    End Sub
    ''' <summary>
    ''' Clears the screen and redraws each cell of the current level that was seen before but is not
    ''' in line of sight now, within the same bounds as FindStairs; cells in sight are left to the
    ''' line-of-sight routines.
    ''' </summary>
    Friend Sub ReDrawMap()
        Dim intZ As Integer
        Dim intColumns, intRows, tmpX, tmpY As Integer

        intZ = m_Hero.LocZ

        Console.Clear()
        Console.CursorVisible = False

        intColumns = m_arrLevel.GetLength(0) - 2
        intRows = m_arrLevel.GetLength(1) - 2

        For tmpY = 0 To intRows
            For tmpX = 0 To intColumns
                If m_arrLevel(tmpX, tmpY, intZ).Observed And Not m_arrLevel(tmpX, tmpY, intZ).InLoS Then
                    InsideMap.FixFloor(tmpX, tmpY, intZ, True)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Overland turns count 10 and all others 1, so an overland move advances TurnCount ten times
    ''' as far as a dungeon move; show also prints the new count at column 68, row 12.
    ''' </summary>
    Friend Sub DoTurnCounter(Optional ByVal show As Boolean = False)
        If m_Hero.Overland Then
            m_Hero.TurnCount += 10
        Else
            m_Hero.TurnCount += 1
        End If

        If show Then
            WriteAt(68, 12, CStr(m_Hero.TurnCount), ConsoleColor.White, ConsoleColor.Black, False)
        End If

    End Sub

    ''' <summary>
    ''' Builds the message for what lies under the hero, checked in order: town map, overland
    ''' terrain, then the dungeon cell. Town and overland messages carry no trailing space, dungeon
    ''' ones do.
    ''' </summary>
    Friend Function WalkoverMsg() As String

        Dim intCell As Integer
        Dim strMessage As String = ""
        Dim schar As String


        If m_Hero.InTown Then
            ' The town map is indexed by position and by the hero's Town, and only cell type 4 has
            ' a message.
            intCell = Towns.m_TownMap(m_Hero.LocX, m_Hero.LocY, m_Hero.Town).CellType

            If intCell = 4 Then
                strMessage = "You pass beneath a beautiful tree."
            End If

        ElseIf m_Hero.Overland Then

            Select Case m_OverlandMap(m_Hero.OverX, m_Hero.OverY).TerrainType
                Case OutsideMap.TerrainType.Road
                    strMessage = "A road."
                Case OutsideMap.TerrainType.Plain
                    strMessage = "The plains."
                Case OutsideMap.TerrainType.Forest
                    strMessage = "A dark forest."
                Case OutsideMap.TerrainType.Hills
                    strMessage = "A hilly region."

                Case OutsideMap.TerrainType.Cursed

                    ' Cursed and Town terrain describe only the listed overland coordinates; any
                    ' other position of those types leaves the message empty.
                    If m_Hero.OverX = 29 And m_Hero.OverY = 14 Then strMessage = "A dark and forbidding passage into the mountains."

                    If m_Hero.OverX = 21 And m_Hero.OverY = 11 Then strMessage = "An ancient temple."
                    If m_Hero.OverX = 5 And m_Hero.OverY = 10 Then strMessage = "A dark and mysterious looking cave entrance."
                    If m_Hero.OverX = 49 And m_Hero.OverY = 10 Then strMessage = "A smoking fissure in the side of the mountain."
                    If m_Hero.OverX = 41 And m_Hero.OverY = 8 Then strMessage = "Overgrown ruins."
                    If m_Hero.OverX = 11 And m_Hero.OverY = 5 Then strMessage = "A partially flooded tunnel."

                Case OutsideMap.TerrainType.Town

                    If m_Hero.OverX = 8 And m_Hero.OverY = 14 Then strMessage = Chr(34) & "Fincastle" & Chr(34) & ", a small town."
                    If m_Hero.OverX = 58 And m_Hero.OverY = 14 Then strMessage = Chr(34) & "Stonegate" & Chr(34) & ", a remote settlement."

                    If m_Hero.OverX = 25 And m_Hero.OverY = 6 Then strMessage = Chr(34) & "Lakeside" & Chr(34) & ", a fishing community."
                    If m_Hero.OverX = 49 And m_Hero.OverY = 6 Then strMessage = Chr(34) & "Sawtooth" & Chr(34) & ", a small town."

                    If m_Hero.OverX = 17 And m_Hero.OverY = 3 Then strMessage = "An abandoned village."

                Case OutsideMap.TerrainType.Volcano
                    strMessage = "The volcano."

                Case Else 'other dungeons?
                    strMessage = ""
            End Select

        Else
            'dungeon level
            Select Case m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).FloorType
                Case Floor.StairsUp
                    strMessage = "There are stairs leading up here. "
                Case Floor.StairsDown
                    strMessage = "There are stairs leading down here. "
                Case Floor.Dirt, Floor.Mould, Floor.Stone

                    strMessage = ""

                    ' Zero items leaves the message empty; a single item is named only when the
                    ' cell is lit above Dark.
                    Select Case m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).itemcount
                        Case 1
                            If m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).Illumination > IlluminationStrength.Dark Then
                                ' A walkover text ending in "s" is treated as plural: "boots"
                                ' gives "There are boots here. ".
                                If Right(CStr(m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(0).walkover), 1) = "s" Then
                                    strMessage = CStr("There are " & m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(0).walkover & " here. ")

                                Else
                                    strMessage = "There is a"

                                    schar = Left(CStr(m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(0).walkover), 1).ToLower
                                    ' The article follows the first letter: "apple" gives "There
                                    ' is an apple here. ", "sword" gives "There is a sword here.
                                    ' ".
                                    Select Case schar
                                        Case "a", "e", "i", "o", "u"
                                            strMessage &= "n "
                                        Case Else
                                            strMessage &= " "

                                    End Select


                                    strMessage = CStr(strMessage & (m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(0).walkover & " here. "))
                                End If
                            Else
                                strMessage = "There is something on the floor here. "
                            End If

                        Case Is > 1
                            strMessage = "There are several items here. "
                    End Select

                Case Else
                    strMessage = ""
            End Select
        End If

        Return strMessage
    End Function

End Module

''' <summary>
''' The full-screen pages: the title, and the screens at the end of a game.
''' </summary>
Module m_Screens

    ''' <summary>
    ''' The high-score file, beside the exe as log.txt is. One line per entry: score, name and how
    ''' the game ended, split by tabs.
    ''' </summary>
    Friend HighScoreFilePath As String = ApplicationPath & "\highscores.txt"

    Friend Sub ZD_TitleScreen()
        Console.Clear()
        WriteAt(0, 20, m_gameName, ConsoleColor.Red, 0, True)
        WriteAt(0, 22, "Version " & m_version.ToString, ConsoleColor.Gray, 0, True)
        PressAKey()
    End Sub

    ''' <summary>
    ''' The whole current floor, every cell, with the first item on a cell and the living
    ''' creatures over it, until a key.
    ''' </summary>
    Friend Sub ShowFullMapScreen()
        Dim intZ As Integer = m_Hero.LocZ

        Console.Clear()
        For x As Integer = 0 To m_arrLevel.GetLength(0) - 1
            For y As Integer = 0 To m_arrLevel.GetLength(1) - 1
                InsideMap.FixFloor(x, y, intZ, False)
                If m_arrLevel(x, y, intZ).itemcount > 0 Then
                    WriteAt(x, y, m_arrLevel(x, y, intZ).items(0).Symbol, m_arrLevel(x, y, intZ).items(0).Color)
                End If
            Next
        Next
        For Each monster As Hero In m_arrMonster
            If Not monster.Dead Then WriteAt(monster.LocX, monster.LocY, monster.Character, monster.Color)
        Next
        WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color)
        WriteAt(1, 0, "The whole floor.", ConsoleColor.White)
        PressAKey()
    End Sub

    ''' <summary>
    ''' The last messages kept in m_qMessage, oldest first, until a key.
    ''' </summary>
    Friend Sub ShowMessageBuffer()
        Dim intRow As Integer = 2

        Console.Clear()
        WriteAt(1, 0, "Last messages:", ConsoleColor.Yellow)
        For Each strMessage As String In m_qMessage
            WriteAt(1, intRow, strMessage, ConsoleColor.White)
            ' A message longer than the row wraps, so the next one starts below where it ended.
            intRow = Console.CursorTop + 1
        Next
        PressAKey()
    End Sub

    ''' <summary>
    ''' Adds this game (its score is the hero's XP) to the high-score file and shows the best ten,
    ''' until a key. No file, or one that cannot be read, starts a new board.
    ''' </summary>
    Friend Sub HighScoreScreen()
        Dim lstScores As New List(Of String())

        Try
            If IO.File.Exists(HighScoreFilePath) Then
                For Each strLine As String In IO.File.ReadAllLines(HighScoreFilePath)
                    Dim strFields() As String = strLine.Split(vbTab)
                    lstScores.Add(New String() {CInt(strFields(0)).ToString, strFields(1), strFields(2)})
                Next
            End If
        Catch ex As Exception
            lstScores.Clear()
        End Try

        ' The new entry goes last and the sort keeps order among equals, so an equal score already
        ' on the board stays above it. A name or cause never set is written as empty.
        lstScores.Add(New String() {m_Hero.XP.ToString, m_Hero.Name & "", m_Hero.KilledBy & ""})
        lstScores = lstScores.OrderByDescending(Function(s) CInt(s(0))).Take(10).ToList
        IO.File.WriteAllLines(HighScoreFilePath, lstScores.Select(Function(s) String.Join(vbTab, s)).ToArray)

        Console.Clear()
        WriteAt(0, 2, "High scores", ConsoleColor.Red, 0, True)
        For i As Integer = 0 To lstScores.Count - 1
            WriteAt(30, 5 + i * 2, (i + 1).ToString.PadLeft(2) & ". " & lstScores(i)(0).PadLeft(7) & "  " & lstScores(i)(1).PadRight(20) & " " & lstScores(i)(2), ConsoleColor.White)
        Next
        PressAKey()
    End Sub

    ''' <summary>
    ''' Name, class, level, turns, kills and what killed the hero, until a key.
    ''' </summary>
    Friend Sub DeathScreen()
        Console.Clear()
        WriteAt(0, 10, "You have died.", ConsoleColor.Red, 0, True)
        WriteAt(40, 14, "Name:      " & m_Hero.Name, ConsoleColor.White)
        WriteAt(40, 15, "Class:     " & GetClass(m_Hero.HeroClass), ConsoleColor.White)
        WriteAt(40, 16, "Level:     " & m_Hero.TotalLevels, ConsoleColor.White)
        WriteAt(40, 17, "Turns:     " & m_Hero.TurnCount, ConsoleColor.White)
        WriteAt(40, 18, "Kills:     " & m_Hero.TotalKills, ConsoleColor.White)
        WriteAt(40, 19, "Killed by: " & m_Hero.KilledBy, ConsoleColor.White)
        PressAKey()
    End Sub

    ''' <summary>
    ''' Q: quit, which ends the game as a death by "quitting" (True), or restart, a new game
    ''' entered as from the main menu's New game (False).
    ''' </summary>
    Friend Function kbQuit() As Boolean
        If RestartOrQuit() Then
            m_MainMenu.NewGame()
            m_arrMonster.Clear()
            m_Hero.Overland = True
            DoStairs(2)
            Return False
        End If

        QuitGame()
        Return True
    End Function

    ''' <summary>
    ''' Ends the game the only way MainLoop ends, as a death: the hero is killed by quitting.
    ''' </summary>
    Friend Sub QuitGame()
        m_Hero.Dead = True
        m_Hero.KilledBy = "quitting"
    End Sub

End Module

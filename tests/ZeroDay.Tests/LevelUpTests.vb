''' <summary>
''' The level-up, as MainLoop calls it after each valid turn. Its More prompt waits for Space,
''' which a test host with no terminal can never give, so the game is played in a tmux terminal
''' of 120 x 52 and its screen is read, as a player would.
''' </summary>
Public Class LevelUpTests

    Private ReadOnly strSession As String = "zerodaytest" & Process.GetCurrentProcess.Id

    Private Function Tmux(ByVal ParamArray strArgs() As String) As String
        Dim psiTmux As New ProcessStartInfo("tmux", String.Join(" ", strArgs)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using prcTmux As Process = Process.Start(psiTmux)
            Dim strOut As String = prcTmux.StandardOutput.ReadToEnd()
            prcTmux.WaitForExit()
            Return strOut
        End Using
    End Function

    ''' <summary>
    ''' Presses a key (a tmux key name, or a character when bolLiteral) and returns the screen
    ''' once it shows strText.
    ''' </summary>
    Private Function Press(ByVal strKey As String, ByVal strText As String, Optional ByVal bolLiteral As Boolean = False) As String
        If strKey <> "" Then Tmux("send-keys -t", strSession, If(bolLiteral, "-l", ""), """" & strKey & """")
        Dim strScreen As String = ""
        For intTry As Integer = 1 To 300
            strScreen = Tmux("capture-pane -p -t", strSession)
            If strScreen.Contains(strText) Then Return strScreen
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("No """ & strText & """ on the screen:" & vbLf & strScreen)
    End Function

    ''' <summary>
    ''' The number that follows strLabel (a pattern) in the stats panel.
    ''' </summary>
    Private Function Panel(ByVal strScreen As String, ByVal strLabel As String) As Integer
        Return CInt(Regex.Match(strScreen, strLabel & "([-+]?\d+)").Groups(1).Value)
    End Function

    <Fact>
    Public Sub XPThatReachesTheNextLevelRaisesItWithHPAndAttackBonus()
        ' One XP short of level 2 leaves the hero as he is, with no More to answer.
        StartGame()
        m_Hero.XP = LevelLookup(2) - 1
        Dim intHP As Integer = m_Hero.HP
        HeroLevelUpCheck()
        Assert.Equal({1, intHP}, {m_Hero.TotalLevels, m_Hero.HP})

        Tmux("new-session -d -s", strSession, "-x 120 -y 52 -c", """" & AppDomain.CurrentDomain.BaseDirectory & """", """MONO_IOMAP=all mono ZeroDay.exe""")
        Try
            Press("", "Zero Day")
            Press("Enter", "n) New game")
            Press("n", "Level: 1")
            Dim strScreen As String = Press("%", "Zombies are ignoring you.", True)
            Dim intMaxHP As Integer = Panel(strScreen, "HP: -?\d+/")
            Assert.Equal(0, Panel(strScreen, "Atk Bonus: "))

            ' The debug key '^' gives 500 XP a turn; level 2 is at 1000, 3 at 3000 and 4 at 6000.
            Press("^", "XP: 500", True)
            Press("^", "You went up a level.", True)
            Press("Space", "Level: 2")
            For Each intXP As Integer In {1500, 2000, 2500}
                Press("^", "XP: " & intXP, True)
            Next
            Press("^", "You went up a level.", True)
            Press("Space", "Level: 3")
            For Each intXP As Integer In {3500, 4000, 4500, 5000, 5500}
                Press("^", "XP: " & intXP, True)
            Next
            Press("^", "You went up a level.", True)
            Press("Space", "You may increase a stat by 1 point.")
            Press("Space", "Please select 1-6")
            strScreen = Press("1", "Str: 9")

            ' Each level adds d10 less one for Constitution 8, so three of them raise the maximum.
            Assert.True(Panel(strScreen, "HP: -?\d+/") > intMaxHP, strScreen)
            Assert.Equal(3 - 1, Panel(strScreen, "Atk Bonus: "))
        Finally
            Tmux("kill-session -t", strSession)
        End Try
    End Sub

End Class

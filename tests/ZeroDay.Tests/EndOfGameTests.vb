''' <summary>
''' The end of a game: quitting, and the high-score board.
''' </summary>
Public Class EndOfGameTests

    <Fact>
    Public Sub TheScoreboardKeepsTheBestTenInOrderAcrossGames()
        Dim strPath As String = m_Screens.HighScoreFilePath
        Try
            m_Screens.HighScoreFilePath = IO.Path.GetTempFileName()
            IO.File.Delete(m_Screens.HighScoreFilePath)
            For Each intXP As Integer In {300, 100, 1200, 500, 900, 200, 1100, 700, 400, 1000, 600, 800}
                m_MainMenu.NewGame()
                m_Hero.Name = "Ann"
                m_Hero.XP = intXP
                m_Hero.KilledBy = "zombie"
                m_Screens.HighScoreScreen()
            Next
            Dim strLines() As String = IO.File.ReadAllLines(m_Screens.HighScoreFilePath)
            Assert.Equal({1200, 1100, 1000, 900, 800, 700, 600, 500, 400, 300}, strLines.Select(Function(s) CInt(s.Split(vbTab)(0))).ToArray)
            Assert.Equal("1200" & vbTab & "Ann" & vbTab & "zombie", strLines(0))

            ' A board that cannot be read is started anew.
            IO.File.WriteAllText(m_Screens.HighScoreFilePath, "not a board")
            m_Screens.HighScoreScreen()
            Assert.Equal({"800" & vbTab & "Ann" & vbTab & "zombie"}, IO.File.ReadAllLines(m_Screens.HighScoreFilePath))
            IO.File.Delete(m_Screens.HighScoreFilePath)
        Finally
            m_Screens.HighScoreFilePath = strPath
        End Try
    End Sub

    <Fact>
    Public Sub QuittingEndsTheGameAsADeath()
        ' kbQuit asks RestartOrQuit, whose key cannot be given in a test; QuitGame is its quit.
        StartGame()
        m_Screens.QuitGame()
        Assert.True(m_Hero.Dead)
        Assert.Equal("quitting", m_Hero.KilledBy)
    End Sub

End Class

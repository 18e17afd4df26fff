''' <summary>
''' The full-screen pages: the title, and the screens at the end of a game.
''' </summary>
Module m_Screens

    Friend Sub ZD_TitleScreen()
        Console.Clear()
        WriteAt(0, 20, m_gameName, ConsoleColor.Red, 0, True)
        WriteAt(0, 22, "Version " & m_version.ToString, ConsoleColor.Gray, 0, True)
        PressAKey()
    End Sub

    Friend Sub ShowFullMapScreen()
        Throw New NotImplementedException("issue 8: Quitting and the end of a game")
    End Sub

    Friend Sub ShowMessageBuffer()
        Throw New NotImplementedException("issue 8: Quitting and the end of a game")
    End Sub

    Friend Sub HighScoreScreen()
        Throw New NotImplementedException("issue 8: Quitting and the end of a game")
    End Sub

    Friend Sub DeathScreen()
        Throw New NotImplementedException("issue 8: Quitting and the end of a game")
    End Sub

    Friend Function kbQuit() As Boolean
        Throw New NotImplementedException("issue 8: Quitting and the end of a game")
    End Function

End Module

Module m_MainMenu

    ''' <summary>
    ''' New game makes the hero, a Cop, the only class there is. Quit ends the program.
    ''' </summary>
    Friend Sub MainMenu()
        Console.Clear()
        WriteAt(0, 18, m_gameName, ConsoleColor.Red, 0, True)
        WriteAt(0, 21, "n) New game", ConsoleColor.White, 0, True)
        WriteAt(0, 22, "q) Quit    ", ConsoleColor.White, 0, True)

        Do
            Select Case Console.ReadKey(True).KeyChar.ToString
                Case "n", "N", vbCr, vbLf
                    NewGame()
                    Exit Do
                Case "q", "Q"
                    LogHandler.WriteToLog("Program exited from the main menu.")
                    End
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' A new Cop, standing in Fincastle on the overland map, where his first building is.
    ''' </summary>
    Friend Sub NewGame()
        m_Hero = New Classes.Cop
        m_Hero.OverX = 8
        m_Hero.OverY = 14
    End Sub

End Module

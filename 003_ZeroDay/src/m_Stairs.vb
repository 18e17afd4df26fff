Imports Arch

''' <summary>
''' Stairs and the overland: going between floors, leaving and entering buildings.
''' </summary>
Module m_Stairs

    Friend Function kbDown() As String
        Throw New NotImplementedException("issue 7: Stairs and the overland")
    End Function

    Friend Function kbUp() As String
        Throw New NotImplementedException("issue 7: Stairs and the overland")
    End Function

    Friend Function CheckForOverlandEncounter(ByVal strMessage As String) As String
        Throw New NotImplementedException("issue 7: Stairs and the overland")
    End Function

    ''' <summary>
    ''' Direction 2 goes down: from the overland into a new building, whose first floor is built
    ''' and peopled, with the hero on its stairs up.
    ''' </summary>
    Friend Sub DoStairs(ByVal direction As Integer)
        If direction = 2 And m_Hero.Overland Then
            NewFloor()
            m_Hero.LocX = m_stairsUp.x
            m_Hero.LocY = m_stairsUp.y
            m_Hero.LocZ = 0
            m_Hero.Overland = False
            m_Hero.CurrentLevel = 0
            RedrawDisplay()
        Else
            Throw New NotImplementedException("issue 7: Stairs and the overland")
        End If
    End Sub

End Module

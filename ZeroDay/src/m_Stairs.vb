Imports Arch

''' <summary>
''' Stairs and the overland: going between floors, leaving and entering buildings.
''' </summary>
Module m_Stairs

    ''' <summary>
    ''' '>' goes down a stairs down, or on the overland into a building.
    ''' </summary>
    Friend Function kbDown() As String
        If m_Hero.Overland Then
            DoStairs(2)
            Return "You enter a building. "
        ElseIf m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).FloorType = Floor.StairsDown Then
            DoStairs(2)
            Return "You go down the stairs. "
        End If
        Return "There are no stairs leading down here. "
    End Function

    ''' <summary>
    ''' '<' goes up a stairs up; on the floor he came in on, it leaves the building.
    ''' </summary>
    Friend Function kbUp() As String
        If Not m_Hero.Overland AndAlso m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).FloorType = Floor.StairsUp Then
            DoStairs(8)
            If m_Hero.Overland Then Return "You leave the building. "
            Return "You go up the stairs. "
        End If
        Return "There are no stairs leading up here. "
    End Function

    ''' <summary>
    ''' Each overland turn the dead come on a D100 roll of 3 or less, and the hero is driven into
    ''' the nearest building.
    ''' </summary>
    Friend Function CheckForOverlandEncounter(ByVal strMessage As String) As String
        If Dice.D100 <= 3 Then
            DoStairs(2)
            strMessage = "The dead are coming! You flee into the nearest building. "
        End If
        Return strMessage
    End Function

    ''' <summary>
    ''' Direction 2 goes down: from the overland into a new building, whose first floor is built
    ''' and peopled, with the hero on its stairs up; inside, to a new floor one level deeper, with
    ''' the hero on its stairs up. Direction 8 goes up: from the floor he came in on out onto the
    ''' overland; from a deeper floor to a new floor one level up, with the hero on its stairs
    ''' down, or on its stairs up where it has none.
    ''' </summary>
    Friend Sub DoStairs(ByVal direction As Integer)
        If direction = 2 Then
            NewFloor()
            m_Hero.LocX = m_stairsUp.x
            m_Hero.LocY = m_stairsUp.y
            If m_Hero.Overland Then
                m_Hero.LocZ = 0
                m_Hero.Overland = False
                m_Hero.CurrentLevel = 0
            Else
                m_Hero.CurrentLevel += 1
                m_Hero.DeepestLevel = Math.Max(m_Hero.DeepestLevel, m_Hero.CurrentLevel)
                m_Hero.TurnCountAtDungeonLevelChange = m_Hero.TurnCount
            End If
            RedrawDisplay()
        ElseIf m_Hero.CurrentLevel = 0 Then
            m_Hero.Overland = True
            RedrawDisplay()
        Else
            NewFloor()
            ' FindStairs leaves m_stairsDn at 0,0 on a floor with no stairs down.
            If m_arrLevel(m_stairsDn.x, m_stairsDn.y, 0).FloorType = Floor.StairsDown Then
                m_Hero.LocX = m_stairsDn.x
                m_Hero.LocY = m_stairsDn.y
            Else
                m_Hero.LocX = m_stairsUp.x
                m_Hero.LocY = m_stairsUp.y
            End If
            m_Hero.CurrentLevel -= 1
            RedrawDisplay()
        End If
    End Sub

End Module

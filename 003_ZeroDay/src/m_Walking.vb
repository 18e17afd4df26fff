Imports Arch

''' <summary>
''' The hero's walking and door commands, and the traps he steps on.
''' </summary>
Module m_Walking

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

        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

    Friend Function EvaluateDirection(ByVal direction As Integer) As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

    Friend Function kbOpen() As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

    Friend Function kbClose() As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

    Friend Function kbKick() As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

    Friend Function kbSearch() As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

End Module

Module MonsterMovement

    Friend Function BashDoor(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As String
        Throw New NotImplementedException("issue 4: Walking, auto-walk, doors, kicking, traps and searching")
    End Function

End Module

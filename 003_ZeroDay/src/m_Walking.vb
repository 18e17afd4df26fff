Imports Arch

''' <summary>
''' The hero's walking and door commands, and the traps he steps on.
''' </summary>
Module m_Walking

    Friend Function kbDirection(ByVal strCommand As String, ByRef strMessage As String) As Boolean
        If m_Hero.Overland Then
            Throw New NotImplementedException("issue 7: Stairs and the overland")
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

''' <summary>
''' The world's turn: what the creatures do, and what is left when they die.
''' </summary>
Module m_MonsterAction

    Friend Function MonsterAction(ByVal strMessage As String) As String
        Throw New NotImplementedException("issue 6: The world's turn")
    End Function

    Friend Sub RefreshMonstersOnMap()
        Throw New NotImplementedException("issue 6: The world's turn")
    End Sub

    Friend Function PlaceCorpse(ByVal Victim As Hero) As m_Items.Item
        Throw New NotImplementedException("issue 6: The world's turn")
    End Function

    Friend Sub Slay(ByVal Character As Hero)
        Throw New NotImplementedException("issue 6: The world's turn")
    End Sub

End Module

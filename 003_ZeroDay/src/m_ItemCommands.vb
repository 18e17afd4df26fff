''' <summary>
''' The hero's item commands and the information screens.
''' </summary>
Module m_ItemCommands

    Friend Function kbGet(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As String
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Function

    Friend Function kbDrop() As String
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Function

    Friend Function kbDrink() As String
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Function

    Friend Sub kbInventory()
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Sub

    Friend Sub HeroDisplay()
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Sub

    Friend Sub kbShowKeyBindings()
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Sub

    Friend Function kbChat() As String
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Function

    Friend Function kbSkills(ByRef bolValid As Boolean) As String
        Throw New NotImplementedException("issue 5: Items and the information screens")
    End Function

End Module

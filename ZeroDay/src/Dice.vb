' Dice helpers: Top3of4 sums the three highest of four given rolls, and each D function rolls one
' die of the named size from the shared RND.
Imports m_RandomTables
Module Dice
    ''' <summary>
    ''' Drops the first die, in check order, that is no higher than all the others and sums the
    ''' rest; one of the four tests always holds because some die is the lowest. Example: 3, 5, 3, 6
    ''' drops the first 3 and returns 14.
    ''' </summary>
    Friend Function Top3of4(ByVal intDie1 As Integer, ByVal intDie2 As Integer, ByVal intDie3 As Integer, ByVal intDie4 As Integer) As Integer
        If intDie1 <= intDie2 And intDie1 <= intDie3 And intDie1 <= intDie4 Then
            Return (intDie2 + intDie3 + intDie4)
        ElseIf intDie2 <= intDie1 And intDie2 <= intDie3 And intDie2 <= intDie4 Then
            Return (intDie1 + intDie3 + intDie4)
        ElseIf intDie3 <= intDie1 And intDie3 <= intDie2 And intDie3 <= intDie4 Then
            Return (intDie1 + intDie2 + intDie4)
        ElseIf intDie4 <= intDie1 And intDie4 <= intDie2 And intDie4 <= intDie3 Then
            Return (intDie1 + intDie2 + intDie3)
        End If
    End Function
#Region "Dice Rolling"
    ''' <summary>
    ''' DebuggerStepThrough keeps the debugger from stepping into these one-line rolls. Each takes
    ''' its result from the shared RND, whose upper bound is excluded, so each asks for one past its top face.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D100() As Integer
        Return RND.Next(1, 101)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D20() As Integer
        Return RND.Next(1, 21)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D12() As Integer
        Return RND.Next(1, 13)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D10() As Integer
        Return RND.Next(1, 11)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D8() As Integer
        Return RND.Next(1, 9)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D6() As Integer
        Return RND.Next(1, 7)
    End Function
    <System.Diagnostics.DebuggerStepThrough()> Friend Function D4() As Integer
        Return RND.Next(1, 5)
    End Function
#End Region
End Module

''' <summary>
''' The dice that to-hit, damage, traps and the overland rolls rest on.
''' </summary>
Public Class DiceTests

    <Fact>
    Public Sub EachDieRollsFromOneUpToItsTopFace()
        ' Each die is keyed by its top face, so the key is also the largest roll expected.
        Dim TheDice As New Dictionary(Of Integer, Func(Of Integer)) From {
            {4, AddressOf D4}, {6, AddressOf D6}, {8, AddressOf D8}, {10, AddressOf D10},
            {12, AddressOf D12}, {20, AddressOf D20}, {100, AddressOf D100}}
        For Each Die As KeyValuePair(Of Integer, Func(Of Integer)) In TheDice
            Dim Rolls As New List(Of Integer)
            For intRoll As Integer = 1 To 3000
                Rolls.Add(Die.Value.Invoke())
            Next
            ' After 3000 rolls even the d100 misses a face only with chance 0.99^3000, about
            ' e^-30, so both ends should appear.
            Assert.Equal(1, Rolls.Min)
            Assert.Equal(Die.Key, Rolls.Max)
        Next
    End Sub

End Class

''' <summary>
''' Start-up: the data files and the first building floor.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub ShippedDataLoadsWithNoErrorAndGivesTheMonsters()
        StartGame()
        ' NoErrors turns False once any load step has recorded an error.
        Assert.True(ErrorHandler.NoErrors)
        For Each race As String In {"zombie", "dog", "cat"}
            Assert.Equal(race, DataHandler.GetMonster(race).MonsterRace)
        Next
        Assert.Equal(1, DataHandler.GetMonster("zombie").AttackList.Count)
        ' The shipped map has a town at overland square (8, 14); the stored TerrainType is cast to
        ' the enum for the comparison.
        Assert.Equal(OutsideMap.TerrainType.Town, CType(m_OverlandMap(8, 14).TerrainType, OutsideMap.TerrainType))
    End Sub

    <Fact>
    Public Sub AMissingDataFileAddsItsError()
        ' DataPath is module-wide state, so it is saved here and restored in Finally; otherwise
        ' later tests would load from the missing folder.
        Dim strPath As String = DataPath
        Try
            DataPath = IO.Path.GetTempPath() & "\nowhere\"
            OutsideMap.InitializeOverland()
            Assert.False(ErrorHandler.NoErrors)
        Finally
            DataPath = strPath
            ' Clearing the recorded error keeps later tests that check NoErrors from failing.
            ErrorHandler.ClearErrors()
        End Try
    End Sub

    <Fact>
    Public Sub AFurnitureSetKnowsItsPiecesByItsOwnSymbolsAndAMissingOneIsAnError()
        StartGame()
        Dim strScript As String = IO.Path.GetTempFileName()
        Dim Chair As Furniture = DataHandler.GetFurnitureFromName("chair")
        ' The shared chair's Symbol is saved because compiling the set may change it, and Finally
        ' puts it back for the other tests.
        Dim strSymbol As String = Chair.Symbol
        Try
            ' The objects section maps letters to furniture names, and the set section is a 2 by 2
            ' grid in which '.' marks an empty cell.
            IO.File.WriteAllLines(strScript, {"objectname=corner", "start objects", "c=chair", "x=sofa", "end objects", "start set", "c.", ".c", "end set"})
            Dim fSet As FurnitureSet = New Interpreter().Compile_FurnitureSet(strScript)
            Assert.Equal("corner", fSet.Name)
            ' Assert.Same shows that the set holds the very Furniture object that DataHandler
            ' returns.
            Assert.Same(Chair, fSet.GetPieceFromArray(0, 0))
            Assert.Same(Chair, fSet.GetPieceFromArray(1, 1))
            ' Row "c." gives a chair at (0, 0) and an empty cell at (1, 0), so the first index is
            ' the column.
            Assert.Null(fSet.GetPieceFromArray(1, 0))
            ' Compiling records an error even though the set is still built.
            Assert.False(ErrorHandler.NoErrors)
        Finally
            Chair.Symbol = strSymbol
            ErrorHandler.ClearErrors()
            IO.File.Delete(strScript)
        End Try
    End Sub

    <Fact>
    Public Sub EnteringABuildingPutsTheHeroOnTheStairsUpOfAPeopledFloor()
        StartGame()
        Assert.False(m_Hero.Overland)
        Assert.Equal(0, m_Hero.CurrentLevel)
        Assert.Equal(CInt(Floor.StairsUp), m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType)
        ' A fresh floor holds exactly 32 monsters.
        Assert.Equal(32, m_arrMonster.Count)

        Dim intItems As Integer = 0
        Dim intFurniture As Integer = 0
        For x As Integer = 0 To m_arrLevel.GetLength(0) - 1
            For y As Integer = 0 To m_arrLevel.GetLength(1) - 1
                With m_arrLevel(x, y, 0)
                    ' -1 marks a square with no monster; any other value is an index into
                    ' m_arrMonster whose location must be this square, and the loop at 159 checks
                    ' the link in the other direction.
                    If .Monster <> -1 Then
                        Assert.Equal(x, m_arrMonster(.Monster).LocX)
                        Assert.Equal(y, m_arrMonster(.Monster).LocY)
                    End If
                    ' itemcount must match the size of the list, and a list that is Nothing counts
                    ' as zero.
                    Assert.Equal(.itemcount, If(.items Is Nothing, 0, .items.Count))
                    For Each itm As m_Items.Item In If(.items, New ArrayList)
                        If itm.IsFurniture Then intFurniture += 1 Else intItems += 1
                    Next
                End With
            Next
        Next
        For i As Integer = 0 To m_arrMonster.Count - 1
            Assert.Equal(i, m_arrLevel(m_arrMonster(i).LocX, m_arrMonster(i).LocY, 0).Monster)
        Next
        ' Furniture is counted apart, so only loose items are held to the per-level range.
        Assert.InRange(intItems, MINITEMSPERLEVEL, MAXITEMSPERLEVEL)
        Assert.True(intFurniture > 0)
    End Sub

End Class

''' <summary>
''' Stairs and the overland: '>' and '<', walking the overland, encounters.
''' </summary>
Public Class StairsTests

    <Fact>
    Public Sub UpOnTheEntryFloorLeavesTheBuildingAndDownEntersOneAgain()
        StartGame()
        ' StartGame leaves the hero on the stairs up of floor 0, so '<' here leads out to the
        ' overland, and '>' from the overland enters a building again, landing on its stairs up.
        kbUp()
        Assert.True(m_Hero.Overland)
        kbDown()
        Assert.False(m_Hero.Overland)
        Assert.Equal(0, m_Hero.CurrentLevel)
        Assert.Equal(CInt(Floor.StairsUp), m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType)
    End Sub

    <Fact>
    Public Sub DownAStairsDownBuildsADeeperFloorAndUpComesBack()
        StartGame()
        ' Turning the hero's own square into stairs down makes kbDown descend instead of answering
        ' that there are no stairs.
        m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType = Floor.StairsDown
        ' The old array is kept so the test can show that descending replaces m_arrLevel with a
        ' new array rather than changing the old one.
        Dim arrOld = m_arrLevel
        kbDown()
        Assert.NotSame(arrOld, m_arrLevel)
        Assert.Equal(1, m_Hero.CurrentLevel)
        Assert.Equal(1, m_Hero.DeepestLevel)
        Assert.Equal(CInt(Floor.StairsUp), m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType)
        kbUp()
        Assert.False(m_Hero.Overland)
        Assert.Equal(0, m_Hero.CurrentLevel)
        ' DeepestLevel keeps the greatest depth reached, so climbing back to 0 leaves it at 1.
        Assert.Equal(1, m_Hero.DeepestLevel)
        ' The hero may come back onto either kind of stair, so both are accepted.
        Assert.Contains(m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType, {CInt(Floor.StairsDown), CInt(Floor.StairsUp)})
    End Sub

    <Fact>
    Public Sub OffTheStairsDownAndUpChangeNothing()
        StartGame()
        Dim c As coord = GetFreeFloor()
        m_Hero.LocX = c.x : m_Hero.LocY = c.y
        Dim arrOld = m_arrLevel
        Assert.Equal("There are no stairs leading down here. ", kbDown())
        Assert.Equal("There are no stairs leading up here. ", kbUp())
        ' The same array, position, level and building show that a refused stair key changes no
        ' state.
        Assert.Same(arrOld, m_arrLevel)
        Assert.Equal(c.x, m_Hero.LocX)
        Assert.Equal(c.y, m_Hero.LocY)
        Assert.Equal(0, m_Hero.CurrentLevel)
        Assert.False(m_Hero.Overland)
    End Sub

    <Fact>
    Public Sub OverlandStepCountsTenTurnsAndTheEdgeStopsTheHero()
        StartGame()
        m_Hero.Overland = True
        ' The hero starts at the overland's corner (x 0, least y); key 7 steps opposite to key 3
        ' and so goes off the map. The refused step returns False and costs no turn.
        m_Hero.OverX = 0 : m_Hero.OverY = OverlandMap_minY
        Dim intTurns As Integer = m_Hero.TurnCount
        Dim strMessage As String = ""
        Assert.False(kbDirection("7", strMessage))
        Assert.Equal("You can go no further that way. ", strMessage)
        Assert.Equal(0, CInt(m_Hero.OverX))
        Assert.Equal(OverlandMap_minY, CInt(m_Hero.OverY))
        Assert.Equal(intTurns, m_Hero.TurnCount)
        ' Key 3 raises OverX from 0 to 1, and one overland step costs ten turns, so a TurnCount of
        ' 100 becomes 110.
        Assert.True(kbDirection("3", strMessage))
        Assert.Equal(1, CInt(m_Hero.OverX))
        Assert.Equal(WalkoverMsg(), strMessage)
        Assert.Equal(intTurns + 10, m_Hero.TurnCount)
    End Sub

    <Fact>
    Public Sub TheDeadSoonerOrLaterDriveTheHeroIntoABuilding()
        StartGame()
        m_Hero.Overland = True
        Dim strMessage As String = "The plains."
        ' Encounters are random, so up to 1000 checks are made, and every check that brings no
        ' encounter must return the message unchanged.
        For i As Integer = 1 To 1000
            strMessage = CheckForOverlandEncounter(strMessage)
            If Not m_Hero.Overland Then Exit For
            Assert.Equal("The plains.", strMessage)
        Next
        ' The test relies on 1000 checks being enough for an encounter, which takes the hero off
        ' the overland onto the stairs up of a floor.
        Assert.False(m_Hero.Overland)
        Assert.Equal(CInt(Floor.StairsUp), m_arrLevel(m_Hero.LocX, m_Hero.LocY, 0).FloorType)
        Assert.StartsWith("The dead", strMessage)
    End Sub

End Class

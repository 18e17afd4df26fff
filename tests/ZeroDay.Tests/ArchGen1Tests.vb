''' <summary>
''' The floor generator, called as BuildIt calls it.
''' </summary>
Public Class ArchGen1Tests

    Private Function BuildFloor() As GridCell(,,)
        Return CType(New ArchGen1(100, 50).Build(Building.SmallWarehouse, Floor.GroundFloor), GridCell(,,))
    End Function

    Private Function IsLine(ByVal level As GridCell(,,), ByVal y As Integer) As Boolean
        For x As Integer = 1 To 99
            If level(x, y, 0).FloorType <> SquareType.Wall And level(x, y, 0).FloorType <> SquareType.Door_Closed Then Return False
        Next
        Return True
    End Function

    Private Function DoorsIn(ByVal level As GridCell(,,), ByVal y As Integer) As List(Of Integer)
        Dim doors As New List(Of Integer)
        For x As Integer = 1 To 99
            If level(x, y, 0).FloorType = SquareType.Door_Closed Then doors.Add(x)
        Next
        Return doors
    End Function

    ''' <summary>
    ''' The upper wall row of the main corridor: two wall lines across the floor, four rows apart,
    ''' with one door each; -1 when there is none.
    ''' </summary>
    Private Function MainCorridorTop(ByVal level As GridCell(,,)) As Integer
        For y As Integer = 2 To 45
            If IsLine(level, y) And IsLine(level, y + 4) And DoorsIn(level, y).Count = 1 And DoorsIn(level, y + 4).Count = 1 Then Return y
        Next
        Return -1
    End Function

    <Fact>
    Public Sub BuildDigsALitWalledFloorWithStairsAndCorridors()
        Dim level As GridCell(,,) = BuildFloor()
        Dim stairsUp As Integer = 0
        Dim floors As Integer = 0

        For x As Integer = 1 To 99
            For y As Integer = 2 To 49
                If x = 1 Or x = 99 Or y = 2 Or y = 49 Then
                    Assert.Contains(level(x, y, 0).FloorType, {CInt(SquareType.Wall), CInt(SquareType.Door_Closed)})
                End If
                Assert.Equal(CInt(IlluminationStrength.Torch), level(x, y, 0).Illumination)
                Select Case level(x, y, 0).FloorType
                    Case Floor.StairsUp : stairsUp += 1
                    Case Floor.Dirt, Floor.Mould, Floor.Stone : floors += 1
                End Select
            Next
        Next
        Assert.Equal(1, stairsUp)
        Assert.True(floors > 4000)
        Assert.NotEqual(-1, MainCorridorTop(level))
    End Sub

    <Fact>
    Public Sub EachMainCorridorDoorLeadsIntoAChildCorridorEndingInADoor()
        ' A door within four rows of the border gets no room for a child corridor, so the floor
        ' looked at has its main corridor clear of the border, and its two doors far enough apart
        ' that the two child corridors do not meet.
        Dim level As GridCell(,,)
        Dim top As Integer
        Do
            level = BuildFloor()
            top = MainCorridorTop(level)
        Loop Until top >= 7 And top + 4 <= 44 AndAlso Math.Abs(DoorsIn(level, top)(0) - DoorsIn(level, top + 4)(0)) > 2

        ' Each child corridor runs across to the other wall: down from the upper one (South), up
        ' from the lower one (North).
        For Each wallY As Integer In {top, top + 4}
            Dim doorX As Integer = DoorsIn(level, wallY)(0)
            Dim stepY As Integer = If(wallY = top, 1, -1)
            Dim length As Integer = 0
            Do
                Assert.Equal(CInt(SquareType.Wall), level(doorX - 1, wallY + length * stepY, 0).FloorType)
                Assert.Equal(CInt(SquareType.Wall), level(doorX + 1, wallY + length * stepY, 0).FloorType)
                length += 1
            Loop Until level(doorX, wallY + length * stepY, 0).FloorType = SquareType.Door_Closed
            Assert.Equal(3, length)
        Next
    End Sub

    <Fact>
    Public Sub TrapsAreHiddenOnFloorCellsAtTheirRate()
        Dim level As GridCell(,,) = BuildFloor()
        Dim traps As Integer = 0

        For x As Integer = 0 To 100
            For y As Integer = 0 To 50
                If level(x, y, 0).TrapType <> 0 Then
                    traps += 1
                    Assert.InRange(level(x, y, 0).TrapType, 1, 8)
                    Assert.False(level(x, y, 0).TrapDiscovered)
                    Assert.Contains(level(x, y, 0).FloorType, {CInt(Floor.Dirt), CInt(Floor.Mould), CInt(Floor.Stone)})
                End If
            Next
        Next
        ' Two per thousand of the 4,000 and more floor cells.
        Assert.InRange(traps, 8, 9)
    End Sub

End Class

Imports DBuild

Public Enum Quadrant As Integer
    TopLeft = 1
    TopRight = 2
    BottomLeft = 3
    BottomRight = 4
End Enum
Public Enum Building As Integer
    SingleStoreyHouse = 1
    DoubleStoreyHouse = 2
    PoliceStation = 10
    Barracks
    SmallWarehouse
End Enum
Partial Public Class ArchGen1
    Public ReadOnly Property MaxWidth() As Integer
        Get
            Return m_MaxWidth
        End Get
    End Property
    Public ReadOnly Property MaxHeight() As Integer
        Get
            Return m_MaxHeight
        End Get
    End Property
    Public ReadOnly Property MaxDepth() As Integer
        Get
            Return m_MaxDepth
        End Get
    End Property

    <DebuggerStepThrough()> Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
        Randomize()
        m_MaxWidth = Width
        m_MaxHeight = Height
        m_MaxDepth = 1

        ' Visual Basic bounds are inclusive, so Width 40, Height 30 and depth 1 give a 41 x 31 x 2
        ' grid.
        ReDim m_Level(m_MaxWidth, m_MaxHeight, m_MaxDepth)

        For z As Integer = 0 To m_MaxDepth
            'fill pre-allocated array
            For y As Integer = 1 To m_MaxHeight
                For x As Integer = 0 To m_MaxWidth
                    m_Level(x, y, z).FloorType = GridCellBase.CellTypes.Unknown
                Next
            Next
        Next
    End Sub

    Public Function Build(ByVal buildingType As Building, ByVal Level As Integer) As Array
        Randomize()
        ' CreateChildCorridors depends on the doors that CreateMainCorridor records, so these
        ' steps must stay in this order.
        DigBigRoom()
        CreateMainCorridor()
        CreateChildCorridors(8, 2)
        PlaceStairs()
        PlaceTraps()
        Return m_Level
    End Function

    Private m_MaxWidth As Integer
    Private m_MaxHeight As Integer
    Private m_MaxDepth As Integer
    Private m_RoomsPerLevel As Integer
    Private m_RoomsPassed As Integer
    Private m_Level(,,) As GridCell

    Private m_RoomCount As Integer
    Private m_qLastRoom As New Queue
    Private m_StairsUpChance As Integer = 100
    Private m_StairsDnChance As Integer = 15
    Private m_StairsUpRoomNo As Integer
    Private m_stairsUp As coord
    Private m_StairsDnRoomNo As Integer
    Private m_stairsDn As coord
    Private m_TotalTrapsThisLevel As Integer = 0
    Private m_TrapChance As Integer = 2
    Private m_SpecialRoomChance As Integer = 5
    Private m_Top As Integer = 2
    Private m_Left As Integer = 1
    Private doorsToDo As New ArrayList


#Region "Dig Functions"

    Private Sub CreateMainCorridor()


        Dim inset As Integer = 2
        Dim doorCoord As coord = GetRandomCoordinates(m_Left + inset, m_Top + inset, m_MaxWidth - inset, m_MaxHeight - inset)
        ' CInt(True) is -1 and CInt(False) is 0 in Visual Basic, which gives the two Case values.
        Dim side As Integer = CInt(CoinFlip())
        Select Case side
            Case -1 'sides 1 and 2...Top & Right walls
                ' With inset 2 and width 2 the walls sit at doorCoord.x - 2 and doorCoord.x + 2,
                ' so a pick of at least m_Left + 2 keeps the left wall at column 1 or more.
                BuildCorridor(doorCoord.x, m_Top, Heading.South, doors:=2, width:=inset)

            Case 0 'sides 3,4...Bottom & Left walls
                'Direction is EAST/WEST, so the width param is taken up/down from start_y (faces Vertically)
                BuildCorridor(m_Left, doorCoord.y, Heading.East, doors:=2, width:=inset)
        End Select


    End Sub

    Private Sub BuildCorridor(ByVal start_x As Integer, ByVal start_y As Integer, ByVal direction As Heading, Optional ByVal doors As Integer = 0, Optional ByVal width As Long = 1, Optional ByVal length As Integer = -1, Optional ByVal doorAtEnd As Boolean = False)
        'Always builds a corridor. It is assumed there is sufficient space for the current width and length of the corridor. Any check on this must be done before calling.
        'Start_x/y are the points from which to start building the corridor
        'Direction is either North, South, East or West
        'The width is taken from start_x left and right if the direction is North or South
        'The width is taken from start_y up and down if the direction is East or West
        'Length = -1 means build the corridor to the boundary of the grid

        Dim zu As Integer = 0
        Dim widthStep As Integer = 0
        Dim lengthStep As Integer = 0
        Dim mt As New MersenneTwister
        Dim counter As Integer


        Dim FromPoint As Integer 'starting coordinate across the width
        Dim ToPoint As Integer 'starting coordinate along the length
        Dim PreSubtract As Integer 'figure to add to FromPoint to get to the lowest width point
        Dim PostAdd As Integer 'figure to add to FromPoint to get to the highest width point
        Dim PreSubtractB As Integer 'figure to add to ToPoint to get to the start of the corridor
        Dim PostAddB As Integer 'figure to add to ToPoint to get to the end of the corridor

        'end point of the corridor
        Dim subWidthFrom As Integer
        Dim subWidthTo As Integer

        Dim runsNorthSouth As Boolean
        Dim w As Integer
        Dim l As Integer

        Select Case direction
            Case Heading.North, Heading.South
                If length = -1 Then
                    ' Runs to the last row but one, e.g. MaxHeight 30 and start_y 2 give length 27
                    ' and rows 2 to 29.
                    length = m_MaxHeight - start_y - 1
                End If 'build to boundary of grid
                FromPoint = start_x
                ToPoint = start_y
                PreSubtract = -width
                PostAdd = width
                PreSubtractB = 0
                ' North runs up the grid, towards lower rows.
                PostAddB = If(direction = Heading.North, -length, length)
                'vars that depend on opposite axes
                subWidthFrom = start_x
                subWidthTo = start_y + PostAddB
                widthStep = 1
                lengthStep = If(direction = Heading.North, -1, 1)
                ' For North/South the width axis is x, so cells are indexed (w, l); otherwise the
                ' axes swap to (l, w).
                runsNorthSouth = True
            Case Heading.East, Heading.West
                If length = -1 Then
                    length = m_MaxWidth - start_x - 1
                End If 'build to boundary of grid
                FromPoint = start_y
                ToPoint = start_x
                PreSubtract = -width
                PostAdd = width
                PreSubtractB = 0
                ' West runs towards lower columns.
                PostAddB = If(direction = Heading.West, -length, length)
                'vars that depend on opposite axes
                subWidthFrom = start_x + PostAddB
                subWidthTo = start_y
                widthStep = 1
                lengthStep = If(direction = Heading.West, -1, 1)
        End Select

        For w = FromPoint + PreSubtract To FromPoint + PostAdd Step widthStep
            For l = ToPoint + PreSubtractB To ToPoint + PostAddB Step lengthStep
                ' Only the two outermost width positions are marked Corridor, so each call draws
                ' two parallel lines and leaves the cells between them as they were.
                If (w = FromPoint + PreSubtract) Or (w = FromPoint + PostAdd) Then
                    If runsNorthSouth Then
                        m_Level(w, l, zu).FloorType = GridCellBase.CellTypes.Corridor
                    Else
                        m_Level(l, w, zu).FloorType = GridCellBase.CellTypes.Corridor
                    End If
                End If
            Next
        Next

        If doorAtEnd Then m_Level(subWidthFrom, subWidthTo, zu).FloorType = GridCellBase.CellTypes.Door


        Dim door As coord
        Dim stepper As Integer

        Dim offsetX As Integer
        Dim offsetY As Integer
        ' The coin flip picks which wall gets the first door; stepper then alternates between -1
        ' and 0 so doors go to both walls in turn.
        stepper = CInt(CoinFlip())
        For counter = 1 To doors

            If stepper = -1 Then
                ' FromPoint - PostAdd is the same cell as FromPoint + PreSubtract, the low wall.
                w = FromPoint - PostAdd
                stepper = 0
            ElseIf stepper = 0 Then
                w = FromPoint + PostAdd
                stepper = -1
            Else
                MsgBox(stepper)
            End If

            ' Retries until neither the picked cell nor either neighbour along the wall is a Door,
            ' so no two doors on one wall touch.
            Do
                ' Doors are kept at least three cells from each end of the corridor along its
                ' length.
                l = mt.Next(ToPoint + 3, ToPoint + PostAddB - 3)

                If runsNorthSouth Then
                    door.x = w
                    door.y = l
                    offsetX = 0
                    offsetY = 1
                Else
                    door.x = l
                    door.y = w
                    offsetX = 1
                    offsetY = 0
                End If

            Loop While m_Level(door.x, door.y, zu).FloorType = GridCellBase.CellTypes.Door Or m_Level(door.x + offsetX, door.y + offsetY, zu).FloorType = GridCellBase.CellTypes.Door Or m_Level(door.x - offsetX, door.y - offsetY, zu).FloorType = GridCellBase.CellTypes.Door
            'determine side to punch door
            m_Level(door.x, door.y, zu).FloorType = GridCellBase.CellTypes.Door
            ' CreateChildCorridors reads this list, so these doors must be added before it runs.
            doorsToDo.Add(door)  'add door coords to list
        Next


    End Sub

    ''' <summary>
    ''' Branches a width-1 side corridor from each door laid by the main corridor.
    ''' </summary>
    Private Sub CreateChildCorridors(ByVal CorridorsToMake As Integer, ByVal DoorsPerCorridor As Integer)
        'Scours the Corridor for Doorways and Branches out into new Corridors
        Dim loopcounter As Integer
        Dim doorway As coord
        Dim zu As Integer = 0
        Dim direction As Heading
        Dim counter As Integer
        Dim lineOfDoors As Boolean
        Dim lineOfDoorsY As Boolean

        ' BuildCorridor is called below with zero doors, so it adds nothing to doorsToDo while
        ' this loop walks it.
        For Each d As coord In doorsToDo

            doorway = d
            lineOfDoors = False
            lineOfDoorsY = False

            'Check for Doorways of which there is a doorway to the left+right or up+down, but not both

            If m_Level(doorway.x + 1, doorway.y, zu).FloorType = GridCellBase.CellTypes.Corridor And m_Level(doorway.x - 1, doorway.y, zu).FloorType = GridCellBase.CellTypes.Corridor Then
                lineOfDoors = True
            ElseIf m_Level(doorway.x, doorway.y + 1, zu).FloorType = GridCellBase.CellTypes.Corridor And m_Level(doorway.x, doorway.y - 1, zu).FloorType = GridCellBase.CellTypes.Corridor Then
                lineOfDoorsY = True
            End If

            direction = 0
            If lineOfDoors Then
                counter = 0

                Do
                    counter += 1
                    ' The door sits in a horizontal wall, so the branch runs vertically; counter
                    ' grows until a Corridor cell is found on one side, or the door is within 4
                    ' cells of the top or bottom edge.
                    If m_Level(doorway.x, doorway.y + counter, zu).FloorType = GridCellBase.CellTypes.Corridor Or doorway.y - 4 < m_Top Then
                        direction = Heading.South
                    ElseIf m_Level(doorway.x, doorway.y - counter, zu).FloorType = GridCellBase.CellTypes.Corridor Or doorway.y + 4 > m_MaxHeight Then
                        direction = Heading.North
                    End If
                Loop While direction = 0
                ' Length counter - 1 stops the branch one cell short of the corridor it found, and
                ' doorAtEnd marks that last cell as a Door.
                BuildCorridor(doorway.x, doorway.y, direction, 0, 1, counter - 1, True)
            ElseIf lineOfDoorsY Then
                counter = 0

                Do
                    counter += 1
                    If m_Level(doorway.x + counter, doorway.y, zu).FloorType = GridCellBase.CellTypes.Corridor Then
                        direction = Heading.East
                    ElseIf m_Level(doorway.x - counter, doorway.y, zu).FloorType = GridCellBase.CellTypes.Corridor Then
                        direction = Heading.West
                    End If
                Loop While direction = 0
                BuildCorridor(doorway.x, doorway.y, direction, 0, 1, counter - 1, True)
            End If
            loopcounter += 1
        Next
    End Sub
#End Region

#Region "Utils"
    Private Function GetRandomCoordinates(Optional ByVal top_x As Integer = -1, Optional ByVal top_y As Integer = -1, Optional ByVal bot_x As Integer = -1, Optional ByVal bot_y As Integer = -1, Optional ByVal overwrite As Boolean = False) As coord
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer = 0
        Dim mt As New MersenneTwister
        ' Unless overwrite is set, the range must hold at least one cell that is not Corridor,
        ' Door, Room or TwistyUpRoom, or this loop does not end.
        Do
            If top_x <> -1 Then
                'A limit range has been given. Random(ByVal min(min_x,min_y), ByVal max(max_x,max_y)
                x = mt.Next(top_x, bot_x)
                y = mt.Next(top_y, bot_y)
            Else
                x = mt.Next(m_Left, m_MaxWidth)
                y = mt.Next(m_Top, m_MaxHeight)
            End If
            If overwrite Then Exit Do
        Loop While m_Level(x, y, z).FloorType = GridCellBase.CellTypes.Corridor Or m_Level(x, y, z).FloorType = GridCellBase.CellTypes.Door Or m_Level(x, y, z).FloorType = GridCellBase.CellTypes.Room Or m_Level(x, y, z).FloorType = GridCellBase.CellTypes.TwistyUpRoom
        Dim c As coord
        c.x = x
        c.y = y
        Return c
    End Function
    ''' <summary>
    ''' Returns False for 0 and True for 1; any other value falls through to the default False.
    ''' </summary>
    Private Function CoinFlip() As Boolean
        Randomize()

        Dim r As Integer
        Dim mt As New MersenneTwister
        r = mt.Next(0, 1)
        If r = 0 Then
            Return False
        ElseIf r = 1 Then
            Return True
        End If

    End Function

#End Region

End Class

Imports DBuild

Partial Public Class ArchGen1

#Region "Dig Functions"

    ''' <summary>
    ''' Digs the whole floor as one big lit room. Its border runs from m_Left, m_Top to the last
    ''' column and row but one, drawn as Corridor wall so that the child corridor scans stop at it.
    ''' </summary>
    Private Sub DigBigRoom()
        Dim zu As Integer = 0
        Dim mt As New MersenneTwister
        Dim floorKinds() As Integer = {Floor.Dirt, Floor.Mould, Floor.Stone}

        For y As Integer = m_Top To m_MaxHeight - 1
            For x As Integer = m_Left To m_MaxWidth - 1
                If x = m_Left Or x = m_MaxWidth - 1 Or y = m_Top Or y = m_MaxHeight - 1 Then
                    m_Level(x, y, zu).FloorType = GridCellBase.CellTypes.Corridor
                Else
                    m_Level(x, y, zu).FloorType = floorKinds(mt.Next(0, floorKinds.Length))
                End If
                ' Only lit cells are redrawn from memory once they leave the hero's sight.
                m_Level(x, y, zu).Illumination = IlluminationStrength.Torch
            Next
        Next
    End Sub

    ''' <summary>
    ''' Leaves one stairs up and, at m_StairsDnChance percent, one stairs down, each on a floor cell.
    ''' </summary>
    Private Sub PlaceStairs()
        Dim zu As Integer = 0
        Dim mt As New MersenneTwister

        If mt.Next(0, 100) < m_StairsUpChance Then
            m_stairsUp = GetRandomFloor()
            m_Level(m_stairsUp.x, m_stairsUp.y, zu).FloorType = Floor.StairsUp
        End If
        If mt.Next(0, 100) < m_StairsDnChance Then
            m_stairsDn = GetRandomFloor()
            m_Level(m_stairsDn.x, m_stairsDn.y, zu).FloorType = Floor.StairsDown
        End If
    End Sub

    ''' <summary>
    ''' Hides m_TrapChance traps per thousand floor cells, each of a random TrapType from 1 to 8.
    ''' </summary>
    Private Sub PlaceTraps()
        Dim zu As Integer = 0
        Dim mt As New MersenneTwister
        Dim floorCells As Integer = 0
        Dim trap As coord

        For y As Integer = m_Top To m_MaxHeight - 1
            For x As Integer = m_Left To m_MaxWidth - 1
                If IsFloor(x, y) Then floorCells += 1
            Next
        Next

        m_TotalTrapsThisLevel = floorCells * m_TrapChance \ 1000
        For counter As Integer = 1 To m_TotalTrapsThisLevel
            Do
                trap = GetRandomFloor()
            Loop While m_Level(trap.x, trap.y, zu).TrapType <> 0
            m_Level(trap.x, trap.y, zu).TrapType = mt.Next(1, 9)
            m_Level(trap.x, trap.y, zu).TrapDiscovered = False
        Next
    End Sub
#End Region

#Region "Utils"
    Private Function IsFloor(ByVal x As Integer, ByVal y As Integer) As Boolean
        Select Case m_Level(x, y, 0).FloorType
            Case Floor.Dirt, Floor.Mould, Floor.Stone
                Return True
        End Select
        Return False
    End Function

    Private Function GetRandomFloor() As coord
        Dim c As coord
        Dim mt As New MersenneTwister
        Do
            c.x = mt.Next(m_Left, m_MaxWidth)
            c.y = mt.Next(m_Top, m_MaxHeight)
        Loop Until IsFloor(c.x, c.y)
        Return c
    End Function
#End Region

End Class

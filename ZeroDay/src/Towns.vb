''' <summary>
''' The towns of the overland map. Nothing in this version enters one, so each holds a plain map.
''' </summary>
Public Module Towns

    Public Enum Town
        Fincastle
        Stonegate
        Lakeside
        Sawtooth
        AbandonedVillage
    End Enum

    Public Structure TownCell
        Dim CellType As Integer
    End Structure

    ''' <summary>
    ''' Indexed as (x, y, town), with CellType 0 for open ground.
    ''' </summary>
    Public m_TownMap(,,) As TownCell

    Public Sub InitializeTowns()
        WriteToLog("* Initialising towns...")
        ReDim m_TownMap(MAXWIDTH, MAXHEIGHT - 1, [Enum].GetValues(GetType(Town)).Length - 1)
    End Sub

    Public Sub TownLOS(ByVal town As Town)
        For y As Integer = OverlandMap_minY To m_TownMap.GetLength(1) - 1
            For x As Integer = 0 To m_TownMap.GetLength(0) - 1
                If m_TownMap(x, y, town).CellType = 0 Then WriteAt(x, y, ".", ConsoleColor.DarkGray, 0)
            Next
        Next
        WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color, 0)
    End Sub

End Module

Imports System.IO

''' <summary>
''' The overland map between the buildings, loaded from Data\overland.zdf.
''' </summary>
Public Module OutsideMap

    ''' <summary>
    ''' Plain is 0, so a cell that the map file leaves out is plain.
    ''' </summary>
    Public Enum TerrainType
        Plain
        Road
        Forest
        Hills
        Cursed
        Town
        Volcano
    End Enum

    Public Structure OverlandCell
        Dim Observed As Boolean
        Dim TerrainType As Integer
    End Structure

    ' The map fills the 100 columns left of the stats panel. Its first two rows lie under the
    ' message lines, so it is drawn and walked from OverlandMap_minY down.
    Public Const OverlandMap_maxX As Integer = 99
    Public Const OverlandMap_maxY As Integer = 24
    Public Const OverlandMap_minY As Integer = 2

    Public m_OverlandMap(,) As OverlandCell

    Public Sub InitializeOverland()
        WriteToLog("* Initialising overland map...")
        If My.Computer.FileSystem.FileExists(DataPath & "overland.zdf") Then
            Try
                m_OverlandMap = DataHandler.LoadOverlandMap(DataPath & "overland.zdf")
            Catch
                AddError("data\overland.zdf", "", ErrorHandler.ErrorTypes.DataCorrupted)
            End Try
        Else
            AddError("data\overland.zdf", "", ErrorHandler.ErrorTypes.FileNotFound)
        End If
    End Sub

    Friend Sub DrawTerrain(ByVal x As Integer, ByVal y As Integer, ByVal terrain As TerrainType)
        Select Case terrain
            Case TerrainType.Road
                WriteAt(x, y, "=", ConsoleColor.DarkYellow, 0)
            Case TerrainType.Forest
                WriteAt(x, y, "&", ConsoleColor.DarkGreen, 0)
            Case TerrainType.Hills
                WriteAt(x, y, "^", ConsoleColor.Gray, 0)
            Case TerrainType.Cursed
                WriteAt(x, y, "*", ConsoleColor.Magenta, 0)
            Case TerrainType.Town
                WriteAt(x, y, "#", ConsoleColor.Yellow, 0)
            Case TerrainType.Volcano
                WriteAt(x, y, "A", ConsoleColor.Red, 0)
            Case Else
                WriteAt(x, y, ".", ConsoleColor.Green, 0)
        End Select
    End Sub

    Public Sub ReDrawOverlandMap()
        Console.Clear()
        For y As Integer = OverlandMap_minY To OverlandMap_maxY
            For x As Integer = 0 To OverlandMap_maxX
                DrawTerrain(x, y, m_OverlandMap(x, y).TerrainType)
            Next
        Next
        WriteAt(m_Hero.OverX, m_Hero.OverY, "@", m_Hero.Color, 0)
    End Sub

    ''' <summary>
    ''' The zoomed view of one overland square: the map area filled with its terrain, and the hero.
    ''' </summary>
    Public Sub TerrainLOS(ByVal terrain As TerrainType)
        For y As Integer = OverlandMap_minY To MAXHEIGHT - 1
            For x As Integer = 0 To MAXWIDTH
                DrawTerrain(x, y, terrain)
            Next
        Next
        WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color, 0)
    End Sub

End Module

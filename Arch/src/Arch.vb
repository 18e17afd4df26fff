Option Explicit On
Imports System
Public Enum ArchSpecialFeature
    None
    MainCorridorX
    MainCorridorY
    HotelRoom
    HospitalRoom
    arch_shop
    arch_effect
End Enum

Public Structure coord 
    Public x,y As Integer
End Structure
Public Structure GridCell
    Public location As coord
    Public FloorType As Integer
    Public Observed As Boolean
    Public Illumination,Monster,itemcount As Integer
    ''' <summary>
    ''' Nothing until assigned; a copied cell shares this list.
    ''' </summary>
    Public items As System.Collections.ArrayList
    Public TrapType As Integer
    Public TrapDiscovered As Boolean
    Public SpecialRoom As Boolean
    Public InLoS As Boolean
    Public SpecialFeature As ArchSpecialFeature
    Public Locked As Integer
    Public Colour As ConsoleColor
End Structure

'Illumination Strengths
 Public Enum IlluminationStrength
    Dark
    Torch
    Normal
    Bright
End Enum

' Bias on corridors
Public Enum Bias
    ''' <summary>
    ''' Starts at 1, so Y is 2, XY is 3, and a default Bias of 0 matches no member.
    ''' </summary>
    X = 1
    Y
    XY
End Enum

Public Enum SquareType
    Rock
    Wall
    Floor
    Door
    Secret
    OpenDoor
    StairsUp
    StairsDn
    Trap
    NWCorner
    NECorner
    SECorner
    SWCorner
    OutsideDoor
    ItemBlock
    Door_Closed
    Door_Locked
    SeeLockedDoor
    Hills
    Facility_Stairs_Enter
    Facility_Stairs_Exit
    Facility_Stairs_EnterExit
    City_Stairs_Enter
End Enum

Public Enum Floor
    GroundFloor
    LowerFloor
    HigherFloor
    TopFloor
    ''' <summary>
    ''' Set apart from the 0 to 3 floors above.
    ''' </summary>
    Basement=99
    ''' <summary>
    ''' The cells of a dug floor, after Basement so that no storey or SquareType shares a value.
    ''' </summary>
    StairsUp
    StairsDown
    Dirt
    Mould
    Stone
End Enum

''' <summary>
''' What ArchGen1 writes into GridCell.FloorType. A corridor line is a wall and a door a closed
''' door, in the SquareType values that the game reads.
''' </summary>
Public Class GridCellBase
    Public Enum CellTypes
        Unknown = 0
        Corridor = SquareType.Wall
        Door = SquareType.Door_Closed
        Room = 200
        TwistyUpRoom
    End Enum
End Class

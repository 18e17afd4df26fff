Option Explicit On
Imports System
Public Enum ArchSpecialFeature
    None
    MainCorridorX
    MainCorridorY
    HotelRoom
    HospitalRoom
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
End Enum

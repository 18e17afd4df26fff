''' <summary>
''' Special feature on a tile within an arch
''' </summary>
Public Enum ArchSpecialFeature
    ''' <summary>
    ''' Declared first so it is 0, the default for unset tiles.
    ''' </summary>
    None
    MainCorridorX
    MainCorridorY
    HotelRoom
    HospitalRoom
End Enum

''' <summary>
''' The way a corridor runs. Starts at 1, because CreateChildCorridors takes 0 to mean that no
''' heading has been found yet.
''' </summary>
Public Enum Heading
    North = 1
    South
    East
    West
End Enum

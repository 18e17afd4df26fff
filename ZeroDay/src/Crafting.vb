''' <summary>
''' Builds a new crafted item from three ingredient items, choosing its concrete type, name, map
''' look and damage from the requested end product. Weapons add the base and modifier damage, drugs
''' take a fixed look, and every result's quality is the sum of all three ingredients' qualities.
''' </summary>
Public Module Crafting
    Public Enum EndProducts
        Weapon
        Trap
        Drug
        Barricade
    End Enum
    Public Enum CraftTypes
        Base
        Bind
        Modifier
    End Enum
    Public Function Combine(ByVal Base As m_Items.Item, ByVal Bind As m_Items.Item, ByVal Modifier As m_Items.Item, ByVal EndProductType As EndProducts) As m_Items.Item
        Dim NewItem As m_Items.Item = Nothing
        Select Case EndProductType
            Case EndProducts.Weapon
                NewItem = New m_Weapons.Weapon
                ' Names join base then modifier, so base "Pipe" with modifier "Nails" gives "Pipe
                ' Nails" and walkover "Pipe with Nails attached"; Bind counts only towards
                ' quality.
                NewItem.Name = Base.Name & " " & Modifier.Name
                NewItem.Walkover = Base.Name & " with " & Modifier.Name & " attached"
                NewItem.Damage = Base.Damage + Modifier.Damage
                NewItem.Symbol = "/"
                NewItem.Color = ConsoleColor.DarkGreen
            Case EndProducts.Barricade
            Case EndProducts.Trap
            Case EndProducts.Drug
                NewItem = New m_Items.Drug
                NewItem.Name = Base.Name & "-" & Modifier.Name & " cocktail"
                NewItem.Walkover = "bottle of mixed pills"
                NewItem.Symbol = "&"
                NewItem.Color = ConsoleColor.Blue
        End Select
        'calculate item quality
        NewItem.Quality = Base.Quality + Bind.Quality + Modifier.Quality
        NewItem.CraftLevel += 1
        Return NewItem
    End Function
End Module

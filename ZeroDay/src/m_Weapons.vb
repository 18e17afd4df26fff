''' <summary>
''' Weapons. Combat.Attack reads MinDamage, MaxDamage and Mode from whatever the right hand
''' holds, so every weapon is an Item of ItemType.Weapon.
''' </summary>
Public Module m_Weapons

    ''' <summary>
    ''' The class is marked serializable, and the XmlInclude names the base Item type to the XML
    ''' serializer, so weapons can be saved along with other items.
    ''' </summary>
    <Serializable(), System.Xml.Serialization.XmlInclude(GetType(m_Items.Item))> _
    Public Class Weapon
        Inherits m_Items.Item

        ''' <summary>
        ''' This is the inclusive low end of a damage roll; MaxDamage is the exclusive high end.
        ''' </summary>
        Private intMinDamage As Integer
        Private intMaxDamage As Integer
        ''' <summary>
        ''' Both weapons in this module use Bludgeoning.
        ''' </summary>
        Private enumMode As AttackType

        Public Property MinDamage() As Integer
            Get
                Return intMinDamage
            End Get
            Set(ByVal Value As Integer)
                intMinDamage = Value
            End Set
        End Property

        ''' <summary>
        ''' Random.Next excludes its upper bound, so a weapon that deals 1 to 6 holds 7 here.
        ''' </summary>
        Public Property MaxDamage() As Integer
            Get
                Return intMaxDamage
            End Get
            Set(ByVal Value As Integer)
                intMaxDamage = Value
            End Set
        End Property

        Public Property Mode() As AttackType
            Get
                Return enumMode
            End Get
            Set(ByVal Value As AttackType)
                enumMode = Value
            End Set
        End Property

        ''' <summary>
        ''' These are shared defaults. The base constructor runs first, so a subclass such as
        ''' BaseballBat can override any of them, as it does with Color.
        ''' </summary>
        Public Sub New()
            Type = ItemType.Weapon
            Symbol = ")"
            Color = 7
            IsBreakable = False
            Tool = False
            Missle = False
            Quantity = 1
        End Sub
    End Class

    <Serializable()> _
    Public Class Nightstick : Inherits Weapon
        Public Sub New()
            Name = "nightstick"
            ' Walkover copies the name that was just assigned, so it must come after Name.
            Walkover = Name
            MinDamage = 1
            ' With MinDamage 1, a value of 7 gives rolls of 1 through 6, like a d6.
            MaxDamage = 7
            Mode = AttackType.Bludgeoning
            Weight = 2
        End Sub
    End Class

    <Serializable()> _
    Public Class BaseballBat : Inherits Weapon
        Public Sub New()
            Name = "baseball bat"
            Walkover = Name
            Color = 6 'brown
            MinDamage = 1
            MaxDamage = 7
            Mode = AttackType.Bludgeoning
            Weight = 3
        End Sub
    End Class

End Module

''' <summary>
''' Defines the character skills as small classes that hold only data: a name, a description, a rank
''' count and the ability score the skill draws its bonus from. Every concrete skill's constructor
''' runs after the abstract Skill constructor and overwrites its placeholder name and description.
''' Each one then sets its ranks to zero and chooses a Stat. Characters collect skill instances in a
''' list, as the Cop class does with Leadership and FirstAid. No roll or bonus arithmetic is done in
''' this module.
''' </summary>
Public Module Skills

    ''' <summary>
    ''' Skill is abstract, so only the named subclasses can be created. Each of them sets all four
    ''' properties in its constructor.
    ''' </summary>
    MustInherit Class Skill
        Private strName As String
        Private strDescription As String
        Private intRanks As Integer
        ''' <summary>
        ''' Despite the int prefix, this field holds a Stat enum value rather than a plain number.
        ''' Its default is Stat.None (0) until a subclass sets it.
        ''' </summary>
        Private intBonusFrom As Stat

        Property Name() As String
            Get
                Return strName
            End Get
            Set(ByVal value As String)
                strName = value
            End Set
        End Property
        Property Description() As String
            Get
                Return strDescription
            End Get
            Set(ByVal value As String)
                strDescription = value
            End Set
        End Property
        Property Ranks() As Integer
            Get
                Return intRanks
            End Get
            Set(ByVal value As Integer)
                intRanks = value
            End Set
        End Property
        Property BonusFrom() As Stat
            Get
                Return intBonusFrom
            End Get
            Set(ByVal value As Stat)
                intBonusFrom = value
            End Set
        End Property

        ''' <summary>
        ''' In VB this base constructor runs before every subclass constructor, so these placeholder
        ''' texts only survive if a subclass leaves them unset.
        ''' </summary>
        Public Sub New()
            Me.Name = "Skill"
            Me.Description = "This is a skill."
        End Sub
    End Class

    Class Listen
        Inherits Skill
        Public Sub New()
            Me.Name = "Listen"
            Me.Description = "Increases your chance of hearing things."
            ' Ranks start at zero here, which is the same as the integer default; it is set
            ' explicitly so every skill starts from the same visible value.
            Me.Ranks = 0
            ' Listen, Search and Spot all draw on Wisdom.
            Me.BonusFrom = Stat.Wis
        End Sub
    End Class
    Class Search
        Inherits Skill
        Public Sub New()
            Me.Name = "Search"
            Me.Description = "Increases your chance of finding things."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Wis
        End Sub
    End Class
    Class Spot
        Inherits Skill
        Public Sub New()
            Me.Name = "Spot"
            Me.Description = "Determines your ability to notice things."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Wis
        End Sub
    End Class

    Class Locksmithing
        Inherits Skill
        Public Sub New()
            Me.Name = "Locksmithing"
            Me.Description = "Allows you to construct and manipulate locks."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Int
        End Sub
    End Class
    Class Leadership
        Inherits Skill
        Public Sub New()
            Me.Name = "Leadership"
            ' Cop characters start with this skill, alongside FirstAid.
            Me.Description = "Determines how well, and how often, people will follow your orders and instructions."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Cha
        End Sub
    End Class
    Class Medicine
        Inherits Skill
        Public Sub New()
            Me.Name = "Medicine"
            Me.Description = "Determines your ability to successfully identify drugs and medicines and their effects."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Int
        End Sub
    End Class
    Class FirstAid
        Inherits Skill

        Public Sub New()
            ' The display name includes a space ("First Aid"), which differs from the class name.
            ' Any lookup by Name has to use this exact string.
            Me.Name = "First Aid"
            Me.Description = "Determines your ability to identify, dress and treat wounds and injuries."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Int
        End Sub
    End Class

    Class Engineering
        Inherits Skill
        Public Sub New()
            Me.Name = "Engineering"
            Me.Description = "Determines your understanding of materials and components, and how to construct useful objects from them."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Int
        End Sub
    End Class
    Class AnimalAffinity
        Inherits Skill
        Public Sub New()
            Me.Name = "Animal Affinity"
            Me.Description = "Determines your ability to interact with and command animals, as well as their reaction towards you."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Cha
        End Sub
    End Class
    Class Stealth
        Inherits Skill
        Public Sub New()
            Me.Name = "Stealth"
            Me.Description = "Determines how well you can move through shadows, as well as how much noise you make."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Dex
        End Sub
    End Class
    Class Knowledge_Zombies
        Inherits Skill
        Public Sub New()
            Me.Name = "Knowledge (Zombies)"
            ' Only Ranks is stored here. Under the rule in this description, 12 ranks would give
            ' +2, because 12 divided by 5 rounds down to 2.
            Me.Description = "Determines your familiarity with zombies, including methods of attack, infection vectors and more. For every five ranks in this skill, you gain a +1 bonus on attack rolls and saving throws against zombified opponents."
            Me.Ranks = 0
            Me.BonusFrom = Stat.Int
        End Sub
    End Class

    ''' <summary>
    ''' Values 1 to 6 match Bonuses.Str to Bonuses.Cha in m_Feats one for one. Converting a Stat to
    ''' Bonuses by its numeric value therefore keeps the same ability.
    ''' </summary>
    Public Enum Stat As Short
        None = 0
        Str = 1
        Dex = 2
        [Int] = 3
        Con = 4
        Wis = 5
        Cha = 6
    End Enum

End Module

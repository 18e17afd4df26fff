''' <summary>
''' Defines feats as bonus tables plus lookup helpers that work over a hero's Feats list. Each
''' concrete feat's constructor names the feat and stores integer bonuses in slots indexed by the
''' Bonuses enum. GetFeatBonus then adds up one slot across every feat the hero holds, so bonuses
''' from different feats stack. GetFeat finds a single feat by its display name. A feat can also
''' carry a cooldown counter, which is copied in by StartCooldownTimer and counted down one step at
''' a time by DoCooldownTick.
''' </summary>
Public Module m_Feats

    ''' <summary>
    ''' There are 14 labels, in the same order as the Bonuses values Str through RifleAttackBonus,
    ''' with no entry for None. The label for a Bonuses value v is therefore at index v - 1.
    ''' </summary>
    Public BonusesStrings() As String = {"Strength", "Dexterity", "Intelligence", "Constitution", "Wisdom", "Charisma", _
                                         "Natural AC", "Base Attack Bonus", "Despair Checks", "Pistol Attack Bonus", "Bludgeoning Attack Bonus", "Leadership Bonus", "Grapple Check Bonus", "Rifle Attack Bonus"}

    ''' <summary>
    ''' Searches the hero's feats in order and returns the first one whose Name equals featName
    ''' exactly, for example "Police Training" with its space. It returns Nothing when there is no
    ''' match, so callers must check the result before using it.
    ''' </summary>
    Public Function GetFeat(ByVal Hero As Hero, ByVal featName As String) As Feat
        For Each curFeat As Feat In Hero.Feats
            If curFeat.Name = featName Then Return curFeat
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds the requested slot from every feat; feats that never set that slot add 0. For a new
    ''' Cop, Bonuses.Str gives 1 from PoliceTraining and PistolAttackBonus gives 4.
    ''' </summary>
    Public Function GetFeatBonus(ByVal hero As Hero, ByVal Bonus As Bonuses) As Integer
        Dim curFeat As Feat
        Dim intBonus As Integer = 0

        For Each curFeat In hero.Feats
            intBonus += curFeat.GetBonus(Bonus)
        Next

        Return intBonus
    End Function

    MustInherit Class Feat
        Private strName As String
        Private strDescription As String
        Private bolisActive As Boolean
        Private intCooldown As Integer
        Private intCooldownTimer As Integer

        ''' <summary>
        ''' The upper bound &amp;HFF gives 256 slots (0 to 255), indexed directly by the numeric
        ''' Bonuses value, and every slot starts at 0.
        ''' </summary>
        Private colBonuses(&HFF) As Integer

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

        Property isActive() As Boolean
            Get
                Return bolisActive
            End Get
            Set(ByVal value As Boolean)
                bolisActive = value
            End Set
        End Property

        ReadOnly Property Cooldown() As Integer
            Get
                Return intCooldown
            End Get
        End Property

        ''' <summary>
        ''' Restarts the countdown from the full Cooldown value. Calling it again while a countdown
        ''' is running starts it over.
        ''' </summary>
        Public Sub StartCooldownTimer()
            Me.intCooldownTimer = Me.intCooldown
        End Sub
        ''' <summary>
        ''' Returns True and counts down one step while time remains. With a timer of 3 it returns
        ''' True three times, then False on every later call until StartCooldownTimer is called
        ''' again.
        ''' </summary>
        Public Function DoCooldownTick() As Boolean
            If intCooldownTimer > 0 Then
                intCooldownTimer -= 1
                Return True
            Else
                Return False
            End If

        End Function

        Public Function GetBonus(ByVal bonustype As Bonuses) As Integer
            ' The array is read with no bounds check. A Bonuses value above 255 would raise
            ' IndexOutOfRangeException.
            Return colBonuses(bonustype)
        End Function
        Public Sub SetBonus(ByVal bonustype As Bonuses, ByVal value As Integer)
            colBonuses(bonustype) = value
        End Sub

        ''' <summary>
        ''' Runs before each subclass constructor; the subclass then replaces these placeholders and
        ''' sets its bonuses.
        ''' </summary>
        Public Sub New()
            Me.Name = "Feat"
            Me.Description = "This is a feat."
        End Sub
    End Class


    Class JudoTraining
        Inherits Feat


        Public Sub New()
            Me.Name = "Judo Training"
            Me.Description = "You have had a degree of training in the art of Judo, allowing you to use your opponent's weakness against them. Provides a bonus to Grapple checks."

            Me.SetBonus(Bonuses.GrappleCheckBonus, 4)
        End Sub

    End Class

    Class HardBoiled
        Inherits Feat

        Public Sub New()
            Me.Name = "Hard Boiled"
            Me.Description = "Your prolonged exposure to the walking dead means you're not so easily scared by them. Provides a bonus to Despair checks."

            Me.SetBonus(Bonuses.DespairCheckBonus, 4)
        End Sub
    End Class

    Class ToughAsNails
        Inherits Feat

        Public Sub New()
            Me.Name = "Tough as Nails"
            Me.Description = "You've shrugged off more than your fair share of zombie chomps. As a result, your hide is just that much better at resisting their bites. Bonus to Natural Armour Class."

            Me.SetBonus(Bonuses.NaturalAC, 2)
        End Sub
    End Class

    Class WeaponProficiency_Pistols
        Inherits Feat

        Public Sub New()
            Me.Name = "Weapon Proficiency: Pistols"
            Me.Description = "You have training in small arms. You can make normal shots with no negative modifier, and aimed shots with a -4 modifier. Normally these modifiers are -4 and -8 respectively."

            ' A +4 here changes the -4 normal-shot modifier described above to 0.
            Me.SetBonus(Bonuses.PistolAttackBonus, 4)
        End Sub
    End Class

    Class WeaponProficiency_Bludgeoning
        Inherits Feat

        Public Sub New()
            Me.Name = "Weapon Proficiency: Bludgeoning"
            Me.Description = "You have training with blunt weapons such as bats and pipes. You can make normal atacks with no negative modifier, and aimed attacks with a -4 modifier. Normally these modifiers are -4 and -8 respectively."

            Me.SetBonus(Bonuses.BludgeoningAttackBonus, 4)
        End Sub
    End Class

    Class PoliceTraining
        Inherits Feat

        Public Sub New()
            Me.Name = "Police Training"
            Me.Description = "You have completed a few years of police training, providing you with a innate +1 bonus to your Strength, Dexterity and Constitution."

            ' These are three separate slots, so GetFeatBonus returns 1 for each of Str, Dex and
            ' Con, not 3 for any one of them.
            Me.SetBonus(Bonuses.Str, 1)
            Me.SetBonus(Bonuses.Dex, 1)
            Me.SetBonus(Bonuses.Con, 1)
        End Sub
    End Class

    Class NaturalLeader
        Inherits Feat

        Public Sub New()
            Me.Name = "Natural Leader"
            Me.Description = "You just happen to be pretty darn good at giving people orders. For the purposes of directing people, you gain a +4 to your Charisma checks."

            Me.SetBonus(Bonuses.LeadershipBonus, 4)
        End Sub
    End Class

    Class BackFromTheBrink
        Inherits Feat

        Public Sub New()
            Me.Name = "Back from the Brink"
            Me.Description = "Even when the odds are against you and the hungering dead are closing in, you're able to pull yourself together. At least for a time. This feat allows you to occassionally reduce your despair levels."

            ' Only this feat sets isActive. ActivateFeat is declared on this subclass alone, so a
            ' caller holding a plain Feat has to convert it to BackFromTheBrink before calling it.
            Me.isActive = True
        End Sub

        Public Sub ActivateFeat(ByRef Character As Hero)
            ' Resets Despair to zero no matter how high it was, for example from 140 straight down
            ' to 0.
            Character.Despair = 0
        End Sub

    End Class

    ''' <summary>
    ''' Each value is also the array index into a feat's bonus slots. Values 1 to 6 match the Stat
    ''' enum in the Skills module.
    ''' </summary>
    Public Enum Bonuses As Short
        None = 0
        Str = 1
        Dex = 2
        [Int] = 3
        Con = 4
        Wis = 5
        Cha = 6
        NaturalAC = 7
        BaseAtkBonus = 8
        DespairCheckBonus = 9
        PistolAttackBonus = 10
        BludgeoningAttackBonus = 11
        LeadershipBonus = 12
        GrappleCheckBonus = 13
        RifleAttackBonus = 14

    End Enum

End Module

' Defines the shared model for the game's creatures and items: integer-coded enums for weapons,
' items, traps, poisons, potions, classes, stats, genders and colours, plus helpers that turn
' those codes back into names and compute ability modifiers. Avatar is the abstract base for every
' creature. It holds stats, status flags, positions, equipment slots and despair and infection
' counters, and it gates movement through a speed counter in Walk. Hero adds effective ability
' scores, potions and skills, while Monster maps its effective scores straight onto the base
' scores. NPC, Dog, Cat and ZD_Zombie derive from Hero, and their constructors fill in fixed
' values or copy a template from DataHandler.GetMonster, then roll hit points, sociality and, for
' zombies, speed.
Imports Arch.Data, System.Math

''' <summary>
''' Members of a module are reachable program-wide without qualification, which is how the classes
''' below call AbilityMod and use enums such as Gender and ColorList directly.
''' </summary>
Public Module m_ZeroDay

  ''' <summary>
  ''' Records a creature's part in a grapple. Avatar stores it next to GrapplePartner, which holds
  ''' the other party as an untyped Object.
  ''' </summary>
  Public Enum GrappleState
    None = 0
    Grappled = 1
    Grappling = 2
    Grappler = 3
  End Enum

  ''' <summary>
  ''' Numbered from 0 with none as 0, so an unset field of this type reads as no poison.
  ''' </summary>
  Public Enum PoisonType
    none = 0
    sleep = 1
    confusion = 2
    paralytic = 3
    strength = 4
    constitution = 5
    mild = 6
    medium = 7
    strong = 8
  End Enum

  ''' <summary>
  ''' GetTrap turns these codes back into names, and because None is 0, an unset value reads None.
  ''' </summary>
  Public Enum TrapType
    None = 0
    sleep = 1
    poison = 2
    explosion = 3
    pit = 4
    snake = 5
    rock = 6
    confusion = 7
    teleport = 8
  End Enum

  ''' <summary>
  ''' Weapon codes fall in two bands, 50 to 55 and 60 to 69. GetWeapon maps a stored Integer back to
  ''' one of these names, and a code outside both bands comes back as its digits.
  ''' </summary>
  Public Enum WeaponType
    Glock_9mm = 50
    UMP_45cal = 51
    DesertEagle_50cal = 52
    M16_556mm = 53
    AK47_762mm = 54
    Shotgun_12gauge = 55
    BaseballBat = 60
    CricketBat = 61
    LeadPipe = 62
    Knife = 63
    Wrench = 64
    FryingPan = 65
    Machette = 66
    Scalpel = 67
    Crowbar = 68
    Taser = 69
  End Enum


  ''' <summary>
  ''' Numbered from 1, so the default value 0 matches none of these names.
  ''' </summary>
  Public Enum AttackType
    Bludgeoning = 1
    Piercing = 2
    Slashing = 3
    SlashPierce = 4
  End Enum

  ''' <summary>
  ''' Item categories run from 1 to 21, with a separate band at 50 and 51. GetItem turns a code back
  ''' into its name. Many categories share names with the BodyLocations slots, though no code here
  ''' links the two.
  ''' </summary>
  Public Enum ItemType
    Potion = 1
    Scroll = 2
    Gold = 3
    Tool = 4
    Armor = 5
    Weapon = 6
    Helmet = 7
    Boots = 8
    Shield = 9
    Neck = 10
    Girdle = 11
    Cloak = 12
    Ring = 13
    Gloves = 14
    Bracers = 15
    MissleWeapon = 16
    Missles = 17
    Book = 18
    Wand = 19
    Gem = 20
    Food = 21

    Component = 50
    Drug = 51

  End Enum

  ''' <summary>
  ''' Assigning the Integer to a PCStats variable converts it without a range check, and
  ''' Enum.ToString then gives the member name, so 4 gives dexterity. An undefined code such as 0 or
  ''' 7 comes back as its digits.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetStat(ByVal intStat As Integer) As String
    Dim intPCStat As PCStats
    intPCStat = intStat
    Return intPCStat.ToString
  End Function

  ''' <summary>
  ''' Uses the same conversion as GetStat, but Race.None (0) becomes an empty string. 1 gives Human,
  ''' and any other value gives its digits.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetRace(ByVal intRace As Integer) As String
    Dim intPCRace As Race
    intPCRace = intRace
    If intPCRace = Race.None Then Return ""
    Return intPCRace.ToString
  End Function

  ''' <summary>
  ''' PCClass has no member for 0, so this check is what turns an unset class into an empty string
  ''' rather than the text 0. A code of 50 gives Cop.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetClass(ByVal intClass As Integer) As String
    Dim intPCClass As PCClass
    intPCClass = intClass
    If intPCClass = 0 Then Return ""
    Return intPCClass.ToString
  End Function

  ''' <summary>
  ''' Returns the WeaponType name for a code, such as Knife for 63. The value is not range-checked,
  ''' so an unknown code comes back as digits.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetWeapon(ByVal intWeapon As Integer) As String
    Dim intWeaponType As WeaponType
    intWeaponType = intWeapon
    Return intWeaponType.ToString
  End Function

  <DebuggerStepThrough()> _
  Public Function GetArmor(ByVal intArmor As Integer) As String
  End Function

  ''' <summary>
  ''' Gender has no member for 0, so an unset gender yields an empty string. The codes 1 and 2 give
  ''' female and male.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetGender(ByVal intGender As Integer) As String
    Dim intHeroGender As Gender
    intHeroGender = intGender
    If intHeroGender = 0 Then Return ""
    Return intHeroGender.ToString
  End Function

  <DebuggerStepThrough()> _
  Public Function GetPronoun(ByVal intGender As Integer) As String
    ' Keyed on the Gender enum: female 1, male 2. Any other value gives "it".
    Select Case intGender
      Case Gender.female : Return "she"
      Case Gender.male : Return "he"
      Case Else : Return "it"
    End Select
  End Function

  ''' <summary>
  ''' Black is a real member at 0, so unlike GetGender there is no blank case: an unset colour reads
  ''' Black, and values above 15 come back as digits.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetColor(ByVal intColor As Integer) As String
    Dim intColorList As ColorList
    intColorList = intColor
    Return intColorList.ToString
  End Function

  ''' <summary>
  ''' Returns the ItemType name for a code, such as Weapon for 6. Codes in the gap between 21 and 50
  ''' come back as their digits.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetItem(ByVal intItem As Integer) As String
    Dim itmItem As ItemType
    itmItem = intItem
    Return itmItem.ToString
  End Function

  ''' <summary>
  ''' Halves the score, rounds down and subtracts 5. For example, 15 gives 7.5, floored to 7, minus
  ''' 5, which is 2; 8 and 9 both give -1; 10 gives 0. Floor rounds toward negative infinity, so a
  ''' score of -1 gives -1 - 5 = -6. The Double result is converted to Integer on return. TotalAC,
  ''' TotalInitForRound and the creature constructors below all feed their scores through this.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function AbilityMod(ByVal stat As Integer) As Integer
    Return Floor(stat / 2) - 5
  End Function

  ''' <summary>
  ''' Returns the TrapType name for a code, such as pit for 4. It gives None for 0 and digits for
  ''' codes past 8.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Function GetTrap(ByVal intTrap As Integer) As String
    Dim intTrapType As TrapType
    intTrapType = intTrap
    Return intTrapType.ToString
  End Function

  ''' <summary>
  ''' Bullet codes 10 to 15 follow the same order of calibres as the firearm codes 50 to 55 in
  ''' WeaponType, and the two ranges never overlap.
  ''' </summary>
  Public Enum MissleType
    bullet_9mm = 10
    bullet_45cal = 11
    bullet_50cal = 12
    bullet_556mm = 13
    bullet_762mm = 14
    bullet_12gauge = 15
  End Enum

  ''' <summary>
  ''' DrinkPotion switches on these codes. Water (4), like any unlisted value, falls into an empty
  ''' Case Else and has no effect.
  ''' </summary>
  Public Enum PotionType
    Healing = 1
    ExtraHealing = 2
    Poison = 3
    Water = 4
  End Enum

  ''' <summary>
  ''' Every slot is an untyped Object, so any item instance fits, and members such as acbonus are
  ''' resolved only at run time through late binding. Being a Structure, it is copied on assignment.
  ''' Avatar exposes it as the field Equipment, so slot changes act on the creature's own copy.
  ''' BackPack starts as Nothing until the Hero or Monster constructor creates the list.
  ''' </summary>
  <Serializable()> _
  Public Structure BodyLocations
    Dim Helmet As Object
    Dim Neck As Object
    Dim Cloak As Object
    Dim Girdle As Object
    Dim Armor As Object
    Dim LeftHand As Object
    Dim RightHand As Object
    Dim LeftRing As Object
    Dim RightRing As Object
    Dim Gloves As Object
    Dim Bracers As Object
    Dim Boots As Object
    Dim MissleWeapon As Object
    Dim Missles As Object
    Dim Tool As Object
    Dim BackPack As ArrayList
    Dim Barricade As Object
  End Structure

  ''' <summary>
  ''' Describes one attack: its name, display verb, to-hit bonus, damage range and poison flag.
  ''' Because it is a Structure, each entry copied from a template's AttackList into a new
  ''' creature's list is an independent value, so changing one creature's attack leaves the template
  ''' alone.
  ''' </summary>
  Public Structure MonsterAttackType
    Dim Name As String
    Dim Verb As String
    Dim Bonus As Integer
    Dim MinDamage As Integer
    Dim MaxDamage As Integer
    Dim Poison As Boolean
  End Structure

  ''' <summary>
  ''' Only None and Human exist. Hero.HeroRace uses this enum, while creature kinds are kept as text
  ''' in MonsterRace.
  ''' </summary>
  Public Enum Race
    None = 0
    Human = 1
  End Enum

  ''' <summary>
  ''' Codes start at 50, leaving 0 unused, which GetClass relies on to treat 0 as no class.
  ''' </summary>
  Public Enum PCClass
    Cop = 50
    Priest = 51
    Doctor = 52
    Engineer = 53
    Teacher = 54
    Firefighter = 55
    Journalist = 56
    Shopkeeper = 57
    Cabbie = 58
  End Enum


  ''' <summary>
  ''' Numbered 1 to 6 in this order. GetStat turns a number back into its name, and 0 has no member.
  ''' </summary>
  Public Enum PCStats
    strength = 1
    intelligence = 2
    wisdom = 3
    dexterity = 4
    constitution = 5
    charisma = 6
  End Enum

  ''' <summary>
  ''' There is no member for 0, so an Avatar whose Gender is still 0 counts as neither: GetGender
  ''' gives an empty string and GetPronoun gives it.
  ''' </summary>
  Public Enum Gender
    female = 1
    male = 2
  End Enum

  ''' <summary>
  ''' Sixteen colour codes, 0 to 15, stored as plain integers in Avatar.Color. NPC and ZD_Zombie set
  ''' theirs from this list, while Dog and Cat copy theirs from the template.
  ''' </summary>
  Public Enum ColorList
    Black = 0
    Navy = 1
    DarkGreen = 2
    Aquamarine = 3
    Maroon = 4
    Purple = 5
    Olive = 6
    LightGray = 7
    DarkGray = 8
    Blue = 9
    Green = 10
    Cyan = 11
    Red = 12
    Magenta = 13
    Yellow = 14
    White = 15
  End Enum

  ''' <summary>
  ''' Abstract base for every creature. The six E-prefixed properties are the effective ability
  ''' scores that the class reads (TotalAC uses EDexterity), and each subclass decides where they
  ''' are stored; Strength through Charisma are the base scores. Most members are plain stored
  ''' values without checks. Sociality clamps its value, TotalAC derives armour class from
  ''' equipment, and Walk with DoSpeedTick carries the movement logic.
  ''' </summary>
  <Serializable()> _
  <DebuggerStepThrough()> _
  Public MustInherit Class Avatar

    Public MustOverride Property EStrength() As Integer
    Public MustOverride Property EIntelligence() As Integer
    Public MustOverride Property EWisdom() As Integer
    Public MustOverride Property EDexterity() As Integer
    Public MustOverride Property EConstitution() As Integer
    Public MustOverride Property ECharisma() As Integer
    ''' <summary>
    ''' Both shown subclasses compute this as AbilityMod(EDexterity) plus Initiative.
    ''' </summary>
    Public MustOverride ReadOnly Property TotalInitForRound() As Integer

    Private strName As String

    Private intSkillPoints As Integer
    Property SkillPoints() As Integer
      Get
        Return intSkillPoints
      End Get
      Set(ByVal Value As Integer)
        intSkillPoints = Value
      End Set
    End Property

    Private strDescription As String
    Property Description() As String
      Get
        Return strDescription
      End Get
      Set(ByVal Value As String)
        strDescription = Value
      End Set
    End Property

    Public Sub New()
    End Sub

    Private bolDoCleanDeath As Boolean
    Property DoCleanDeath() As Boolean
      Get
        Return bolDoCleanDeath
      End Get
      Set(ByVal Value As Boolean)
        bolDoCleanDeath = Value
      End Set
    End Property

    ''' <summary>
    ''' Typed as Hero, so any Hero-derived creature (NPC, Dog, Cat, ZD_Zombie) can be recorded here,
    ''' but a Monster cannot.
    ''' </summary>
    Private heroAttacker As Hero
    Property Attacker() As Hero
      Get
        Return heroAttacker
      End Get
      Set(ByVal Value As Hero)
        heroAttacker = Value
      End Set
    End Property

    Private intAttacked As Integer
    Property Attacked() As Integer
      Get
        Return intAttacked
      End Get
      Set(ByVal Value As Integer)
        intAttacked = Value
      End Set
    End Property

    Private bolPassive As Boolean
    Property Passive() As Boolean
      Get
        Return bolPassive
      End Get
      Set(ByVal Value As Boolean)
        bolPassive = Value
      End Set
    End Property

    Private bolEating As Boolean
    Property Eating() As Boolean
      Get
        Return bolEating
      End Get
      Set(ByVal Value As Boolean)
        bolEating = Value
      End Set
    End Property

    Private itemEatThis As m_Items.Item
    Property EatThis() As m_Items.Item
      Get
        Return itemEatThis
      End Get
      Set(ByVal Value As m_Items.Item)
        itemEatThis = Value
      End Set
    End Property

    Private intListenBonus As Integer
    Property ListenBonus() As Integer
      Get
        Return intListenBonus
      End Get
      Set(ByVal Value As Integer)
        intListenBonus = Value
      End Set
    End Property

    Private strMoveSound As String
    Property MoveSound() As String
      Get
        Return strMoveSound
      End Get
      Set(ByVal Value As String)
        strMoveSound = Value
      End Set
    End Property

    Private bolFast As Boolean
    <Xml.Serialization.XmlElementAttribute(ElementName:="Fast")> _
      Property Fast() As Boolean
      Get
        Return bolFast
      End Get
      Set(ByVal Value As Boolean)
        bolFast = Value
      End Set
    End Property

    ''' <summary>
    ''' The base scores live in Short fields. Monster reads and writes them directly through its
    ''' E-properties, whereas Hero keeps separate effective copies that must be set alongside them.
    ''' </summary>
    Private intStr As Short
    Property Strength() As Short
      Get
        Return intStr
      End Get
      Set(ByVal Value As Short)
        intStr = Value
      End Set
    End Property

    Private intInt As Short
    Property Intelligence() As Short
      Get
        Return intInt
      End Get
      Set(ByVal Value As Short)
        intInt = Value
      End Set
    End Property

    Private intWis As Short
    Property Wisdom() As Short
      Get
        Return intWis
      End Get
      Set(ByVal Value As Short)
        intWis = Value
      End Set
    End Property

    Private intDex As Short
    Property Dexterity() As Short
      Get
        Return intDex
      End Get
      Set(ByVal Value As Short)
        intDex = Value
      End Set
    End Property

    Private intCon As Short
    Property Constitution() As Short
      Get
        Return intCon
      End Get
      Set(ByVal Value As Short)
        intCon = Value
      End Set
    End Property

    Private intCha As Short
    Property Charisma() As Short
      Get
        Return intCha
      End Get
      Set(ByVal Value As Short)
        intCha = Value
      End Set
    End Property

    ''' <summary>
    ''' Holds a Gender enum code as a Short. Its default of 0 matches no member, which is why
    ''' Monster.New rolls a value.
    ''' </summary>
    Private intGender As Short
    Property Gender() As Short
      Get
        Return intGender
      End Get
      Set(ByVal Value As Short)
        intGender = Value
      End Set
    End Property

    Private bolHasHands As Boolean
    Property HasHands() As Boolean
      Get
        Return bolHasHands
      End Get
      Set(ByVal Value As Boolean)
        bolHasHands = Value
      End Set
    End Property

    Private bolHasFeet As Boolean
    Property HasFeet() As Boolean
      Get
        Return bolHasFeet
      End Get
      Set(ByVal Value As Boolean)
        bolHasFeet = Value
      End Set
    End Property

    Private bolDead As Boolean
    Property Dead() As Boolean
      Get
        Return bolDead
      End Get
      Set(ByVal Value As Boolean)
        bolDead = Value
      End Set
    End Property

    Private intNaturalArmor As Short
    Property NaturalArmor() As Short
      Get
        Return intNaturalArmor
      End Get
      Set(ByVal Value As Short)
        intNaturalArmor = Value
      End Set
    End Property

    Private intSight As Short
    Property Sight() As Short
      Get
        Return intSight
      End Get
      Set(ByVal Value As Short)
        intSight = Value
      End Set
    End Property

    Private intDarkVision As Short
    Property DarkVision() As Short
      Get
        Return intDarkVision
      End Get
      Set(ByVal Value As Short)
        intDarkVision = Value
      End Set
    End Property

    Private intCharmResist As Short
    Property CharmResist() As Short
      Get
        Return intCharmResist
      End Get
      Set(ByVal Value As Short)
        intCharmResist = Value
      End Set
    End Property

    Private intSleepResist As Short
    Property SleepResist() As Short
      Get
        Return intSleepResist
      End Get
      Set(ByVal Value As Short)
        intSleepResist = Value
      End Set
    End Property

    ''' <summary>
    ''' Hero.DrinkPotion sets this flag together with PoisonDuration when a poison potion is drunk.
    ''' PoisonResistance is a separate stored value that no method in this module reads.
    ''' </summary>
    Private bolPoisoned As Boolean
    Property Poisoned() As Boolean
      Get
        Return bolPoisoned
      End Get
      Set(ByVal Value As Boolean)
        bolPoisoned = Value
      End Set
    End Property

    Private intPoisonDuration As Short
    Property PoisonDuration() As Short
      Get
        Return intPoisonDuration
      End Get
      Set(ByVal Value As Short)
        intPoisonDuration = Value
      End Set
    End Property

    Private intPoisonResistance As Short
    Property PoisonResistance() As Short
      Get
        Return intPoisonResistance
      End Get
      Set(ByVal Value As Short)
        intPoisonResistance = Value
      End Set
    End Property

    Private bolConfused As Boolean
    Property Confused() As Boolean
      Get
        Return bolConfused
      End Get
      Set(ByVal Value As Boolean)
        bolConfused = Value
      End Set
    End Property

    Private intConfusionDuration As Short
    Property ConfusionDuration() As Short
      Get
        Return intConfusionDuration
      End Get
      Set(ByVal Value As Short)
        intConfusionDuration = Value
      End Set
    End Property

    Private bolAutoWalk As Boolean
    Property AutoWalk() As Boolean
      Get
        Return bolAutoWalk
      End Get
      Set(ByVal Value As Boolean)
        bolAutoWalk = Value
      End Set
    End Property

    Private bolSleeping As Boolean
    Property Sleeping() As Boolean
      Get
        Return bolSleeping
      End Get
      Set(ByVal Value As Boolean)
        bolSleeping = Value
      End Set
    End Property

    Private intSleepDuration As Short
    Property SleepDuration() As Short
      Get
        Return intSleepDuration
      End Get
      Set(ByVal Value As Short)
        intSleepDuration = Value
      End Set
    End Property

    Private bolIsInvisible As Boolean
    Property Invisible() As Boolean
      Get
        Return bolIsInvisible
      End Get
      Set(ByVal Value As Boolean)
        bolIsInvisible = Value
      End Set
    End Property

    ''' <summary>
    ''' The property is Integer but the backing field is Short, so under VB's default overflow
    ''' checking, setting a value outside -32768 to 32767 raises an OverflowException. The same
    ''' holds for HitDie, HP, CurrentHP, AC, Initiative, Color and the location properties that
    ''' follow.
    ''' </summary>
    Private intGP As Short
    Property GP() As Integer
      Get
        Return intGP
      End Get
      Set(ByVal Value As Integer)
        intGP = Value
      End Set
    End Property

    Private intHitDie As Short
    Property HitDie() As Integer
      Get
        Return intHitDie
      End Get
      Set(ByVal Value As Integer)
        intHitDie = Value
      End Set
    End Property

    Private intHitPoints As Short
    Property HP() As Integer
      Get
        Return intHitPoints
      End Get
      Set(ByVal Value As Integer)
        intHitPoints = Value
      End Set
    End Property

    Private intCurrentHP As Short
    Property CurrentHP() As Integer
      Get
        Return intCurrentHP
      End Get
      Set(ByVal Value As Integer)
        intCurrentHP = Value
      End Set
    End Property

    Private intAC As Short
    Property AC() As Integer
      Get
        Return intAC
      End Get
      Set(ByVal value As Integer)
        intAC = value
      End Set
    End Property

    ''' <summary>
    ''' Starts from 10 and adds the acbonus of whatever is held in either hand. It then adds natural
    ''' armour and the six worn slots, and finally the Dexterity modifier from EDexterity. The neck,
    ''' ring, girdle, missile and tool slots are not counted, and the stored AC property is not
    ''' used. Example: a left-hand item with acbonus 1, armour with 3, NaturalArmor 0 and EDexterity
    ''' 14 give 10 + 1 + 3 + 2 = 16.
    ''' </summary>
    ReadOnly Property TotalAC() As Integer
      Get
        Dim sReturnAC As Short = 10
        Dim intArmorAC As Short
        ' Each slot is an Object, so acbonus is looked up by late binding at run time. An item in
        ' a slot that has no such member fails here rather than at compile time.
        If Not Equipment.LeftHand Is Nothing Then sReturnAC += Equipment.LeftHand.acbonus
        If Not Equipment.RightHand Is Nothing Then sReturnAC += Equipment.RightHand.acbonus
        intArmorAC += intNaturalArmor
        If Not Equipment.Helmet Is Nothing Then intArmorAC += Equipment.Helmet.acbonus
        If Not Equipment.Cloak Is Nothing Then intArmorAC += Equipment.Cloak.acbonus
        If Not Equipment.Armor Is Nothing Then intArmorAC += Equipment.Armor.acbonus
        If Not Equipment.Gloves Is Nothing Then intArmorAC += Equipment.Gloves.acbonus
        If Not Equipment.Bracers Is Nothing Then intArmorAC += Equipment.Bracers.acbonus
        If Not Equipment.Boots Is Nothing Then intArmorAC += Equipment.Boots.acbonus
        sReturnAC += intArmorAC
        sReturnAC += AbilityMod(EDexterity)
        Return sReturnAC
      End Get
    End Property

    ''' <summary>
    ''' Dog and Cat store their Dexterity modifier here and ZD_Zombie stores its Wisdom modifier;
    ''' TotalInitForRound adds the Dexterity modifier on top.
    ''' </summary>
    Private intInitiative As Short
    Property Initiative() As Integer
      Get
        Return intInitiative
      End Get
      Set(ByVal Value As Integer)
        intInitiative = Value
      End Set
    End Property

    Private intAvatarColor As Short
    Property Color() As Integer
      Get
        Return intAvatarColor
      End Get
      Set(ByVal Value As Integer)
        intAvatarColor = Value
      End Set
    End Property

    ''' <summary>
    ''' Map position. Walk changes LocX and LocY on every map mode except overland, and it never
    ''' touches LocZ.
    ''' </summary>
    Private intX, intY, intZ As Short
    Property LocX() As Integer
      Get
        Return intX
      End Get
      Set(ByVal Value As Integer)
        intX = Value
      End Set
    End Property

    Property LocY() As Integer
      Get
        Return intY
      End Get
      Set(ByVal Value As Integer)
        intY = Value
      End Set
    End Property

    Property LocZ() As Integer
      Get
        Return intZ
      End Get
      Set(ByVal Value As Integer)
        intZ = Value
      End Set
    End Property

    ''' <summary>
    ''' Walk copies LocX and LocY here before each step it takes, including overland steps and
    ''' direction 5, where LocX and LocY stay the same. After such a step, old and current positions
    ''' are equal.
    ''' </summary>
    Private intOldX, intOldY As Short
    Property OldLocX() As Integer
      Get
        Return intOldX
      End Get
      Set(ByVal Value As Integer)
        intOldX = Value
      End Set
    End Property

    Property OldLocY() As Integer
      Get
        Return intOldY
      End Get
      Set(ByVal Value As Integer)
        intOldY = Value
      End Set
    End Property

    ''' <summary>
    ''' A second coordinate pair that Walk moves instead of LocX and LocY when the global hero is
    ''' Overland.
    ''' </summary>
    Private intOverX, intOverY As Short
    Property OverX() As Short
      Get
        Return intOverX
      End Get
      Set(ByVal Value As Short)
        intOverX = Value
      End Set
    End Property

    Property OverY() As Short
      Get
        Return intOverY
      End Get
      Set(ByVal Value As Short)
        intOverY = Value
      End Set
    End Property

    Private bolOverland As Boolean
    Property Overland() As Boolean
      Get
        Return bolOverland
      End Get
      Set(ByVal Value As Boolean)
        bolOverland = Value
      End Set
    End Property


    Private bolInTown As Boolean
    Property InTown() As Boolean
      Get
        Return bolInTown
      End Get
      Set(ByVal Value As Boolean)
        bolInTown = Value
      End Set
    End Property

    Private bolTerrainZoom As Boolean
    Property TerrainZoom() As Boolean
      Get
        Return bolTerrainZoom
      End Get
      Set(ByVal Value As Boolean)
        bolTerrainZoom = Value
      End Set
    End Property

    Private intTown As Towns.Town = -1
    Property Town() As Integer
      Get
        Return intTown
      End Get
      Set(ByVal Value As Integer)
        intTown = Value
      End Set
    End Property

    ''''''' BODY LOCATIONS

    Public Equipment As BodyLocations
    Public Feats As New List(Of m_Feats.Feat)
    '''''''Grapple Stuff
    Private intGrappleState As GrappleState
    Property GrappleState() As GrappleState
      Get
        Return intGrappleState
      End Get
      Set(ByVal Value As GrappleState)
        intGrappleState = Value
      End Set
    End Property

    ''' <summary>
    ''' Holds the other party of a grapple as an untyped Object, so any creature or value fits;
    ''' GrappleState records which role this creature plays.
    ''' </summary>
    Private heroGrapplePartner As Object
    Property GrapplePartner() As Object
      Get
        Return heroGrapplePartner
      End Get
      Set(ByVal Value As Object)
        heroGrapplePartner = Value
      End Set
    End Property

    ''' <summary>
    ''' Despair is the running value, OldDespair keeps a previous value for comparison, and the five
    ''' Despair_...ThisTurn counters tally what the creature saw or suffered in the current turn.
    ''' They are plain stored counters with no reset logic of their own.
    ''' </summary>
    Private intDespair As Integer
    Property Despair() As Integer
      Get
        Return intDespair
      End Get
      Set(ByVal Value As Integer)
        intDespair = Value
      End Set
    End Property

    Private intOldDespair As Integer
    Private intDespair_ZombiesNearSeenThisTurn As Integer
    Private intDespair_ZombiesFarSeenThisTurn As Integer
    Private intDespair_DeadSeenThisTurn As Integer
    Private intDespair_DamageTakenThisTurn As Integer
    Private intDespair_AliveSeenThisTurn As Integer

    ''' <summary>
    ''' Infection state and the three saving-throw values are plain stored integers. NPC starts with
    ''' Infected False and InfectionLevel 0.
    ''' </summary>
    Private bolInfected As Boolean
    Private intInfectionLevel As Integer
    Private intReflexSave As Integer
    Private intFortitudeSave As Integer
    Private intWillSave As Integer

    Property ReflexSave() As Integer
      Get
        Return intReflexSave
      End Get
      Set(ByVal Value As Integer)
        intReflexSave = Value
      End Set
    End Property

    Property WillSave() As Integer
      Get
        Return intWillSave
      End Get
      Set(ByVal Value As Integer)
        intWillSave = Value
      End Set
    End Property

    Property FortitudeSave() As Integer
      Get
        Return intFortitudeSave
      End Get
      Set(ByVal Value As Integer)
        intFortitudeSave = Value
      End Set
    End Property

    Property Infected() As Boolean
      Get
        Return bolInfected
      End Get
      Set(ByVal Value As Boolean)
        bolInfected = Value
      End Set
    End Property

    Property InfectionLevel() As Integer
      Get
        Return intInfectionLevel
      End Get
      Set(ByVal Value As Integer)
        intInfectionLevel = Value
      End Set
    End Property

    Property Despair_ZombiesNearSeenThisTurn() As Integer
      Get
        Return intDespair_ZombiesNearSeenThisTurn
      End Get
      Set(ByVal Value As Integer)
        intDespair_ZombiesNearSeenThisTurn = Value
      End Set
    End Property

    Property Despair_ZombiesFarSeenThisTurn() As Integer
      Get
        Return intDespair_ZombiesFarSeenThisTurn
      End Get
      Set(ByVal Value As Integer)
        intDespair_ZombiesFarSeenThisTurn = Value
      End Set
    End Property

    Property Despair_DeadSeenThisTurn() As Integer
      Get
        Return intDespair_DeadSeenThisTurn
      End Get
      Set(ByVal Value As Integer)
        intDespair_DeadSeenThisTurn = Value
      End Set
    End Property

    Property Despair_AliveSeenThisTurn() As Integer
      Get
        Return intDespair_AliveSeenThisTurn
      End Get
      Set(ByVal Value As Integer)
        intDespair_AliveSeenThisTurn = Value
      End Set
    End Property

    Property OldDespair() As Integer
      Get
        Return intOldDespair
      End Get
      Set(ByVal Value As Integer)
        intOldDespair = Value
      End Set
    End Property

    Property Despair_DamageTakenThisTurn() As Integer
      Get
        Return intDespair_DamageTakenThisTurn
      End Get
      Set(ByVal Value As Integer)
        intDespair_DamageTakenThisTurn = Value
      End Set
    End Property

    Private bolSeenThisTurn As Boolean
    Property SeenThisTurn() As Boolean
      Get
        Return bolSeenThisTurn
      End Get
      Set(ByVal Value As Boolean)
        bolSeenThisTurn = Value
      End Set
    End Property

    ''' <summary>
    ''' Speed is how many calls DoSpeedTick skips between moves, and SpeedTick is its running
    ''' counter.
    ''' </summary>
    Private intSpeed As Integer
    Private intSpeedTick As Integer
    Private intDeterioration As Integer

    Property Speed() As Integer
      Get
        Return intSpeed
      End Get
      Set(ByVal Value As Integer)
        intSpeed = Value
      End Set
    End Property

    Property SpeedTick() As Integer
      Get
        Return intSpeedTick
      End Get
      Set(ByVal Value As Integer)
        intSpeedTick = Value
      End Set
    End Property

    ''' <summary>
    ''' Returns True once every Speed + 1 calls. With Speed 0, the counter already equals Speed, so
    ''' every call returns True. With Speed 1, the first call raises the counter to 1 and returns
    ''' False, and the second finds it equal, resets it to 0 and returns True. Speed 2 acts on every
    ''' third call. The Else branch has no Return, so it yields Boolean's default, False. The
    ''' counter starts at 0 and only rises, so a Speed of -1 is never matched unless SpeedTick is
    ''' set from outside.
    ''' </summary>
    Function DoSpeedTick() As Boolean
      If intSpeedTick = intSpeed Then
        intSpeedTick = 0
        Return True
      Else
        intSpeedTick += 1
      End If
    End Function

    Property Deterioration() As Integer
      Get
        Return intDeterioration
      End Get
      Set(ByVal Value As Integer)
        intDeterioration = Value
      End Set
    End Property

    ''' <summary>
    ''' Set to 1 by Hero.New and NPC, and copied from the template by Dog, Cat and ZD_Zombie.
    ''' </summary>
    Private sZombiePriority As Single
    Property ZombiePriority() As Single
      Get
        Return sZombiePriority
      End Get
      Set(ByVal Value As Single)
        sZombiePriority = Value
      End Set
    End Property

    'Monster type
    Private bolSimpleAttack As Boolean
    ''' <summary>
    ''' ZD_Zombie sets this to True regardless of its template, while Dog and Cat copy the
    ''' template's value.
    ''' </summary>
    Property SimpleAttack() As Boolean
      Get
        Return bolSimpleAttack
      End Get
      Set(ByVal Value As Boolean)
        bolSimpleAttack = Value
      End Set
    End Property

    Private bolTriggerDespair As Boolean
    ''' <summary>
    ''' Of the creature classes here, only ZD_Zombie copies this flag from its template.
    ''' </summary>
    Property CauseDespair() As Boolean
      Get
        Return bolTriggerDespair
      End Get
      Set(ByVal Value As Boolean)
        bolTriggerDespair = Value
      End Set
    End Property

    Private intSociality As Integer
    ''' <summary>
    ''' The setter stores the value, then reads it back through the getter and clamps it to 0..100,
    ''' so 130 becomes 100 and -5 becomes 0. Each constructor below relies on this to bound its
    ''' random sociality roll.
    ''' </summary>
    Property Sociality() As Integer
      Get
        Return intSociality
      End Get
      Set(ByVal Value As Integer)
        intSociality = Value
        Select Case Sociality
          Case Is < 0 : intSociality = 0
          Case Is > 100 : intSociality = 100
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Moves one square in a numeric-keypad direction: 8 is Y - 1, 2 is Y + 1, 4 is X - 1, 6 is X +
    ''' 1, and the corners combine both, while 5 or any other value leaves the position alone. The
    ''' step happens only when DoSpeedTick returns True. The global hero's mode, not this
    ''' creature's, decides which coordinates change: LocX and LocY in town, on zoomed terrain and
    ''' on the default map, or OverX and OverY overland.
    ''' </summary>
    Sub Walk(ByVal direction As Integer)
      If DoSpeedTick() Then
        OldLocX = LocX : OldLocY = LocY
        ' The in-town, zoomed-terrain and default branches apply identical offsets to LocX and
        ' LocY. They differ only in which of Globals.m_Hero's flags selected them, checked in the
        ' order InTown, TerrainZoom, Overland.
        If Globals.m_Hero.InTown Then
          Select Case direction
            Case 1
              LocX -= 1 : LocY += 1
            Case 2
              LocY += 1
            Case 3
              LocX += 1 : LocY += 1
            Case 4 : LocX -= 1
            Case 5
            Case 6 : LocX += 1
            Case 7
              LocX -= 1 : LocY -= 1
            Case 8
              LocY -= 1
            Case 9
              LocX += 1 : LocY -= 1
          End Select
        Else
          If Globals.m_Hero.TerrainZoom Then
            Select Case direction
              Case 1 : LocX = LocX - 1 : LocY = LocY + 1
              Case 2 : LocY = LocY + 1
              Case 3 : LocX = LocX + 1 : LocY = LocY + 1
              Case 4 : LocX = LocX - 1
              Case 5
              Case 6 : LocX = LocX + 1
              Case 7 : LocX = LocX - 1 : LocY = LocY - 1
              Case 8 : LocY = LocY - 1
              Case 9 : LocX = LocX + 1 : LocY = LocY - 1
            End Select
          ElseIf Globals.m_Hero.Overland Then
            Select Case direction
              Case 1 : OverX = OverX - 1 : OverY = OverY + 1
              Case 2 : OverY = OverY + 1
              Case 3 : OverX = OverX + 1 : OverY = OverY + 1
              Case 4 : OverX = OverX - 1
              Case 5
              Case 6 : OverX = OverX + 1
              Case 7 : OverX = OverX - 1 : OverY = OverY - 1
              Case 8 : OverY = OverY - 1
              Case 9 : OverX = OverX + 1 : OverY = OverY - 1
            End Select
          Else
            Select Case direction
              Case 1 : LocX = LocX - 1 : LocY = LocY + 1
              Case 2 : LocY = LocY + 1
              Case 3 : LocX = LocX + 1 : LocY = LocY + 1
              Case 4 : LocX = LocX - 1
              Case 5
              Case 6 : LocX = LocX + 1
              Case 7 : LocX = LocX - 1 : LocY = LocY - 1
              Case 8 : LocY = LocY - 1
              Case 9 : LocX = LocX + 1 : LocY = LocY - 1
            End Select
          End If
        End If
      End If
    End Sub


    Sub ResistPoison()

    End Sub

  End Class

  ''' <summary>
  ''' XmlRoot names the element Hero when XmlSerializer writes or reads this class. Hero keeps its
  ''' effective ability scores in its own fields, apart from the base scores in Avatar, so the two
  ''' sets can differ. NPC, Dog, Cat and ZD_Zombie derive from it, and their constructors copy each
  ''' base score into its effective score.
  ''' </summary>
  <Xml.Serialization.XmlRoot(ElementName:="Hero")> _
  Public Class Hero : Inherits Avatar


    ''' <summary>
    ''' Each effective score lives only in its intEff field, which starts at 0. Setting Strength
    ''' does not change EStrength, so code that changes a base score must set the matching effective
    ''' score as well, as the constructors below do.
    ''' </summary>
    Public Overrides Property EStrength() As Integer
      Get
        Return intEffStrength
      End Get
      Set(ByVal Value As Integer)
        intEffStrength = Value
      End Set
    End Property
    Public Overrides Property EIntelligence() As Integer
      Get
        Return intEffIntelligence
      End Get
      Set(ByVal Value As Integer)
        intEffIntelligence = Value
      End Set
    End Property
    Public Overrides Property EWisdom() As Integer
      Get
        Return intEffWisdom
      End Get
      Set(ByVal Value As Integer)
        intEffWisdom = Value
      End Set
    End Property
    Public Overrides Property EDexterity() As Integer
      Get
        Return intEffDexterity
      End Get
      Set(ByVal Value As Integer)
        intEffDexterity = Value
      End Set
    End Property
    Public Overrides Property EConstitution() As Integer
      Get
        Return intEffConstitution
      End Get
      Set(ByVal Value As Integer)
        intEffConstitution = Value
      End Set
    End Property
    Public Overrides Property ECharisma() As Integer
      Get
        Return intEffCharisma
      End Get
      Set(ByVal Value As Integer)
        intEffCharisma = Value
      End Set
    End Property

    ''' <summary>
    ''' Adds the Dexterity modifier to Initiative. Dog and Cat already store AbilityMod(EDexterity)
    ''' in Initiative, so a Dexterity of 14 gives Initiative 2 and a total of 4.
    ''' </summary>
    Public Overrides ReadOnly Property TotalInitForRound() As Integer
      Get
        Return AbilityMod(EDexterity) + Initiative
      End Get
    End Property


    Private intRace As String
    Public Property HeroRace() As Race
      Get
        Return intRace
      End Get
      Set(ByVal Value As Race)
        intRace = Value
      End Set
    End Property

    Private intClass As PCClass
    Property HeroClass() As PCClass
      Get
        Return intClass
      End Get
      Set(ByVal Value As PCClass)
        intClass = Value
      End Set
    End Property

    Private strName As String
    Property Name() As String
      Get
        Return strName
      End Get
      Set(ByVal Value As String)
        strName = Value
      End Set
    End Property

    Private intTotalLevels As Integer
    Property TotalLevels() As Integer
      Get
        Return intTotalLevels
      End Get
      Set(ByVal Value As Integer)
        intTotalLevels = Value
      End Set
    End Property

    Private intWeapons As Integer
    ''' <summary>
    ''' Holds a weapon code as a plain Integer, the same form GetWeapon takes.
    ''' </summary>
    Property Weapontype() As Integer
      Get
        Return intWeapons
      End Get
      Set(ByVal Value As Integer)
        intWeapons = Value
      End Set
    End Property

    Private intBaseAttackBonus As Integer
    Property BaseAtkBonus() As Integer
      Get
        Return intBaseAttackBonus
      End Get
      Set(ByVal Value As Integer)
        intBaseAttackBonus = Value
      End Set
    End Property

    Private intArmor As Integer
    Property ArmorType() As Integer
      Get
        Return intArmor
      End Get
      Set(ByVal Value As Integer)
        intArmor = Value
      End Set
    End Property

    Private intMiscACMod As Integer
    Property MiscACMod() As Integer
      Get
        Return intMiscACMod
      End Get
      Set(ByVal Value As Integer)
        intMiscACMod = Value
      End Set
    End Property


    Private intTurnCount As Integer
    Property TurnCount() As Integer
      Get
        Return intTurnCount
      End Get
      Set(ByVal Value As Integer)
        intTurnCount = Value
      End Set
    End Property

    Private intTurnCountAtDungeonLevelChange As Integer
    Property TurnCountAtDungeonLevelChange() As Integer
      Get
        Return intTurnCountAtDungeonLevelChange
      End Get
      Set(ByVal Value As Integer)
        intTurnCountAtDungeonLevelChange = Value
      End Set
    End Property

    Private intTotalKills As Integer
    Property TotalKills() As Integer
      Get
        Return intTotalKills
      End Get
      Set(ByVal Value As Integer)
        intTotalKills = Value
      End Set
    End Property

    Private intXP As Integer
    Property XP() As Integer
      Get
        Return intXP
      End Get
      Set(ByVal Value As Integer)
        intXP = Value
      End Set
    End Property

    Private intDeepestLevel As Integer
    Property DeepestLevel() As Integer
      Get
        Return intDeepestLevel
      End Get
      Set(ByVal Value As Integer)
        intDeepestLevel = Value
      End Set
    End Property

    Private intCurrentLevel As Integer
    Property CurrentLevel() As Integer
      Get
        Return intCurrentLevel
      End Get
      Set(ByVal Value As Integer)
        intCurrentLevel = Value
      End Set
    End Property

    Private strKilledBy As String
    Property KilledBy() As String
      Get
        Return strKilledBy
      End Get
      Set(ByVal Value As String)
        strKilledBy = Value
      End Set
    End Property

    Private intFlight As Integer
    Property Flight() As Integer
      Get
        Return intFlight
      End Get
      Set(ByVal Value As Integer)
        intFlight = Value
      End Set
    End Property

    Private intEnergy As Integer
    Property Energy() As Integer
      Get
        Return intEnergy
      End Get
      Set(ByVal Value As Integer)
        intEnergy = Value
      End Set
    End Property

    Private intCurrEnergy As Integer
    Property CurrentEnergy() As Integer
      Get
        Return intCurrEnergy
      End Get
      Set(ByVal Value As Integer)
        intCurrEnergy = Value
      End Set
    End Property

    Private intEffStrength As Integer
    Private intEffIntelligence As Integer
    Private intEffWisdom As Integer
    Private intEffDexterity As Integer
    Private intEffConstitution As Integer
    Private intEffCharisma As Integer
    Private intStrMods As Integer
    Private intIntMods As Integer
    Private intWisMods As Integer
    Private intDexMods As Integer
    Private intConMods As Integer
    Private intChaMods As Integer
    Private intLuck As Integer
    Private alSkills As New ArrayList

    Property StrMods() As Integer
      Get
        Return intStrMods
      End Get
      Set(ByVal Value As Integer)
        intStrMods = Value
      End Set
    End Property

    Property IntMods() As Integer
      Get
        Return intIntMods
      End Get
      Set(ByVal Value As Integer)
        intIntMods = Value
      End Set
    End Property

    Property WisMods() As Integer
      Get
        Return intWisMods
      End Get
      Set(ByVal Value As Integer)
        intWisMods = Value
      End Set
    End Property

    Property DexMods() As Integer
      Get
        Return intDexMods
      End Get
      Set(ByVal Value As Integer)
        intDexMods = Value
      End Set
    End Property

    Property ConMods() As Integer
      Get
        Return intConMods
      End Get
      Set(ByVal Value As Integer)
        intConMods = Value
      End Set
    End Property

    Property ChaMods() As Integer
      Get
        Return intChaMods
      End Get
      Set(ByVal Value As Integer)
        intChaMods = Value
      End Set
    End Property

    Property Luck() As Integer
      Get
        Return intLuck
      End Get
      Set(ByVal Value As Integer)
        intLuck = Value
      End Set
    End Property

    Property Skills() As ArrayList
      Get
        Return alSkills
      End Get
      Set(ByVal Value As ArrayList)
        alSkills = Value
      End Set
    End Property

    ''' <summary>
    ''' Builds the creature's name for messages. For the global hero it gives you, or your when the
    ''' your flag is True. For any other creature it gives the followed by MonsterRace, with 's
    ''' appended when your is True, so a zombie gives the zombie or the zombie's. If MonsterRace is
    ''' empty, the text is the followed by a space, which Trim cuts to the.
    ''' </summary>
    Public ReadOnly Property DescribeSelf(Optional ByVal upcap As Boolean = False, Optional ByVal your As Boolean = False) As String
      Get
        Dim strMonsterName As String = ""
        ' Compared by reference, so only the exact object held in Globals.m_Hero is called you;
        ' another Hero with the same data is described by its race.
        If Me Is Globals.m_Hero Then
          Select Case your
            Case False : strMonsterName = "you"
            Case True : strMonsterName = "your"
          End Select
        Else
          strMonsterName = "the " & strRace
          Select Case your
            Case True : strMonsterName &= "'s"
          End Select
        End If
        Select Case upcap
          ' Raises the first character and lowers all the rest, so the zombie's becomes The
          ' zombie's and any capitals inside the race text are lost.
          Case True : strMonsterName = strMonsterName.Substring(0, 1).ToUpper & strMonsterName.Substring(1, strMonsterName.Length - 1).ToLower
        End Select
        Return Trim(strMonsterName)
      End Get
    End Property

    ''' <summary>
    ''' Sets the defaults every Hero-derived creature starts from, since the NPC, Dog, Cat and
    ''' ZD_Zombie constructors run this one first. The effective scores are copied from the base
    ''' scores, which still hold their default 0 here, so every effective score starts at 0 until a
    ''' subclass or caller sets it.
    ''' </summary>
    Public Sub New()
      TurnCount = 0
      Sight = 10
      TotalLevels = 1
      CurrentLevel = 0
      DeepestLevel = 0
      GP = 0
      ZombiePriority = 1
      ' Skills already holds a list because field initialisers run before the constructor body, so
      ' BaselineSkills can add to it straight away.
      BaselineSkills()
      ' Equipment is a field holding a Structure, so this assignment updates the creature's own
      ' copy. The compiler would reject the same assignment if Equipment were a property.
      Equipment.BackPack = New ArrayList
      EStrength = Strength
      EIntelligence = Intelligence
      EWisdom = Wisdom
      EDexterity = Dexterity
      EConstitution = Constitution
      ECharisma = Charisma
      ' Observed starts False here, and Monster.New resets its own Observed the same way.
      Observed = False
      HasHands = True
      HasFeet = True
    End Sub

    ''' <summary>
    ''' Applies a potion by its PotionType code. Healing adds one RND.Next(1, 8) roll and
    ''' ExtraHealing adds two, each capped at HP. Poison sets Poisoned, takes away part of the
    ''' current HP and sets PoisonDuration. Any other code does nothing.
    ''' </summary>
    Public Sub DrinkPotion(ByVal intPotion As Integer)
      Select Case intPotion
        Case PotionType.Healing
          CurrentHP += RND.Next(1, 8)
          ' The cap is checked after adding: CurrentHP 10 with HP 12 plus a roll of 5 gives 15,
          ' which is then cut back to 12.
          If CurrentHP > HP Then CurrentHP = HP
        Case PotionType.ExtraHealing
          CurrentHP += RND.Next(1, 8)
          CurrentHP += RND.Next(1, 8)
          If CurrentHP > HP Then CurrentHP = HP
        Case PotionType.Poison
          Poisoned = True
          ' This uses integer division, so with CurrentHP 9 the upper bound passed to RND.Next
          ' is 4. It is at least 1, so at 1 HP the loss is 1.
          CurrentHP -= RND.Next(1, Max(1, CurrentHP \ 2))
          ' Only the poison path sets Dead, and a CurrentHP of exactly 0 counts as dead.
          If CurrentHP <= 0 Then Dead = True
          ' PoisonDuration is a count of turns, which CheckForPoison counts down.
          PoisonDuration = RND.Next(2, 8)
        Case Else
      End Select
    End Sub

    ''' <summary>
    ''' Gives the creature new Search, Listen and Spot skill objects. Each call adds three new
    ''' objects, so calling it a second time would leave duplicates in Skills.
    ''' </summary>
    Private Sub BaselineSkills()
      With Skills
        .Add(New Skills.Search)
        .Add(New Skills.Listen)
        .Add(New Skills.Spot)
      End With
    End Sub


    ''' <summary>
    ''' CR multiplies the hit-die roll in the HP formulas of NPC, Dog, Cat and ZD_Zombie. The
    ''' product is a Single and is rounded when stored into the Integer HP.
    ''' </summary>
    Dim sCR As Single
    Property CR() As Single
      Get
        Return sCR
      End Get
      Set(ByVal Value As Single)
        sCR = Value
      End Set
    End Property

    ''' <summary>
    ''' DescribeSelf builds the name of any creature other than the global hero from this text.
    ''' </summary>
    Dim strRace As String
    Property MonsterRace() As String
      Get
        Return strRace
      End Get
      Set(ByVal Value As String)
        strRace = Value
      End Set
    End Property

    Dim intNumber As Integer
    Property Number() As Integer
      Get
        Return intNumber
      End Get
      Set(ByVal Value As Integer)
        intNumber = Value
      End Set
    End Property

    ''' <summary>
    ''' NPC sets this to H, and Dog, Cat and ZD_Zombie copy it from their templates.
    ''' </summary>
    Dim strChar As String
    Property Character() As String
      Get
        Return strChar
      End Get
      Set(ByVal Value As String)
        strChar = Value
      End Set
    End Property

    Dim intDestX As Integer
    Property DestX() As Integer
      Get
        Return intDestX
      End Get
      Set(ByVal Value As Integer)
        intDestX = Value
      End Set
    End Property

    Dim intDestY As Integer
    Property DestY() As Integer
      Get
        Return intDestY
      End Get
      Set(ByVal Value As Integer)
        intDestY = Value
      End Set
    End Property

    ''' <summary>
    ''' Both the Hero and Monster constructors reset this to False.
    ''' </summary>
    Dim bolObserved As Boolean
    Property Observed() As Boolean
      Get
        Return bolObserved
      End Get
      Set(ByVal Value As Boolean)
        bolObserved = Value
      End Set
    End Property

    Dim intFear As Integer
    Property Fear() As Integer
      Get
        Return intFear
      End Get
      Set(ByVal Value As Integer)
        intFear = Value
      End Set
    End Property

    Dim intAttacks As Integer
    Property Attacks() As Integer
      Get
        Return intAttacks
      End Get
      Set(ByVal Value As Integer)
        intAttacks = Value
      End Set
    End Property

    ''' <summary>
    ''' Holds boxed MonsterAttackType values. Dog, Cat and ZD_Zombie fill it by copying each entry
    ''' of their template's list.
    ''' </summary>
    Public AttackList As New ArrayList

    Dim strChatText As String
    Property Chat() As String
      Get
        Return strChatText
      End Get
      Set(ByVal Value As String)
        strChatText = Value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Monster has no separate effective scores: each E-property reads and writes the base score in
  ''' Avatar, so a change through either name shows up in both. Because it derives from Avatar
  ''' rather than Hero, it declares its own CR, MonsterRace, AttackList and the other creature
  ''' fields.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Class Monster : Inherits Avatar

    ''' <summary>
    ''' The Integer value is narrowed into the Short base field, so under default overflow checking
    ''' a value beyond Short range raises an OverflowException.
    ''' </summary>
    Public Overrides Property ECharisma() As Integer
      Get
        Return Charisma
      End Get
      Set(ByVal Value As Integer)
        Charisma = Value
      End Set
    End Property

    Public Overrides Property EConstitution() As Integer
      Get
        Return Constitution
      End Get
      Set(ByVal Value As Integer)
        Constitution = Value
      End Set
    End Property

    Public Overrides Property EDexterity() As Integer
      Get
        Return Dexterity
      End Get
      Set(ByVal Value As Integer)
        Dexterity = Value
      End Set
    End Property

    Public Overrides Property EIntelligence() As Integer
      Get
        Return Intelligence
      End Get
      Set(ByVal value As Integer)
        Intelligence = value
      End Set
    End Property

    Public Overrides Property EStrength() As Integer
      Get
        Return Strength
      End Get
      Set(ByVal value As Integer)
        Strength = value
      End Set
    End Property

    Public Overrides Property EWisdom() As Integer
      Get
        Return Wisdom
      End Get
      Set(ByVal value As Integer)
        Wisdom = value
      End Set
    End Property

    Public Overrides ReadOnly Property TotalInitForRound() As Integer
      Get
        Return AbilityMod(EDexterity) + Initiative
      End Get
    End Property

    Dim sCR As Single
    Property CR() As Single
      Get
        Return sCR
      End Get
      Set(ByVal Value As Single)
        sCR = Value
      End Set
    End Property

    Dim strRace As String
    Property MonsterRace() As String
      Get
        Return strRace
      End Get
      Set(ByVal Value As String)
        strRace = Value
      End Set
    End Property

    Dim intNumber As Integer
    Property Number() As Integer
      Get
        Return intNumber
      End Get
      Set(ByVal Value As Integer)
        intNumber = Value
      End Set
    End Property

    Dim strChar As String
    Property Character() As String
      Get
        Return strChar
      End Get
      Set(ByVal Value As String)
        strChar = Value
      End Set
    End Property

    Dim intDestX As Integer
    Property DestX() As Integer
      Get
        Return intDestX
      End Get
      Set(ByVal Value As Integer)
        intDestX = Value
      End Set
    End Property

    Dim intDestY As Integer
    Property DestY() As Integer
      Get
        Return intDestY
      End Get
      Set(ByVal Value As Integer)
        intDestY = Value
      End Set
    End Property

    Dim bolObserved As Boolean
    Property Observed() As Boolean
      Get
        Return bolObserved
      End Get
      Set(ByVal Value As Boolean)
        bolObserved = Value
      End Set
    End Property

    Dim intFear As Integer
    Property Fear() As Integer
      Get
        Return intFear
      End Get
      Set(ByVal Value As Integer)
        intFear = Value
      End Set
    End Property

    Dim intAttacks As Integer
    Property Attacks() As Integer
      Get
        Return intAttacks
      End Get
      Set(ByVal Value As Integer)
        intAttacks = Value
      End Set
    End Property

    Public AttackList As New ArrayList

    Dim strChatText As String
    Property Chat() As String
      Get
        Return strChatText
      End Get
      Set(ByVal Value As String)
        strChatText = Value
      End Set
    End Property

    ''' <summary>
    ''' Rolls the gender with RND.Next(1, 3); GetPronoun maps 1 and 2 to she and he and anything
    ''' else to it. Stats, HP and AttackList are left for the caller to fill. BackPack is created
    ''' here because BodyLocations leaves it Nothing.
    ''' </summary>
    Public Sub New()
      Observed = False
      Gender = CShort(RND.Next(1, 3))
      HasHands = True
      HasFeet = True
      Chat = "Apparently it has nothing to say."
      Equipment.BackPack = New ArrayList
    End Sub

  End Class

  ''' <summary>
  ''' A human with fixed stats, a baseball bat, and a random real name, sociality and hit points.
  ''' Hero.New runs first, then this constructor overwrites the stats and fills in the rest. Name
  ''' stays NPC while RealName holds the generated name, and Stranger starts True.
  ''' </summary>
  Public Class NPC : Inherits Hero

    Private bolStranger As Boolean
    Property Stranger() As Boolean
      Get
        Return bolStranger
      End Get
      Set(ByVal Value As Boolean)
        bolStranger = Value
      End Set
    End Property

    Private strGreeting As String
    Property Greeting() As String
      Get
        Return strGreeting
      End Get
      Set(ByVal Value As String)
        strGreeting = Value
      End Set
    End Property

    Private strRealName As String
    Property RealName() As String
      Get
        Return strRealName
      End Get
      Set(ByVal Value As String)
        strRealName = Value
      End Set
    End Property

    Public Sub New()
      ' Each base score is followed by its effective copy because Hero stores them apart. Scores
      ' of 8 give AbilityMod -1, and Constitution 10 gives 0.
      Strength = 8
      EStrength = Strength
      Intelligence = 8
      EIntelligence = Intelligence
      Wisdom = 8
      EWisdom = Wisdom
      Dexterity = 8
      EDexterity = Dexterity
      Constitution = 10
      EConstitution = Constitution
      Charisma = 8
      ECharisma = Charisma
      Name = "NPC"
      RealName = GenerateRandomName()
      Greeting = "Thank God, you're not one of them!"
      MonsterRace = "human"
      Character = "H"
      Color = ColorList.Aquamarine
      ZombiePriority = 1
      HasHands = True
      Passive = True
      ' Each NPC gets its own new BaseballBat object in the right hand, and TotalAC reads its
      ' acbonus at run time.
      Equipment.RightHand = New m_Weapons.BaseballBat
      CR = 1.0#
      ' 50 + (D100 - 50) is the D100 roll itself, which the Sociality setter then clamps to
      ' 0..100.
      Sociality = 50 + (Dice.D100 - 50)
      Infected = False
      InfectionLevel = 0
      HitDie = 6
      ' With CR 1.0 this is 12 plus one RND.Next(1, 6) roll. Unlike Dog, Cat and ZD_Zombie, no
      ' Constitution term is added.
      HP = 12 + (RND.Next(1, HitDie) * CR)
      CurrentHP = HP
      ' With Speed 0, DoSpeedTick returns True on every call, so the NPC steps each time Walk is
      ' called.
      Speed = 0
      Sight = 10
      Stranger = True
    End Sub

  End Class

  ''' <summary>
  ''' Builds a dog from the template that DataHandler.GetMonster returns for "dog". Fixed fields are
  ''' copied from the template, and sociality and hit points are rolled afresh for each instance.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Class Dog : Inherits Hero
    Public Sub New()
      ' Every following line reads from monDet, so the template must exist before a Dog can be
      ' built.
      Dim monDet As Hero = DataHandler.GetMonster("dog")
      MonsterRace = "dog"
      CR = monDet.CR
      ZombiePriority = monDet.ZombiePriority
      Color = monDet.Color
      Character = monDet.Character
      Sight = monDet.Sight
      Strength = monDet.Strength
      EStrength = Strength
      Intelligence = monDet.Intelligence
      EIntelligence = Intelligence
      Wisdom = monDet.Wisdom
      EWisdom = Wisdom
      Dexterity = monDet.Dexterity
      EDexterity = Dexterity
      Constitution = monDet.Constitution
      EConstitution = Constitution
      Charisma = monDet.Charisma
      ECharisma = Charisma
      ' A D100 roll plus the Charisma modifier, minus the template's Sociality, then clamped by
      ' the setter. A roll of 60, Charisma 12 (+1) and a template value of 20 give 41.
      Sociality = Dice.D100 + AbilityMod(ECharisma) - monDet.Sociality
      Fast = monDet.Fast
      Chat = monDet.Chat
      MoveSound = monDet.MoveSound
      HitDie = monDet.HitDie
      ' A hit-die roll times CR, plus twice the Constitution modifier. The Single result is
      ' rounded to an Integer on storage, with halves going to the even number: roll 3, CR 0.5 and
      ' Constitution 12 give 1.5 + 2 = 3.5, stored as 4.
      HP = (RND.Next(1, HitDie) * CR) + (AbilityMod(EConstitution) * 2)
      CurrentHP = HP
      Passive = True
      HasHands = monDet.HasHands
      AC = monDet.AC
      ' Initiative holds the Dexterity modifier, and TotalInitForRound adds the same modifier
      ' again.
      Initiative = AbilityMod(EDexterity)
      Attacks = monDet.Attacks
      SimpleAttack = monDet.SimpleAttack
      ' Each entry is unboxed into at and boxed again when added, so the dog gets its own copies
      ' of the attack structures.
      For Each at As m_ZeroDay.MonsterAttackType In monDet.AttackList
        AttackList.Add(at)
      Next
    End Sub
  End Class

  ''' <summary>
  ''' Built the same way as Dog, reading the cat template. The template key and the race text are
  ''' the only differences.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Class Cat : Inherits Hero
    Public Sub New()
      Dim monDet As Hero = DataHandler.GetMonster("cat")
      MonsterRace = "cat"
      CR = monDet.CR
      ZombiePriority = monDet.ZombiePriority
      Color = monDet.Color
      Character = monDet.Character
      Sight = monDet.Sight
      Strength = monDet.Strength
      EStrength = Strength
      Intelligence = monDet.Intelligence
      EIntelligence = Intelligence
      Wisdom = monDet.Wisdom
      EWisdom = Wisdom
      Dexterity = monDet.Dexterity
      EDexterity = Dexterity
      Constitution = monDet.Constitution
      EConstitution = Constitution
      Charisma = monDet.Charisma
      ECharisma = Charisma
      ' Same sociality rule as Dog: the template's value is subtracted from the roll, so a higher
      ' template value gives a lower sociality.
      Sociality = Dice.D100 + AbilityMod(ECharisma) - monDet.Sociality
      Fast = monDet.Fast
      Chat = monDet.Chat
      MoveSound = monDet.MoveSound
      HitDie = monDet.HitDie
      HP = (RND.Next(1, HitDie) * CR) + (AbilityMod(EConstitution) * 2)
      CurrentHP = HP
      HasHands = monDet.HasHands
      Passive = True
      AC = monDet.AC
      Initiative = AbilityMod(EDexterity)
      Attacks = monDet.Attacks
      SimpleAttack = monDet.SimpleAttack
      ' Copies each attack by value, as Dog does, so the cat's list is independent of the
      ' template's.
      For Each at As m_ZeroDay.MonsterAttackType In monDet.AttackList
        AttackList.Add(at)
      Next
    End Sub
  End Class

  ''' <summary>
  ''' Builds a zombie from the zombie template, with several differences from Dog and Cat. It adds
  ''' the template's Sociality instead of subtracting it and copies CauseDespair. It rolls Speed
  ''' from a table and chooses its colour from that Speed rather than the template. Initiative comes
  ''' from Wisdom, and SimpleAttack is set to True whatever the template says.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Class ZD_Zombie : Inherits Hero
    Public Sub New()
      Dim bOld As Boolean = False
      If bOld = False Then
        Dim monDet As Hero = DataHandler.GetMonster("zombie")
        MonsterRace = "zombie"
        CR = monDet.CR
        ZombiePriority = monDet.ZombiePriority
        Character = monDet.Character
        Sight = monDet.Sight
        Strength = monDet.Strength
        EStrength = Strength
        Intelligence = monDet.Intelligence
        EIntelligence = Intelligence
        Wisdom = monDet.Wisdom
        EWisdom = Wisdom
        Dexterity = monDet.Dexterity
        EDexterity = Dexterity
        Constitution = monDet.Constitution
        EConstitution = Constitution
        Charisma = monDet.Charisma
        ECharisma = Charisma
        ' The template value is added here, so a roll of 40, Charisma 6 (-2) and a template value
        ' of 10 give 48 before clamping.
        Sociality = Dice.D100 + AbilityMod(ECharisma) + monDet.Sociality
        CauseDespair = monDet.CauseDespair

        ' ZombieSpeeds(11) declares twelve slots, indices 0 to 11, each holding a Speed for
        ' DoSpeedTick. A Speed of 0 acts on every call, 1 on every second call and 2 on every
        ' third. Slot 0 holds -1.
        Dim ZombieSpeeds(11) As Integer
        ZombieSpeeds(0) = -1
        ZombieSpeeds(1) = 2
        ZombieSpeeds(2) = 2
        ZombieSpeeds(3) = 1
        ZombieSpeeds(4) = 1
        ZombieSpeeds(5) = 1
        ZombieSpeeds(6) = 0
        ZombieSpeeds(7) = 1
        ZombieSpeeds(8) = 1
        ZombieSpeeds(9) = 1
        ZombieSpeeds(10) = 2
        ZombieSpeeds(11) = 2
        ' The index is Dice.D10 + 1, which must land in 0 to 11 or the lookup raises
        ' IndexOutOfRangeException. Slots 1 to 11 hold six 1s, four 2s and one 0.
        Speed = ZombieSpeeds(Dice.D10 + 1)
        ' The colour marks the zombie's pace. Speeds 0 and 1 show as Magenta, 2 as Red, and any
        ' other value as Maroon.
        Select Case Speed
          Case 0, 1 : Color = ColorList.Magenta
          Case 2 : Color = ColorList.Red
          Case Else : Color = ColorList.Maroon
        End Select

        Chat = monDet.Chat
        MoveSound = monDet.MoveSound
        HitDie = monDet.HitDie
        ' Uses the same formula as Dog: a hit-die roll times CR, plus twice the Constitution
        ' modifier, rounded on storage.
        HP = (RND.Next(1, HitDie) * CR) + (AbilityMod(EConstitution) * 2)
        CurrentHP = HP
        AC = monDet.AC
        ' Initiative comes from the Wisdom modifier here, while TotalInitForRound still adds the
        ' Dexterity modifier on top.
        Initiative = AbilityMod(EWisdom)
        Attacks = monDet.Attacks
        AttackList.Clear()
        SimpleAttack = True
        ' Copies the template's attacks by value into the zombie's own list, as Dog and Cat do.
        For Each at As m_ZeroDay.MonsterAttackType In monDet.AttackList
          AttackList.Add(at)
        Next
      End If
    End Sub
  End Class

End Module

''' <summary>
''' Defines the game's item model: a MustInherit Item base that keeps every shared attribute in a
''' private field behind a plain property. Category classes (Food, Tool, Potion, Amulet, Ring,
''' Scroll, Girdle, wand, Gold, Gem, Drug, Component, Furniture) set type, symbol and handling flags
''' in their constructors, and concrete items add colour, names, weight and values. Each constructor
''' runs its base constructor first, so a concrete class sees its category's settings and can
''' overwrite them, as Bread does with Cooked. DoItemFatigue lowers an item's Quality, the field
''' commented as material quality. Two interfaces let rings react to an Avatar putting them on or
''' taking them off, and let water be drunk or have items dipped in it, while wand charges and gem
''' colours are rolled from the shared RND at construction.
''' </summary>
Public Module m_Items
    ''' <summary>
    ''' Subtracts Globals.ItemFatigueDegradeSpeed from Quality once per call, with no lower bound,
    ''' so repeated calls keep lowering it and can take it below zero. Item is a reference type, so
    ''' the change lands on the shared object either way; ByRef only adds the power to reassign the
    ''' caller's variable, which this body never does.
    ''' </summary>
    Public Sub DoItemFatigue(ByRef item As Item)
        item.Quality -= Globals.ItemFatigueDegradeSpeed
    End Sub

    ''' <summary>
    ''' Only subclasses can be created because the class is MustInherit. DebuggerStepThrough makes
    ''' the debugger step over these many accessors instead of into them, and Serializable lets an
    ''' item's private fields be written out by binary serialization.
    ''' </summary>
    <Serializable(), System.Xml.Serialization.XmlInclude(GetType(Item)), DebuggerStepThrough()> MustInherit Class Item
        ''' <summary>
        ''' No field has an initializer, so each starts at the .NET default: 0 for numbers, False
        ''' for flags and Nothing for strings. Subclass constructors rely on this and set only what
        ''' differs; Gem, for example, never sets Quantity, so a new gem starts at 0.
        ''' </summary>
        Private intType As Short
        Private intColor As Short
        Private strSymbol As String
        Private bolBreakable As Boolean
        Private bolPaper As Boolean
        Private bolRustable As Boolean
        Private bolLiquid As Boolean
        Private bolMissle As Boolean
        Private bolTool As Boolean
        Private bolIdentified As Boolean
        Private bolHasCharges As Boolean
        Private bolFlammable As Boolean
        Private sglWeight As Single
        Private intQuantity As Short
        Private strWalkoverText As String
        Private strDamage As String
        Private strName As String
        Private intStatBonus As Short
        Private intStatAffected As Short
        Private intCharges As Short
        Private intMarketValue As Short
        Private intACBonus As Short
        Private intAtkBonus As Short
        Private intDeterioration As Integer

        ''' <summary>
        ''' Of this group, this module assigns only bolCorpse, through the Corpse constructor; the
        ''' others keep their defaults unless a caller sets them.
        ''' </summary>
        Private strWasMonster As String
        Private intOldMaxHP As Integer
        Private bolSeenThisTurn As Boolean
        Private bolCorpse As Boolean
        Private intHowMuchEaten As Integer
        Private bolEaten As Boolean
        Private intInfectionLevel As Integer
        Private enumCraftType As Crafting.CraftTypes 'item's craft type
        Private intCraftQuality As Integer 'item's 'material' quality. e.g. wooden item would have quality 100, steel item wil have quality 500.
        Private intCraftLevel As Integer 'difficulty to make item. e.g. disarming trap would have craft level 4500, sleeping powder would have craft level 2600 

        Private bolFurniture As Boolean 'describes how some items are placed/treated
        Private bolBlocks As Boolean 'describe how some items are placed/treated ("physical" blocker)
        Private bolOptional As Boolean 'item can be skipped when ever "trap" enchant script happens

        ''' <summary>
        ''' Each property from here on is a direct get and set over one private field, with no
        ''' validation or side effect. For the Short ones, assigning a wider value outside -32768 to
        ''' 32767 raises an overflow at the conversion rather than wrapping.
        ''' </summary>
        Public Property IsOptional() As Boolean
            Get
                Return bolOptional
            End Get
            Set(ByVal Value As Boolean)
                bolOptional = Value
            End Set
        End Property

        Public Property IsBlock() As Boolean
            Get
                Return bolBlocks
            End Get
            Set(ByVal Value As Boolean)
                bolBlocks = Value
            End Set
        End Property

        Public Property IsFurniture() As Boolean
            Get
                Return bolFurniture
            End Get
            Set(ByVal Value As Boolean)
                bolFurniture = Value
            End Set
        End Property

        Public Property CraftLevel() As Integer
            Get
                Return intCraftLevel
            End Get
            Set(ByVal Value As Integer)
                intCraftLevel = Value
            End Set
        End Property

        Public Property CraftType() As Crafting.CraftTypes
            Get
                Return enumCraftType
            End Get
            Set(ByVal value As Crafting.CraftTypes)
                enumCraftType = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes intCraftQuality under the name Quality; DoItemFatigue works through this
        ''' property, so fatigue lowers the same number that is set as material quality.
        ''' </summary>
        Public Property Quality() As Integer
            Get
                Return intCraftQuality
            End Get
            Set(ByVal value As Integer)
                intCraftQuality = value
            End Set
        End Property

        Public Property InfectionLevel() As Integer
            Get
                Return intInfectionLevel
            End Get
            Set(ByVal Value As Integer)
                intInfectionLevel = Value
            End Set
        End Property

        Public Property OldMaxHP() As Integer
            Get
                Return intOldMaxHP
            End Get
            Set(ByVal Value As Integer)
                intOldMaxHP = Value
            End Set
        End Property

        Public Property Eaten() As Boolean
            Get
                Return bolEaten
            End Get
            Set(ByVal Value As Boolean)
                bolEaten = Value
            End Set
        End Property

        Public Property HowMuchEaten() As Integer
            Get
                Return intHowMuchEaten
            End Get
            Set(ByVal Value As Integer)
                intHowMuchEaten = Value
            End Set
        End Property

        Public Property SeenThisTurn() As Boolean
            Get
                Return bolSeenThisTurn
            End Get
            Set(ByVal Value As Boolean)
                bolSeenThisTurn = Value
            End Set
        End Property

        Public Property WasMonster() As String
            Get
                Return strWasMonster
            End Get
            Set(ByVal Value As String)
                strWasMonster = Value
            End Set
        End Property

        ''' <summary>
        ''' Set to True only by the Corpse constructor in this module; Food and its other subclasses
        ''' leave it False.
        ''' </summary>
        Public Property isCorpse() As Boolean
            Get
                Return bolCorpse
            End Get
            Set(ByVal Value As Boolean)
                bolCorpse = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept apart from Quality: DoItemFatigue lowers Quality and leaves this value untouched.
        ''' </summary>
        Public Property Deterioration() As Integer
            Get
                Return intDeterioration
            End Get
            Set(ByVal Value As Integer)
                intDeterioration = Value
            End Set
        End Property

        ''' <summary>
        ''' Category constructors assign this from ItemType, and concrete classes inherit that
        ''' choice; PickAxe, for example, gets ItemType.Tool from Tool.
        ''' </summary>
        Public Property Type() As Short
            Get
                Return intType
            End Get
            Set(ByVal Value As Short)
                intType = Value
            End Set
        End Property

        Public Property Color() As Short
            Get
                Return intColor
            End Get
            Set(ByVal Value As Short)
                intColor = Value
            End Set
        End Property

        Public Property Symbol() As String
            Get
                Return strSymbol
            End Get
            Set(ByVal Value As String)
                strSymbol = Value
            End Set
        End Property

        Public Property IsBreakable() As Boolean
            Get
                Return bolBreakable
            End Get
            Set(ByVal Value As Boolean)
                bolBreakable = Value
            End Set
        End Property

        Public Property IsPaper() As Boolean
            Get
                Return bolPaper
            End Get
            Set(ByVal Value As Boolean)
                bolPaper = Value
            End Set
        End Property

        Public Property IsRustable() As Boolean
            Get
                Return bolRustable
            End Get
            Set(ByVal Value As Boolean)
                bolRustable = Value
            End Set
        End Property

        Public Property IsLiquid() As Boolean
            Get
                Return bolLiquid
            End Get
            Set(ByVal Value As Boolean)
                bolLiquid = Value
            End Set
        End Property

        Public Property Missle() As Boolean
            Get
                Return bolMissle
            End Get
            Set(ByVal Value As Boolean)
                bolMissle = Value
            End Set
        End Property

        Public Property Tool() As Boolean
            Get
                Return bolTool
            End Get
            Set(ByVal Value As Boolean)
                bolTool = Value
            End Set
        End Property

        ''' <summary>
        ''' Single, so fractional weights such as Gold's 0.001 and a scroll's 0.1 are kept.
        ''' </summary>
        Public Property Weight() As Single
            Get
                Return sglWeight
            End Get
            Set(ByVal Value As Single)
                sglWeight = Value
            End Set
        End Property

        Public Property Quantity() As Short
            Get
                Return intQuantity
            End Get
            Set(ByVal Value As Short)
                intQuantity = Value
            End Set
        End Property

        Public Property Walkover() As String
            Get
                Return strWalkoverText
            End Get
            Set(ByVal Value As String)
                strWalkoverText = Value
            End Set
        End Property

        Public Property Damage() As String
            Get
                Return strDamage
            End Get
            Set(ByVal Value As String)
                strDamage = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return strName
            End Get
            Set(ByVal Value As String)
                strName = Value
            End Set
        End Property

        ''' <summary>
        ''' Never assigned in this module, so every item is created with this False.
        ''' </summary>
        Public Property Identified() As Boolean
            Get
                Return bolIdentified
            End Get
            Set(ByVal Value As Boolean)
                bolIdentified = Value
            End Set
        End Property

        ''' <summary>
        ''' StatBonus is the amount and StatAffected picks the stat it applies to; AoStrength pairs
        ''' PCStats.strength with 2.
        ''' </summary>
        Public Property StatBonus() As Short
            Get
                Return intStatBonus
            End Get
            Set(ByVal Value As Short)
                intStatBonus = Value
            End Set
        End Property

        Public Property StatAffected() As Short
            Get
                Return intStatAffected
            End Get
            Set(ByVal Value As Short)
                intStatAffected = Value
            End Set
        End Property

        ''' <summary>
        ''' Says whether Charges means anything for this item; WoMagMap is the class here that sets
        ''' both.
        ''' </summary>
        Public Property HasCharges() As Boolean
            Get
                Return bolHasCharges
            End Get
            Set(ByVal Value As Boolean)
                bolHasCharges = Value
            End Set
        End Property

        Public Property Charges() As Short
            Get
                Return intCharges
            End Get
            Set(ByVal Value As Short)
                intCharges = Value
            End Set
        End Property

        Public Property Flammable() As Boolean
            Get
                Return bolFlammable
            End Get
            Set(ByVal Value As Boolean)
                bolFlammable = Value
            End Set
        End Property

        Public Property MarketValue() As Short
            Get
                Return intMarketValue
            End Get
            Set(ByVal Value As Short)
                intMarketValue = Value
            End Set
        End Property

        Public Property ACBonus() As Short
            Get
                Return intACBonus
            End Get
            Set(ByVal Value As Short)
                intACBonus = Value
            End Set
        End Property

        Public Property AtkBonus() As Short
            Get
                Return intAtkBonus
            End Get
            Set(ByVal Value As Short)
                intAtkBonus = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the message it was given unchanged and alters no state on the item; PoWater.dip
        ''' passes this result straight back to its own caller.
        ''' </summary>
        Public Function Destroy(Optional ByVal strMessage As String = "") As String
            Return strMessage
        End Function

        ''' <summary>
        ''' Same shape as Destroy. dip calls it after Destroy, so for an item that is both paper and
        ''' rustable, this message is the one dip returns.
        ''' </summary>
        Public Function Rust(Optional ByVal strMessage As String = "") As String
            Return strMessage
        End Function

    End Class

    ''' <summary>
    ''' Adds nutrition, lifespan and a cooked flag to Item.
    ''' </summary>
    <Serializable()> Class Food : Inherits Item
        Private intNutrition As Short
        Private intLifeSpan As Short
        Private bolCooked As Boolean

        Public Property Nutrition() As Short
            Get
                Return intNutrition
            End Get
            Set(ByVal Value As Short)
                intNutrition = Value
            End Set
        End Property

        Public Property LifeSpan() As Short
            Get
                Return intLifeSpan
            End Get
            Set(ByVal Value As Short)
                intLifeSpan = Value
            End Set
        End Property

        Public Property Cooked() As Boolean
            Get
                Return bolCooked
            End Get
            Set(ByVal Value As Boolean)
                bolCooked = Value
            End Set
        End Property

        ''' <summary>
        ''' MyBase.New runs first, then these defaults, and subclass constructors run after this
        ''' one, which is why Bread and Ration can turn Cooked back to True.
        ''' </summary>
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Food 'corpse
            Me.IsBreakable = False
            Me.Tool = False
            Me.Missle = True
            Me.Symbol = "%"
            Me.Quantity = 1
            Me.Cooked = False
        End Sub
    End Class

    <Serializable()> Class Apple : Inherits Food
        Sub New()
            MyBase.New()
            Me.Color = 10 'bright green
            Me.Walkover = "apple"
            Me.Weight = 0.1
            Me.Name = "apple"
            ' Nutrition and LifeSpan per food here: apple 20 and 200, bread 50 and 100, ration 100
            ' and -1; the ration's -1 is the only value outside the positive range the others use.
            Me.Nutrition = 20
            Me.LifeSpan = 200
        End Sub
    End Class

    <Serializable()> Class Bread : Inherits Food
        Sub New()
            MyBase.New()
            Me.Color = 6 'brown
            Me.Walkover = "loaf of bread"
            Me.Weight = 0.1
            Me.Name = "loaf of bread"
            Me.Nutrition = 50
            Me.LifeSpan = 100
            ' Set after MyBase.New has run, so it overrides the False that Food's constructor
            ' assigned.
            Me.Cooked = True
        End Sub
    End Class

    <Serializable()> Class Ration : Inherits Food
        Sub New()
            MyBase.New()
            Me.Color = 6 'brown
            Me.Walkover = "ration"
            Me.Weight = 0.1
            Me.Name = "ration"
            Me.Nutrition = 100
            Me.LifeSpan = -1
            Me.Cooked = True
        End Sub
    End Class

    ''' <summary>
    ''' Only sets isCorpse. Type, the % symbol and Quantity 1 come from Food, while Name, Weight,
    ''' Nutrition and Color stay at their defaults.
    ''' </summary>
    <Serializable()> Class Corpse : Inherits Food
        Sub New()
            MyBase.New()
            Me.isCorpse = True
        End Sub
    End Class

    ''' <summary>
    ''' Tool category: breakable, with the Tool flag set and Missle off; Quantity and appearance are
    ''' left to subclasses.
    ''' </summary>
    <Serializable()> Class Tool : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Tool
            Me.IsBreakable = True
            Me.Tool = True
            Me.Missle = False
        End Sub
    End Class

    ''' <summary>
    ''' Quantity is set here because Tool leaves it at 0.
    ''' </summary>
    <Serializable()> Class PickAxe : Inherits Tool
        Sub New()
            MyBase.New()
            Me.Quantity = 1
            Me.Color = 8 'grey
            Me.Symbol = ")"
            Me.Walkover = "pickaxe"
            Me.Weight = 2
            Me.Name = "pickaxe"
        End Sub
    End Class

    ''' <summary>
    ''' Adds PType, an effect message and Duration; no potion in this module sets Duration, so it
    ''' stays 0.
    ''' </summary>
    <Serializable()> Class Potion : Inherits Item
        Private intPType As Short
        Private strPMessage As String
        Private intDuration As Short

        Public Property PType() As Short
            Get
                Return intPType
            End Get
            Set(ByVal Value As Short)
                intPType = Value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return strPMessage
            End Get
            Set(ByVal Value As String)
                strPMessage = Value
            End Set
        End Property

        Public Property Duration() As Short
            Get
                Return intDuration
            End Get
            Set(ByVal Value As Short)
                intDuration = Value
            End Set
        End Property

        Sub New()
            MyBase.New()
            Me.Type = ItemType.Potion
            Me.Symbol = "!"
            Me.IsBreakable = True
            Me.Missle = True
            Me.Tool = False
            Me.Quantity = 1
        End Sub
    End Class

    ''' <summary>
    ''' Among the potions here only PoWater implements iLiquidItem, so it alone offers dip and
    ''' drink; the healing and poison potions carry only data.
    ''' </summary>
    <Serializable()> Class PoWater : Inherits Potion : Implements iLiquidItem
        Sub New()
            MyBase.New()
            Me.Color = 9 'blue
            Me.PType = PotionType.Water
            Me.Message = "ahh... cool refreshing water."
            Me.Walkover = "blue potion"
            Me.Name = "water"
        End Sub

        ''' <summary>
        ''' The paper and rust tests run independently. An item with both flags goes through Destroy
        ''' and then Rust, and MyMessage ends up holding Rust's result. An item with neither flag
        ''' gets MyMessage back at its initial value, and the dipped item itself is not changed by
        ''' this method.
        ''' </summary>
        Function dip(ByVal WhatIsBeingDipped As Item) As String Implements iLiquidItem.dip
            Dim MyMessage As String = ""

            If WhatIsBeingDipped.IsPaper = True Then
                MyMessage = WhatIsBeingDipped.Destroy()
            End If

            If WhatIsBeingDipped.IsRustable = True Then
                MyMessage = WhatIsBeingDipped.Rust()
            End If

            Return MyMessage
        End Function

        ''' <summary>
        ''' Ignores WhoIsDrinking and returns the Message fixed in the constructor, so this method
        ''' changes nothing on the drinker.
        ''' </summary>
        Function drink(ByVal WhoIsDrinking As Avatar) As String Implements iLiquidItem.drink
            Return Message
        End Function
    End Class

    ''' <summary>
    ''' Healing and extra healing share colour 15 and the walkover "white potion", so the shown text
    ''' does not tell them apart; only PType, Message and Name differ.
    ''' </summary>
    <Serializable()> Class PoHealing : Inherits Potion
        Sub New()
            MyBase.New()
            Me.Color = 15 'white
            Me.PType = PotionType.Healing
            Me.Message = "glug glug... you feel better."
            Me.Walkover = "white potion"
            Me.Name = "potion of healing"
        End Sub
    End Class

    <Serializable()> Class PoExtraHealing : Inherits Potion
        Sub New()
            MyBase.New()
            Me.Color = 15 'white
            Me.PType = PotionType.ExtraHealing
            Me.Message = "glug glug... you feel much better."
            Me.Walkover = "white potion"
            Me.Name = "potion of extra healing"
        End Sub
    End Class

    <Serializable()> Class PoPoison : Inherits Potion
        Sub New()
            MyBase.New()
            Me.Color = 10 'bright green
            Me.PType = PotionType.Poison
            Me.Message = "urk... Poison! You throw up."
            Me.Walkover = "green potion"
            Me.Name = "poison"
        End Sub
    End Class

    ''' <summary>
    ''' Amulets get ItemType.Neck and the ' symbol, and weight 0.5 and quantity 1 are set once here
    ''' for both subclasses.
    ''' </summary>
    <Serializable()> Class Amulet : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Neck
            Me.Symbol = "'"
            Me.IsBreakable = False
            Me.Missle = False
            Me.Tool = False
            Me.Weight = 0.5
            Me.Quantity = 1
        End Sub
    End Class

    <Serializable()> Class AoStrength : Inherits Amulet
        Sub New()
            MyBase.New()
            Me.Color = 7 'iron color
            Me.Walkover = "iron amulet"
            Me.Name = "amulet of strength"
            Me.StatAffected = PCStats.strength
            Me.StatBonus = 2
        End Sub
    End Class

    ''' <summary>
    ''' There is no explicit MyBase.New, but Visual Basic inserts a call to Amulet's parameterless
    ''' constructor before this body, so the Neck type, symbol and weight still apply. StatAffected
    ''' and StatBonus stay 0.
    ''' </summary>
    <Serializable()> Class GoldAmulet : Inherits Amulet
        Sub New()
            Me.Color = 14

            Me.Walkover = "gold amulet"
            Me.Name = "gold amulet"
        End Sub
    End Class

    ''' <summary>
    ''' MustInherit, so only concrete rings can be created; they add colour, names and StatBonus on
    ''' top of this type, symbol, weight and quantity.
    ''' </summary>
    <Serializable()> MustInherit Class Ring : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Ring
            Me.Symbol = "="
            Me.Weight = 0.5
            Me.Quantity = 1
        End Sub
    End Class

    <Serializable()> Class RoProtection : Inherits Ring : Implements iEquippableItem
        Sub New()
            MyBase.New()
            Me.Color = 7 'steel colour
            Me.Walkover = "silver ring"
            Me.Name = "ring of protection"
            Me.StatBonus = 1
        End Sub

        Public Sub activation(ByVal WhoIsActivating As Avatar) Implements iEquippableItem.activation

        End Sub

        Public Sub deactivation(ByVal WhoIsDeactivating As Avatar) Implements iEquippableItem.deactivation

        End Sub
    End Class

    ''' <summary>
    ''' Uses the iEquippableItem hooks to switch the Avatar's Invisible flag directly.
    ''' </summary>
    <Serializable()> Class RoInvisibility : Inherits Ring : Implements iEquippableItem
        Sub New()
            MyBase.New()
            Me.Color = 12 'red
            Me.Walkover = "red ring"
            Me.Name = "ring of invisibility"
            Me.StatBonus = 1
        End Sub

        Public Sub activation(ByVal WhoIsActivating As Avatar) Implements iEquippableItem.activation
            WhoIsActivating.Invisible = True
        End Sub

        ''' <summary>
        ''' Sets Invisible to False outright rather than restoring an earlier value, so the flag
        ''' reflects only the latest call.
        ''' </summary>
        Public Sub deactivation(ByVal WhoIsDeactivating As Avatar) Implements iEquippableItem.deactivation
            WhoIsDeactivating.Invisible = False
        End Sub
    End Class

    ''' <summary>
    ''' Scrolls set Flammable but leave IsPaper False, and IsPaper is the flag PoWater.dip tests
    ''' before calling Destroy.
    ''' </summary>
    <Serializable()> Class Scroll : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Scroll
            Me.Symbol = "~"
            Me.Flammable = True
            Me.Weight = 0.1
            Me.Quantity = 1
        End Sub
    End Class

    ''' <summary>
    ''' Walkover and Name hold different text for the same item, while BlankScroll uses one text for
    ''' both.
    ''' </summary>
    <Serializable()> Class SoEnchantWeapon : Inherits Scroll
        Sub New()
            MyBase.New()
            Me.Color = 15 'white
            Me.Walkover = "scroll of amrif ser"
            Me.Name = "scroll of enchant weapon"
        End Sub
    End Class

    <Serializable()> Class SoMagicMap : Inherits Scroll
        Sub New()
            MyBase.New()
            Me.Color = 15 'white
            Me.Walkover = "scroll of pam sreduaram"
            Me.Name = "scroll of magic mapping"
        End Sub
    End Class

    <Serializable()> Class BlankScroll : Inherits Scroll
        Sub New()
            MyBase.New()
            Me.Color = 15 'white
            Me.Walkover = "blank scroll"
            Me.Name = "blank scroll"
        End Sub
    End Class

    <Serializable()> Class Girdle : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Girdle
            Me.Symbol = "["
            Me.IsBreakable = False
            Me.Missle = False
            Me.Weight = 2
            Me.Quantity = 1
        End Sub
    End Class

    <Serializable()> Class LeatherGirdle : Inherits Girdle
        Sub New()
            MyBase.New()
            Me.Color = 6 'brown
            Me.Name = "leather girdle"
            ' Copies Name, so it must come after the Name assignment; in the reverse order
            ' Walkover would take Nothing.
            Me.Walkover = Me.Name
        End Sub
    End Class

    ''' <summary>
    ''' The colour is fixed at category level, so WoMagMap shares it unless a subclass sets its own.
    ''' </summary>
    <Serializable()> Class wand : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Wand
            Me.Symbol = "/"
            Me.Color = 11 'bright cyan
            Me.IsBreakable = True
            Me.Missle = False
            Me.Weight = 0.5
            Me.Quantity = 1
        End Sub
    End Class

    <Serializable()> Class WoMagMap : Inherits wand
        Sub New()
            MyBase.New()
            Me.Name = "wand of magic map"
            Me.Walkover = "twisted wand"
            Me.HasCharges = True
            ' The game's shared RND, so wands made in the same moment differ. Charges are fixed at
            ' creation, and HasCharges is set so callers know to read them.
            ' The upper bound of Next is exclusive, so a new wand holds 1 to 7 charges,
            ' never 0 or 8.
            Me.Charges = RND.Next(1, 8)
        End Sub
    End Class

    ''' <summary>
    ''' Weight 0.001 is the smallest in this module, and no MarketValue or Quantity is set, so both
    ''' stay 0.
    ''' </summary>
    <Serializable()> Class Gold : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Gold
            Me.Symbol = "$"
            Me.Color = 14 'YELLOW
            Me.IsBreakable = False
            Me.Missle = True
            Me.Tool = False
            Me.Walkover = "pile of gold"
            Me.Name = "gold coins"
            Me.Weight = 0.001
        End Sub
    End Class

    ''' <summary>
    ''' The only category here that sets both Tool and Missle to True; Quantity is left at 0.
    ''' </summary>
    <Serializable()> Class Gem : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Gem
            Me.Symbol = "*"
            Me.IsBreakable = True
            Me.Missle = True
            Me.Tool = True
            Me.Weight = 0.1
            ' The shared RND, so gems made in the same moment differ.
            ' The roll is parked in Color only for a moment. Next(1, 101) gives 1 to 100,
            ' and every case below overwrites it with a real colour. The bands give purple 50%,
            ' red 25%, green 15%, blue 8% and white 2%, so a white gem is worth ten purple ones.
            Me.Color = RND.Next(1, 101)
            Select Case Me.Color
                Case 1 To 50
                    Me.Color = 5 'purple
                    Me.MarketValue = 50
                    Me.Walkover = "small purple gem"
                Case 51 To 75
                    Me.Color = 12 'red
                    Me.MarketValue = 100
                    Me.Walkover = "small red gem"
                Case 76 To 90
                    Me.Color = 10 'bright GREEN
                    Me.MarketValue = 150
                    Me.Walkover = "small green gem"
                Case 91 To 98
                    Me.Color = 9 'blue
                    Me.MarketValue = 250
                    Me.Walkover = "small blue gem"
                Case 99 To 100
                    Me.Color = 15 'white
                    Me.MarketValue = 500
                    Me.Walkover = "small white gem"
            End Select
            ' Runs after the Select, so Name takes the colour-specific walkover. For a roll of 80,
            ' the 76 to 90 band sets Walkover to "small green gem" and Name becomes the same.
            Me.Name = Me.Walkover
        End Sub
    End Class

    ''' <summary>
    ''' Amount counts the doses left, and Dose is the member here that spends them.
    ''' </summary>
    <Serializable()> Class Drug : Inherits Item
        Private intAmount As Integer
        Public Property Amount() As Integer
            Get
                Return intAmount
            End Get
            Set(ByVal Value As Integer)
                intAmount = Value
            End Set
        End Property

        Sub New()
            MyBase.New()
            Me.Type = ItemType.Drug
        End Sub

        ''' <summary>
        ''' Spends one dose only while some remain, and reports whether it did. With Morphine's
        ''' starting 6, six calls return True and bring Amount to 0, and any later call returns
        ''' False without lowering it further.
        ''' </summary>
        Public Function Dose() As Boolean
            If Amount > 0 Then
                Amount -= 1
                Return True
            Else
                Return False
            End If
        End Function
    End Class

    Class Morphine : Inherits Drug
        Sub New()
            MyBase.New()
            Me.Name = "Morphine"
            Me.Amount = 6
        End Sub

        Public Sub Consume(ByRef Character As Hero)

            If Dose() Then
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Components are breakable and flagged Tool. DoorRubbish, Chair and Table derive from this
    ''' class rather than from Furniture, and mark furniture through IsFurniture instead.
    ''' </summary>
    <Serializable()> Class Component : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Component
            Me.IsBreakable = True
            Me.Tool = True
            Me.Missle = False
        End Sub
    End Class

    Class Furniture : Inherits Item
        Sub New()
            MyBase.New()
            Me.Type = ItemType.Component
        End Sub
    End Class

    ''' <summary>
    ''' Unlike Chair and Table, it sets neither IsFurniture nor IsBlock, so both flags stay False.
    ''' </summary>
    <Serializable()> Class DoorRubbish : Inherits Component

        Sub New()
            MyBase.New()
            Me.Quantity = 1
            Me.Color = 6 'brown
            Me.Symbol = ","
            Me.Walkover = "pile of splintered wood"
            Me.Weight = 2
            Me.Name = "splintered wood"
        End Sub
    End Class

    ''' <summary>
    ''' Pairs IsFurniture with IsOptional, while Table pairs it with IsBlock, so a chair is not a
    ''' blocker and a table is not optional.
    ''' </summary>
    <Serializable()> Class Chair : Inherits Component
        Sub New()
            MyBase.New()
            Me.Quantity = 1
            Me.Color = 8 'grey
            Me.Symbol = "h"
            Me.Walkover = "chair"
            Me.Weight = 2
            Me.Name = "chair"
            Me.IsFurniture = True
            Me.IsOptional = True
        End Sub
    End Class

    <Serializable()> Class Table : Inherits Component
        Sub New()
            MyBase.New()
            Me.Quantity = 1
            Me.Color = 6 'brown
            Me.Symbol = "O"
            Me.Walkover = "table"
            Me.Weight = 2
            Me.Name = "table"
            Me.IsBlock = True
            Me.IsFurniture = True
        End Sub
    End Class

    ''' <summary>
    ''' Hooks that receive the Avatar equipping or removing the item; RoInvisibility uses them to
    ''' switch Invisible on and off.
    ''' </summary>
    Interface iEquippableItem
        Sub activation(ByVal WhoIsActivating As Avatar)
        Sub deactivation(ByVal WhoIsDeactivating As Avatar)
    End Interface

    ''' <summary>
    ''' drink and dip both return the message text for the action, and PoWater is the implementer in
    ''' this module.
    ''' </summary>
    Interface iLiquidItem
        Function drink(ByVal WhoIsDrinking As Avatar) As String
        Function dip(ByVal WhatIsBeingDipped As Item) As String
    End Interface

End Module

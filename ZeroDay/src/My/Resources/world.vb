' Groups three things: generated accessors for the project's resources and settings, a catalogue
' of wearable armor item types, and a furniture grid that places its items into the level map. The
' resource manager is created on its first read and then reused, and the chosen culture is simply
' stored. Each armor constructor only assigns item properties. Base constructors run first, so
' values set by a subclass override those of Armor and of middle classes such as Helmet or Boots.
' FurnitureSet holds items in an (x, y) grid, and InsertIntoMap checks for free space before
' copying the filled cells into m_arrLevel on layer 0, randomly skipping optional pieces.
Imports Arch
Imports RNGEngine
Namespace My.Resources
' <summary>
'   A strongly-typed resource class, for looking up localized strings, etc.
' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module MyResources
  ''' <summary>
  ''' Stays Nothing until ResourceManager is first read, which creates and caches it.
  ''' </summary>
  Private resourceMan As Global.System.Resources.ResourceManager
  ''' <summary>
  ''' Nothing until Culture is assigned, and it holds whatever the setter receives, including
  ''' Nothing.
  ''' </summary>
  Private resourceCulture As Global.System.Globalization.CultureInfo
  '<summary>
  '  Returns the cached ResourceManager instance used by this class.
  '</summary>
  <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
  Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
    Get
      ' The manager is built only on the first read, and later reads return the cached instance.
      If Object.ReferenceEquals(resourceMan, Nothing) Then
        ' The base name "ZeroDay.MyResources" must match the embedded resource name in this
        ' assembly, or later string lookups find nothing.
        Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZeroDay.MyResources", GetType(MyResources).Assembly)
        resourceMan = temp
      End If
      Return resourceMan
    End Get
  End Property
  '<summary>
  '  Overrides the current thread's CurrentUICulture property for all
  '  resource lookups using this strongly typed resource class.
  '</summary>
  <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
  Friend Property Culture() As Global.System.Globalization.CultureInfo
    Get
      Return resourceCulture
    End Get
    Set(ByVal value As Global.System.Globalization.CultureInfo)
      resourceCulture = value
    End Set
  End Property
End Module
End Namespace
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")> _
Partial Friend NotInheritable Class MySettings
  Inherits Global.System.Configuration.ApplicationSettingsBase

  ''' <summary>
  ''' Built once when the class is first used and shared by every caller of Default; Synchronized
  ''' wraps the instance so access to its settings is synchronized.
  ''' </summary>
  Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

  Public Shared ReadOnly Property [Default]() As MySettings
    Get
      Return defaultInstance
    End Get
  End Property
End Class
Namespace My
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
   Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
  Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' This is the instance behind My.Settings, because the module property below returns
    ''' Global.ZeroDay.My.MySettings.Default.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
      Get
        Return defaultInstance
      End Get
    End Property
  End Class
End Namespace
Namespace My
  ''' <summary>
  ''' HideModuleName lets callers write My.Settings without naming the MySettingsProperty module.
  ''' </summary>
  <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
   Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
  Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.ZeroDay.My.MySettings
      Get
        Return Global.ZeroDay.My.MySettings.Default
      End Get
    End Property
  End Module
End Namespace
Public Module m_Armor

#Region "Armor Components"
  ''' <summary>
  ''' Base for every wearable item here, and being MustInherit it is only created through a
  ''' subclass.
  ''' </summary>
  <Serializable(), System.Xml.Serialization.XmlInclude(GetType(m_Items.Item))> _
  Public MustInherit Class Armor
      Inherits m_Items.Item
      ''' <summary>
      ''' Backed by intMagicBonus, which is 0 unless set; in this file only BoProtection sets it.
      ''' </summary>
      Public Property Magic() As Integer
          Get
              Return intMagicBonus
          End Get
          Set(ByVal Value As Integer)
              intMagicBonus = Value
          End Set
      End Property
      Private intMagicBonus As Integer
      ''' <summary>
      ''' Defaults for all armor. Subclass constructors run after this one and may replace Type,
      ''' Color or Weight, while Symbol "[" and Quantity 1 are never changed here.
      ''' </summary>
      Public Sub New()
          Type = ItemType.Armor
          Color = 7
          Symbol = "["
          IsBreakable = False
          Tool = False
          Missle = False
          Quantity = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class Robes
      Inherits Armor
      Public Sub New()
          Dim intColor As Integer
          ' Next(1, 16) excludes its upper bound, so the robe color falls in 1 to 15 and 0 is
          ' never chosen.
          Dim rndChoose As New Random
          intColor = rndChoose.Next(1, 16)
          Color = CShort(intColor)
          ' The name comes from the drawn color, so a robe with color 4 is named GetColor(4) in
          ' lower case followed by " robe".
          Name = GetColor(Color).ToLower & " robe"
          ACBonus = 0
          Walkover = Name
          Weight = 5
      End Sub
  End Class

  <Serializable()> _
     Public Class Clothing : Inherits Armor
      Public Sub New()
          Name = "clothing"
          ACBonus = 0
          Walkover = Name
          Weight = 5
      End Sub
  End Class

  <Serializable()> _
  Public Class Padded : Inherits Armor
      Public Sub New()
          Name = "padded armor"
          ACBonus = 1
          Walkover = Name
          Weight = 10
      End Sub
  End Class

  <Serializable()> _
  Public Class Leather : Inherits Armor
      Public Sub New()
          Name = "leather armor"
          ACBonus = 2
          ' Color 6 is also given to studded leather, the leather helmet, the leather boots and
          ' the unadorned cloak.
          Color = 6
          Walkover = Name
          Weight = 15
      End Sub
  End Class

  <Serializable()> _
  Public Class Furs : Inherits Armor
      Public Sub New()
          Name = "furs"
          ACBonus = 3
          Walkover = Name
          Weight = 15
      End Sub
  End Class

  <Serializable()> _
  Public Class StuddedLeather : Inherits Armor
      Public Sub New()
          Name = "studded leather"
          ACBonus = 3
          Color = 6
          Walkover = Name
          Weight = 15
      End Sub
  End Class

  <Serializable()> _
  Public Class Hide : Inherits Armor
      Public Sub New()
          Name = "hide armor"
          ACBonus = 3
          Walkover = Name
          Weight = 15
      End Sub
  End Class

  ''' <summary>
  ''' XmlRoot makes the XML serializer name this type's root element "Item" when it is serialized on
  ''' its own.
  ''' </summary>
  <Serializable(), System.Xml.Serialization.XmlRoot(ElementName:="Item")> _
  Public Class ChainShirt : Inherits Armor
      Public Sub New()
          Name = "chain shirt"
          ACBonus = 4
          Walkover = Name
          Weight = 20
      End Sub
  End Class

  <Serializable()> _
  Public Class ScaleMail : Inherits Armor
      Public Sub New()
          Name = "scale mail"
          ACBonus = 4
          Walkover = Name
          Weight = 25
      End Sub
  End Class

  <Serializable()> _
  Public Class ChainMail : Inherits Armor
      Public Sub New()
          Name = "chainmail"
          ACBonus = 5
          Walkover = Name
          Weight = 25
      End Sub
  End Class

  Public Class BreastPlate : Inherits Armor
      Public Sub New()
          Name = "breastplate"
          ACBonus = 5
          Walkover = Name
          Weight = 20
      End Sub
  End Class

  <System.Xml.Serialization.XmlRoot(ElementName:="Item")> _
  Public Class ElvenChain : Inherits Armor
      Public Sub New()
          Name = "elven chain"
          ACBonus = 6
          Walkover = Name
          Weight = 15
      End Sub
  End Class

  <Serializable()> _
  Public Class SplintMail : Inherits Armor
      Public Sub New()
          Name = "splint mail"
          ACBonus = 6
          Walkover = Name
          Weight = 25
      End Sub
  End Class

  <Serializable()> _
  Public Class BandedMail : Inherits Armor
      Public Sub New()
          Name = "banded mail"
          ACBonus = 6
          Walkover = Name
          Weight = 30
      End Sub
  End Class

  Public Class HalfPlate : Inherits Armor
      Public Sub New()
          Name = "half plate"
          ACBonus = 7
          Walkover = Name
          Weight = 50
      End Sub
  End Class

  <Serializable()> _
  Public Class FullPlate : Inherits Armor
      Public Sub New()
          Name = "full plate"
          ACBonus = 8
          Walkover = Name
          Weight = 80
      End Sub
  End Class

  ''' <summary>
  ''' Sets the slot and a default ACBonus of 1. LeatherHelmet, SkullCap, HornedHelmet, ChainHood and
  ''' ScaleHelm keep that 1, FurHat lowers it to 0, and PlateHelm and OrcishHelm raise it to 2.
  ''' </summary>
  <Serializable()> _
  Public Class Helmet : Inherits Armor
      Public Sub New()
          Type = ItemType.Helmet
          ACBonus = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class FurHat : Inherits Helmet
      Public Sub New()
          Name = "fur hat"
          Walkover = Name
          ACBonus = 0
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class LeatherHelmet : Inherits Helmet
      Public Sub New()
          Name = "leather helmet"
          Walkover = Name
          Color = 6
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class SkullCap : Inherits Helmet
      Public Sub New()
          Name = "skullcap"
          Walkover = Name
          Color = 15
          Weight = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class HornedHelmet : Inherits Helmet
      Public Sub New()
          Name = "horned helmet"
          Walkover = Name
          Weight = 3
      End Sub
  End Class

  <Serializable(), System.Xml.Serialization.XmlInclude(GetType(m_Items.Item))> _
     Public Class ChainHood : Inherits Helmet
      Public Sub New()
          Name = "chain hood"
          Walkover = Name
          Weight = 5
      End Sub
  End Class

  <Serializable()> _
  Public Class PlateHelm : Inherits Helmet
      Public Sub New()
          Name = "plate helmet"
          Walkover = Name
          ACBonus = 2
          Weight = 8
      End Sub
  End Class

  <Serializable()> _
  Public Class ScaleHelm : Inherits Helmet
      Public Sub New()
          Name = "scale helmet"
          Walkover = Name
          Weight = 7
      End Sub
  End Class

  <Serializable()> _
  Public Class OrcishHelm : Inherits Helmet
      Public Sub New()
          Name = "orcish helm"
          Walkover = Name
          ACBonus = 2
          Weight = 8
      End Sub
  End Class

  ''' <summary>
  ''' The default ACBonus of 1 is kept by FurBoots and LeatherBoots, replaced by 0 in Sandles and by
  ''' 2 in ChainBoots.
  ''' </summary>
  <Serializable()> _
  Public Class Boots : Inherits Armor
      Public Sub New()
          Type = ItemType.Boots
          ACBonus = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class Sandles : Inherits Boots
      Public Sub New()
          Weight = 0.2
          Name = "sandles"
          Walkover = Name
          ACBonus = 0
      End Sub
  End Class

  <Serializable()> _
  Public Class FurBoots : Inherits Boots
      Public Sub New()
          Name = "fur boots"
          Walkover = Name
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class LeatherBoots : Inherits Boots
      Public Sub New()
          Name = "leather boots"
          Walkover = Name
          Color = 6
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class ChainBoots : Inherits Boots
      Public Sub New()
          Name = "chain boots"
          Walkover = Name
          ACBonus = 2
          Weight = 4
      End Sub
  End Class

  ''' <summary>
  ''' Gives bracers a default ACBonus of 1, which BoProtection raises to 2 and BoStrength resets to
  ''' 0.
  ''' </summary>
  <Serializable()> _
  Public Class Bracers : Inherits Armor
      Public Sub New()
          Type = ItemType.Bracers
          ACBonus = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class BoProtection : Inherits Bracers
      Public Sub New()
          Name = "bracers of protection"
          ' Unlike the other items in this file, Walkover differs from Name, so the walk-over text
          ' and the item name are different strings.
          Walkover = "brass bracers"
          ACBonus = 2
          Magic = 2
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class BoStrength : Inherits Bracers
      Public Sub New()
          Name = "bracers of strength"
          Walkover = "leather bracers"
          ACBonus = 0
          ' BoStrength grants its benefit through StatAffected and StatBonus (+2 strength) rather
          ' than armor class.
          StatAffected = PCStats.strength
          StatBonus = 2
          Weight = 2
      End Sub
  End Class

  ''' <summary>
  ''' Gloves set no ACBonus of their own. Their Weight of 0.2 is kept only by LeatherGauntlets,
  ''' while ChainGauntlets and PlateGauntlets replace it.
  ''' </summary>
  <Serializable()> _
  Public Class Gloves : Inherits Armor
      Public Sub New()
          Type = ItemType.Gloves
          Weight = 0.2
      End Sub
  End Class

  <Serializable()> _
  Public Class LeatherGauntlets : Inherits Gloves
      Public Sub New()
          Name = "leather gauntlets"
          Walkover = Name
          ACBonus = 1
      End Sub
  End Class

  <Serializable()> _
  Public Class ChainGauntlets : Inherits Gloves
      Public Sub New()
          Name = "chain gauntlets"
          Walkover = Name
          ACBonus = 2
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class PlateGauntlets : Inherits Gloves
      Public Sub New()
          Name = "plate gauntlets"
          Walkover = Name
          ACBonus = 3
          Weight = 5
      End Sub
  End Class

  ''' <summary>
  ''' Weight 2 is kept by both cloak subclasses, which set only color, name and ACBonus.
  ''' </summary>
  <Serializable()> _
  Public Class Cloak : Inherits Armor
      Public Sub New()
          Type = ItemType.Cloak
          IsBreakable = False
          Missle = False
          Weight = 2
      End Sub
  End Class

  <Serializable()> _
  Public Class UnadornedCloak : Inherits Cloak
      Public Sub New()
          Color = 6
          Name = "unadorned cloak"
          Walkover = Name
          ACBonus = 0
      End Sub
  End Class

  <Serializable()> _
  Public Class SturdyCloak : Inherits Cloak
      Public Sub New()
          Color = 4
          Name = "sturdy cloak"
          Walkover = Name
          ACBonus = 1
      End Sub
  End Class

  ''' <summary>
  ''' Being MustInherit, only Buckler, SmallShield and LargeShield can be created.
  ''' </summary>
  <Serializable()> _
  Public MustInherit Class Shield : Inherits Armor
      Public Sub New()
          Type = ItemType.Shield
      End Sub
  End Class

  <Serializable()> _
  Public Class Buckler : Inherits Shield
      Public Sub New()
          ACBonus = 1
          Name = "buckler"
          Walkover = Name
          Weight = 4
      End Sub
  End Class

  <Serializable()> _
  Public Class SmallShield : Inherits Shield
      Public Sub New()
          ACBonus = 1
          Name = "small shield"
          Walkover = Name
          Weight = 6
      End Sub
  End Class

  <Serializable()> _
  Public Class LargeShield : Inherits Shield
      Public Sub New()
          ACBonus = 2
          Name = "large shield"
          Walkover = Name
          Weight = 10
      End Sub
  End Class

  ''' <summary>
  ''' This class and the three after it derive straight from Armor, so they keep ItemType.Armor and
  ''' color 7, and RiotHelmet is not typed as a helmet.
  ''' </summary>
  <Serializable()> _
    Public Class KevlarVest : Inherits Armor
      Public Sub New()
          Name = "kevlar vest"
          ACBonus = 4
          Walkover = Name
          Weight = 5
      End Sub
  End Class
  <Serializable()> _
    Public Class Shoes : Inherits Armor
      Public Sub New()
          Name = "shoes"
          ACBonus = 0
          Walkover = Name
          Weight = 1
      End Sub
  End Class
  <Serializable()> _
    Public Class Shirt : Inherits Armor
      Public Sub New()
          Name = "shirt"
          ACBonus = 0
          Walkover = Name
          Weight = 1
      End Sub
  End Class
  <Serializable()> _
      Public Class RiotHelmet : Inherits Armor
      Public Sub New()
          Name = "riot helmet"
          ACBonus = 1
          Walkover = Name
          Weight = 1
      End Sub
  End Class


#End Region
End Module

Public Class FurnitureSet
 Private strName As String
 ''' <summary>
 ''' Indexed (x, y). The first dimension is the width and the second the height, and both bounds are
 ''' inclusive upper bounds as ReDim sets them.
 ''' </summary>
 Private arrPieces(,) As m_Items.Item
 Public Sub New()
  ' ReDim (0, 0) makes a single cell, so Width and Height both return 0.
  ReDim arrPieces(0, 0)
 End Sub
 Public Sub New(ByVal Height As Integer, ByVal Width As Integer)
  ' VB array bounds are upper bounds and the arguments are given as (Width, Height), so New(2, 3)
  ' gives x 0..3 and y 0..2, which is 4 by 3 cells.
  ReDim arrPieces(Width, Height)
 End Sub
 Public Sub PlacePiece(ByVal x As Integer, ByVal y As Integer, ByVal piece As m_Items.Item)
  ' Indices are not checked here. A position outside the grid makes the array access throw
  ' IndexOutOfRangeException.
  arrPieces(x, y) = piece
 End Sub
 Public Property Name() As String
  Get
   Name = strName
  End Get
  Set(ByVal Value As String)
   strName = Value
  End Set
 End Property
 ''' <summary>
 ''' The getter hands out the grid itself, so changes made through it alter this set. Assigning a
 ''' new grid also changes what Width and Height report.
 ''' </summary>
 Public Property PieceArray() As m_Items.Item(,)
  Get
   PieceArray = arrPieces
  End Get
  Set(ByVal Value As m_Items.Item(,))
   arrPieces = Value
  End Set
 End Property
 Public Function GetPieceFromArray(ByVal x As Integer, ByVal y As Integer) As m_Items.Item
  GetPieceFromArray = arrPieces(x, y)
 End Function
 ''' <summary>
 ''' Returns the highest x index, not the column count: four columns give 3. InsertIntoMap's
 ''' inclusive loops depend on this.
 ''' </summary>
 Public Function Width() As Integer
  Width = arrPieces.GetLength(0) - 1
 End Function
 Public Function Height() As Integer
  Height = arrPieces.GetLength(1) - 1
 End Function
 Public Function InsertIntoMap(ByVal startx As Integer, ByVal starty As Integer) As Boolean
  Dim x As Integer
  Dim y As Integer
  Dim z As Integer
  Dim i As Integer
  Dim j As Integer
  Dim k As Integer
  'Test map for room
  Dim intChance As Integer
  ' The free-space test receives the same inclusive extents that the loops below cover.
  If InsideMap.isFreeSpace(startx, starty, Width, Height) = True Then
   ' Pieces always go onto layer 0 of the level.
   k = 0
   ' Only the start cell's feature is tested. The second clause already passes for any feature
   ' other than arch_shop, so placement is refused only when the start cell is marked arch_shop.
   If m_arrLevel(startx, starty, k).SpecialFeature = ArchSpecialFeature.arch_effect Or m_arrLevel(startx, starty, k).SpecialFeature <> ArchSpecialFeature.arch_shop Then
    ' Both loops are inclusive. With startx 10 and Width 3, i runs 10..13 and maps to grid columns
    ' 0..3.
    For i = startx To startx + Width
     For j = starty To starty + Height
      x = i : y = j : z = k
      ' Empty grid cells leave the map cell untouched.
      If Not arrPieces(i - startx, j - starty) Is Nothing Then
       ' Next(1, 100) returns 1..99. A draw is made for every filled cell, mandatory ones
       ' included, so each filled cell consumes a value from RND.
       intChance = RND.Next(1, 100)
       ' And binds tighter than Or, so this reads (optional And draw >= 40) Or mandatory.
       ' Mandatory pieces are always placed, and optional ones pass on 60 of the 99 possible
       ' draws, about 61%.
       If arrPieces(i - startx, j - starty).IsOptional = True And intChance >= 40 Or Not arrPieces(i - startx, j - starty).IsOptional Then
        ' A fresh list replaces items whenever itemcount is 0, so itemcount must stay in step with
        ' the list or existing items would be dropped.
        If m_arrLevel(x, y, z).itemcount = 0 Then m_arrLevel(x, y, z).items = New ArrayList
        ' The grid's own Item object is added, so inserting the same set twice puts the same
        ' instances into two places.
        m_arrLevel(x, y, z).items.Add(arrPieces(i - startx, j - starty))
        m_arrLevel(x, y, z).itemcount += 1
       End If
      End If
     Next
    Next
    ' Returns True once the space and shop tests pass, even when every piece was optional and
    ' skipped.
    Return True
   End If
  End If
  ' Reached when the area is not free or the start cell is a shop, and then nothing has been
  ' placed.
  Return False
 End Function
End Class

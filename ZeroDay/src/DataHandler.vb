Imports System.Xml.Serialization, System.IO
Imports m_RandomTables, m_Items, m_Weapons, m_SkillsCasting, m_SkillsCasting.Skills, m_ZeroDay, m_Armor, m_contraptions.m_Barricades
Public Module DataHandler
    Private Class IC_monstername
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare


        End Function
    End Class
    ''' <summary>
    ''' InitialiseTypes joins these five arrays, in this order, into ItemTypes; a type left out of
    ''' them is not among the extra types the hero serializers know.
    ''' </summary>
    Dim ArmourTypes() As Type = { _
    GetType(RiotHelmet), _
    GetType(KevlarVest), _
    GetType(Shoes), _
    GetType(Shirt)}
    Dim WeaponTypes() As Type = { _
    GetType(Nightstick), _
    GetType(BaseballBat)}
    Dim SkillTypes() As Type = { _
    GetType(Listen), _
    GetType(Search), _
    GetType(Spot)}
    Dim HeroTypes() As Type = { _
    GetType(ZD_Zombie), _
    GetType(Cat), _
    GetType(Dog), _
    GetType(NPC)}
    Dim OtherTypes() As Type = {GetType(MonsterAttackType)}
    Public ItemTypes() As Type
    ''' <summary>
    ''' Used only by LoadFurnitureSets, which hands it each listed furniture set file to compile.
    ''' </summary>
    Private ScriptingEngine As New Interpreter
    ''' <summary>
    ''' Serializable snapshot of the balancing values; SaveGlobals and LoadGlobals copy each field
    ''' between it and Globals or the level structures of the same names, so a field added here must
    ''' be copied in both.
    ''' </summary>
    <System.Serializable()> Public Structure struct_Globals
        Public EatSpeed As Integer
        Public DeteriorationSpeed As Integer
        Public InfectionSpeed_Alive As Integer
        Public InfectionSpeed_Dead As Integer
        Public ItemFatigueDegradeSpeed As Integer
        Public Despairs As Levels.struct_Despairs
        Public DespairLevels As Levels.struct_DespairLevels
        Public EatenLevels As Levels.struct_EatenLevels
        Public InfectionLevels As Levels.struct_InfectionLevels
        Public DeteriorationLevels As Levels.struct_DeteriorationLevels
        Public SocialityLevels As Levels.struct_SocialityLevels
    End Structure
    ''' <summary>
    ''' Holds the Hero objects read by LoadMonsters, in list file order; GetMonster searches it.
    ''' </summary>
    Public Monsters As New ArrayList
    Public FurnitureList As New List(Of Item)
    Public FurnitureSetList As New List(Of FurnitureSet)
    ''' <summary>
    ''' fName is relative to DataPath, which is prefixed as is, without adding a separator.
    ''' </summary>
    Private Function FileExists(ByVal fName As String) As Boolean
        Return My.Computer.FileSystem.FileExists(DataPath & fName)
    End Function
    ''' <summary>
    ''' A missing or unreadable globals file is only recorded, and the monster and furniture loads
    ''' still run; those loads can still throw if a file they list fails.
    ''' </summary>
    Public Sub LoadData()
        'load data for the game from data files
        'load balancing first
        WriteToLog("* Loading data...")
        If FileExists("globals.zdf") = True Then
            Try
                LoadGlobals(DataPath & "globals.zdf")
            Catch
                AddError("data\globals.zdf", "", ErrorHandler.ErrorTypes.DataCorrupted)
            End Try
        Else
            AddError("data\globals.zdf", "", ErrorHandler.ErrorTypes.FileNotFound)
        End If
        LoadMonsters()
        LoadFurniture()
        LoadFurnitureSets()
    End Sub
    ''' <summary>
    ''' Linear search of the given list, not FurnitureList; the first item with an equal symbol wins
    ''' when symbols repeat, and Nothing comes back when none matches or the list is empty.
    ''' </summary>
    Public Function GetFurnitureFromSymbol(ByVal fArray As List(Of Furniture), ByVal Symbol As String) As Furniture
        For Each Item As Furniture In fArray
            If Item.Symbol = Symbol Then
                Return Item
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same search by name over FurnitureList, so with duplicate names the one listed earliest in
    ''' furniture.zdl is returned.
    ''' </summary>
    Public Function GetFurnitureFromName(ByVal fName As String) As Furniture
        For Each Item As Furniture In FurnitureList
            If Item.Name = fName Then
                Return Item
            End If
        Next
        Return Nothing
    End Function
    Public Sub LoadFurniture()
        WriteToLog("- Reading furniture.zdl")
        Dim myTextReader As TextReader = Nothing
        Dim Success As Boolean = True
        ' Only opening the list file is guarded here. A listed file that is missing or malformed
        ' still throws from the loop below, after the list file is closed.
        Try 'Attempt to open the file
            myTextReader = My.Computer.FileSystem.OpenTextFileReader(DataPath & "lists\furniture.zdl")
        Catch
            AddError("data\lists\furniture.zdl", "", ErrorHandler.ErrorTypes.FileNotFound)
            Success = False
        End Try
        If Success = True Then
            'load the listed files
            Dim STR As String = myTextReader.ReadLine
            Try
                ' Each line is a file path relative to DataPath; reading stops at end of file,
                ' when ReadLine returns Nothing.
                While STR IsNot Nothing
                    Dim fur As New Furniture
                    Dim doc As New Xml.XmlDocument
                    doc.Load(DataPath & STR)
                    ' Only the first item element is read; its child elements are matched by name,
                    ' unknown ones are skipped and absent ones leave the Furniture defaults.
                    Dim xn As Xml.XmlNode = doc.SelectSingleNode("/zeroday_datafile/item")
                    'read the item's data from the file
                    For Each xmlItem As Xml.XmlNode In xn.ChildNodes
                        Dim tstr As String = xmlItem.InnerText
                        With fur
                            Select Case xmlItem.Name
                                Case "name"
                                    .Name = tstr
                                Case "colour"
                                    ' Colour must be numeric text within Short range, or CShort
                                    ' throws and the rest of the list is not loaded.
                                    .Color = CShort(tstr)
                                Case "symbol"
                                    .Symbol = tstr
                                Case "walkover_text"
                                    .Walkover = tstr
                                Case "isfurniture"
                                    ' CBool accepts the True and False text that CStr produces in
                                    ' SaveFurniture, as well as numbers.
                                    .IsFurniture = CBool(tstr)
                                Case "isblock"
                                    .IsBlock = CBool(tstr)
                            End Select
                        End With
                    Next
                    FurnitureList.Add(fur)
                    STR = myTextReader.ReadLine
                End While
            Finally
                myTextReader.Close()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Like LoadFurniture, but each listed file is handed whole to the scripting engine, and the
    ''' FurnitureSet it returns is what gets stored.
    ''' </summary>
    Public Sub LoadFurnitureSets()
        WriteToLog("- Reading furnituresets.zdl")
        Dim myTextReader As TextReader = Nothing
        Dim Success As Boolean = True
        Try 'Attempt to open the file
            myTextReader = My.Computer.FileSystem.OpenTextFileReader(DataPath & "lists\furnituresets.zdl")
        Catch
            AddError("data\lists\furnituresets.zdl", "", ErrorHandler.ErrorTypes.FileNotFound)
            Success = False
        End Try
        If Success = True Then
            'load the listed files
            Dim STR As String = myTextReader.ReadLine
            Try
                While STR IsNot Nothing
                    Dim fur As New FurnitureSet
                    fur = ScriptingEngine.Compile_FurnitureSet(DataPath & STR)
                    FurnitureSetList.Add(fur)
                    STR = myTextReader.ReadLine
                End While
            Finally
                myTextReader.Close()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each listed file becomes one Hero through new_LoadHero, whose serializer uses ItemTypes; a
    ''' file that fails to deserialize throws out of the loop after the list file is closed.
    ''' </summary>
    Public Sub LoadMonsters()
        WriteToLog("- Reading monsters.zdl")
        Dim myTextReader As TextReader = Nothing
        Dim Success As Boolean = True
        Try 'Attempt to open the file
            myTextReader = My.Computer.FileSystem.OpenTextFileReader(DataPath & "lists\monsters.zdl")
        Catch
            AddError("data\lists\monsters.zdl", "", ErrorHandler.ErrorTypes.FileNotFound)
            Success = False
        End Try
        If Success = True Then
            'load the listed files
            Dim STR As String = myTextReader.ReadLine
            Try
                While STR IsNot Nothing
                    Monsters.Add(new_LoadHero(DataPath & STR))
                    STR = myTextReader.ReadLine
                End While
            Finally
                myTextReader.Close()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the first monster whose MonsterRace equals monsterid, or Nothing when none does.
    ''' </summary>
    Public Function GetMonster(ByVal monsterid As String) As Hero
        'returns a specific monster
        Dim Monster As New Hero
        ' Monsters is an ArrayList, so each element is cast to Hero as the loop assigns it.
        For Each Monster In Monsters
            If Monster.MonsterRace = monsterid Then
                Return Monster
            End If
        Next
        Return Nothing
    End Function
    Public Sub InitialiseTypes()
        'build the array of all types known to the serializer
        WriteToLog("* Initialising types...")
        Dim i As Integer = 0
        ' ReDim takes an upper bound, hence the minus one: with 4+2+3+4+1 = 14 types, ReDim
        ' ItemTypes(13) gives indices 0 to 13, and calling this again rebuilds the array from
        ' scratch.
        Dim Length As Integer = ArmourTypes.Length + WeaponTypes.Length + SkillTypes.Length + HeroTypes.Length + OtherTypes.Length - 1
        ReDim ItemTypes(Length)
        ' i is the running offset: armour fills 0-3, weapons 4-5, skills 6-8, heroes 9-12 and the
        ' one other type 13.
        Array.ConstrainedCopy(ArmourTypes, 0, ItemTypes, i, ArmourTypes.Length)
        i = ArmourTypes.Length
        Array.ConstrainedCopy(WeaponTypes, 0, ItemTypes, i, WeaponTypes.Length)
        i = i + WeaponTypes.Length
        Array.ConstrainedCopy(SkillTypes, 0, ItemTypes, i, SkillTypes.Length)
        i = i + SkillTypes.Length
        Array.ConstrainedCopy(HeroTypes, 0, ItemTypes, i, HeroTypes.Length)
        i = i + HeroTypes.Length
        Array.ConstrainedCopy(OtherTypes, 0, ItemTypes, i, OtherTypes.Length)
        i = i + OtherTypes.Length
    End Sub
    ''' <summary>
    ''' Serializes the current balancing values as one struct_Globals so LoadGlobals can read the
    ''' same file back.
    ''' </summary>
    Public Sub SaveGlobals(ByVal FilePath As String)
        'save the data into the filepath specified
        Dim MySerializer As New XmlSerializer(GetType(struct_Globals))
        Dim mGlobals As New struct_Globals
        mGlobals.EatSpeed = Globals.EatSpeed
        mGlobals.DeteriorationSpeed = Globals.DeteriorationSpeed
        mGlobals.InfectionSpeed_Alive = Globals.InfectionSpeed_Alive
        mGlobals.InfectionSpeed_Dead = Globals.InfectionSpeed_Dead
        mGlobals.ItemFatigueDegradeSpeed = Globals.ItemFatigueDegradeSpeed
        mGlobals.DespairLevels = DespairLevels
        mGlobals.Despairs = Despairs
        mGlobals.DeteriorationLevels = DeteriorationLevels
        mGlobals.EatenLevels = EatenLevels
        mGlobals.InfectionLevels = InfectionLevels
        mGlobals.SocialityLevels = SocialityLevels
        ' StreamWriter creates the file at FilePath or overwrites an existing one.
        Dim MyWriter As New StreamWriter(FilePath)
        MySerializer.Serialize(MyWriter, mGlobals)
        MyWriter.Close()
    End Sub
    Public Sub LoadGlobals(ByVal Filepath As String)
        'load the data from the filepath specified
        Dim MySerializer As New XmlSerializer(GetType(struct_Globals))
        Dim mGlobals As New struct_Globals
        Dim MyReader As New StreamReader(Filepath)
        Try
            ' Deserializing into a local first means a bad file throws before any global is
            ' touched, so the previous values stay in place.
            mGlobals = CType(MySerializer.Deserialize(MyReader), struct_Globals)
        Finally
            MyReader.Close()
        End Try
        Globals.EatSpeed = mGlobals.EatSpeed
        Globals.DeteriorationSpeed = mGlobals.DeteriorationSpeed
        Globals.InfectionSpeed_Alive = mGlobals.InfectionSpeed_Alive
        Globals.InfectionSpeed_Dead = mGlobals.InfectionSpeed_Dead
        Globals.ItemFatigueDegradeSpeed = mGlobals.ItemFatigueDegradeSpeed
        DespairLevels = mGlobals.DespairLevels
        Despairs = mGlobals.Despairs
        DeteriorationLevels = mGlobals.DeteriorationLevels
        EatenLevels = mGlobals.EatenLevels
        InfectionLevels = mGlobals.InfectionLevels
        SocialityLevels = mGlobals.SocialityLevels
    End Sub
    ''' <summary>
    ''' Writes one furniture item in the layout LoadFurniture reads: a zeroday_datafile root with
    ''' filetype and version attributes, holding an item element whose children carry the names
    ''' LoadFurniture matches.
    ''' </summary>
    Public Sub SaveFurniture(ByVal FilePath As String, ByVal FurnitureItem As Item)
        'TYPES OF FURNITURE
        '1. Object - does things on the side, not do with movement
        '2. Surface - do things ON the panel

        Dim xmlWriter As New Xml.XmlTextWriter(FilePath, System.Text.Encoding.UTF8)
        xmlWriter.Formatting = Xml.Formatting.Indented
        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("zeroday_datafile")
        xmlWriter.WriteStartAttribute("filetype")
        xmlWriter.WriteString("furniture_item")
        xmlWriter.WriteEndAttribute()
        xmlWriter.WriteStartAttribute("version")
        xmlWriter.WriteString("1.0")
        xmlWriter.WriteEndAttribute()
        xmlWriter.WriteStartElement("item")
        'write basic information
        xmlWriter.WriteStartElement("name")
        xmlWriter.WriteString(FurnitureItem.Name)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("colour")
        xmlWriter.WriteString(CStr(FurnitureItem.Color))
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("symbol")
        xmlWriter.WriteString(FurnitureItem.Symbol)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("walkover_text")
        xmlWriter.WriteString(FurnitureItem.Walkover)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("isfurniture")
        ' CStr of a Boolean gives True or False, which LoadFurniture's CBool reads back.
        xmlWriter.WriteString(CStr(FurnitureItem.IsFurniture))
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("isblock")
        xmlWriter.WriteString(CStr(FurnitureItem.IsBlock))
        xmlWriter.WriteEndElement()

        ' Closes item, then the root element, before the document is ended and the file closed.
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndDocument()
        xmlWriter.Close()
    End Sub
    ''' <summary>
    ''' Writes one cell element per coordinate, x outer and y inner, over 0 to OverlandMap_maxX and
    ''' 0 to OverlandMap_maxY inclusive, so the map passed must be at least that size; with maxima 2
    ''' and 1 the file holds 6 cells.
    ''' </summary>
    Public Sub SaveOverlandMap(ByVal FilePath As String, ByVal OverlandMap(,) As OutsideMap.OverlandCell)
        Dim xmlWriter As New Xml.XmlTextWriter(FilePath, System.Text.Encoding.UTF8)
        xmlWriter.Formatting = Xml.Formatting.Indented
        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("zeroday_datafile")
        xmlWriter.WriteStartAttribute("filetype")
        xmlWriter.WriteString("overlandmap")
        xmlWriter.WriteEndAttribute()
        xmlWriter.WriteStartAttribute("version")
        xmlWriter.WriteString("1.0")
        xmlWriter.WriteEndAttribute()

        xmlWriter.WriteStartElement("cells")
        For x As Integer = 0 To OverlandMap_maxX
            For y As Integer = 0 To OverlandMap_maxY
                Dim m_Cell As OutsideMap.OverlandCell = OverlandMap(x, y)
                'start tiles
                xmlWriter.WriteStartElement("cell")
                xmlWriter.WriteStartAttribute("x")
                xmlWriter.WriteString(CStr(x))
                xmlWriter.WriteEndAttribute()
                xmlWriter.WriteStartAttribute("y")
                xmlWriter.WriteString(CStr(y))
                xmlWriter.WriteEndAttribute()
                xmlWriter.WriteStartAttribute("observed")
                ' Observed is written as True or False and the terrain type through CStr, which
                ' LoadOverlandMap turns back with CBool and CInt.
                xmlWriter.WriteString(CStr(m_Cell.Observed))
                xmlWriter.WriteEndAttribute()
                xmlWriter.WriteStartAttribute("terraintype")
                xmlWriter.WriteString(CStr(m_Cell.TerrainType))
                xmlWriter.WriteEndAttribute()

                xmlWriter.WriteEndElement()
            Next
        Next
        xmlWriter.WriteEndElement()

        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndDocument()
        xmlWriter.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds a map of the current maximum size; each cell is placed by its x and y attributes,
    ''' so file order does not matter, cells absent from the file keep default values, and
    ''' coordinates past the maxima throw.
    ''' </summary>
    Public Function LoadOverlandMap(ByVal FilePath As String) As OutsideMap.OverlandCell(,)
        Dim nMap(OverlandMap_maxX, OverlandMap_maxY) As OutsideMap.OverlandCell

        Dim doc As New Xml.XmlDocument
        doc.Load(FilePath)

        Dim xn As Xml.XmlNode = doc.SelectSingleNode("/zeroday_datafile/cells")
        'read each cell from the file
        For Each xmlItem As Xml.XmlNode In xn.ChildNodes
            Dim x As Integer = CInt(xmlItem.Attributes("x").Value)
            Dim y As Integer = CInt(xmlItem.Attributes("y").Value)
            nMap(x, y).Observed = CBool(xmlItem.Attributes("observed").Value)
            nMap(x, y).TerrainType = CInt(xmlItem.Attributes("terraintype").Value)

        Next
        Return nMap
    End Function
    ''' <summary>
    ''' Serializes the hero with ItemTypes as extra known types, then reloads the file to adjust the
    ''' root before saving it again; the result is always "success", since any failure throws
    ''' instead.
    ''' </summary>
    Public Function new_SaveHero(ByVal filepath As String, ByVal hero As Hero) As String
        'save heroes
        Dim MySerializer As New XmlSerializer(GetType(Hero), ItemTypes)
        Dim Result As String = "success"
        Dim myWriter As New StreamWriter(filepath)
        MySerializer.Serialize(myWriter, hero)
        myWriter.Close()
        'some modifications
        Dim doc As New Xml.XmlDocument
        doc.Load(filepath)
        ' A derived hero is written with its own type in xsi:type. Setting it to Hero makes
        ' new_LoadHero read it back as the base Hero type. A base Hero carries no such attribute.
        Dim xn As Xml.XmlNode = doc.SelectSingleNode("Hero")
        If xn.Attributes("xsi:type") IsNot Nothing Then xn.Attributes("xsi:type").InnerText = "Hero"
        doc.Save(filepath)
        Return Result
    End Function
    ''' <summary>
    ''' Reads one Hero back with the same extra types as new_SaveHero; the reader is closed even if
    ''' deserializing throws, and the exception reaches the caller.
    ''' </summary>
    Public Function new_LoadHero(ByVal filepath As String) As Hero
        'load a hero from an xml doc
        Dim Hero As Hero
        Dim MySerializer As New XmlSerializer(GetType(Hero), ItemTypes)
        Dim MyReader As New StreamReader(filepath)
        Try
            Hero = CType(MySerializer.Deserialize(MyReader), Hero)
        Finally
            MyReader.Close()
        End Try
        Return Hero
    End Function
End Module

''' <summary>
''' The hero's item commands and the information screens.
''' </summary>
Module m_ItemCommands

    ''' <summary>
    ''' Everything on the cell that can be carried goes into the backpack, gold into GP.
    ''' Furniture and blocking items stay where they are.
    ''' </summary>
    Friend Function kbGet(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As String
        ' One phrase per thing taken goes in here; whether it stays empty decides between the two
        ' closing messages.
        Dim colTaken As New List(Of String)

        ' Out on the overland map the level grid is the building the hero left.
        If m_Hero.Overland Or m_arrLevel(x, y, z).items Is Nothing Then Return "There is nothing here to pick up. "

        With m_arrLevel(x, y, z)
            ' ToArray gives a copy, so items can be taken out of the cell's list in the loop.
            For Each itm As m_Items.Item In .items.ToArray()
                ' Furniture and blocking items are skipped and stay in the cell's list, so a cell
                ' holding only such items gets the "nothing here you can carry" answer.
                If Not (itm.IsFurniture Or itm.IsBlock) Then
                    If TypeOf itm Is m_Items.Gold Then
                        ' Gold is never put in the backpack; its Quantity is added to GP, so a
                        ' pile of 30 gives "30 gold coins" in the message.
                        m_Hero.GP += itm.Quantity
                        colTaken.Add(itm.Quantity & " gold coins")
                    Else
                        m_Hero.Equipment.BackPack.Add(itm)
                        colTaken.Add("the " & itm.Walkover)
                    End If
                    .items.Remove(itm)
                End If
            Next
            ' itemcount is set from the list once after the loop, because isFreeSpace tests
            ' itemcount rather than the list. An emptied list stays on the cell and is not set
            ' back to Nothing.
            .itemcount = .items.Count
        End With

        If colTaken.Count = 0 Then Return "There is nothing here you can carry. "
        Return "You pick up " & String.Join(", ", colTaken.ToArray) & ". "
    End Function

    Friend Function kbDrop() As String
        Dim colNames As New List(Of String)
        Dim intChoice As Integer

        ' The overland check comes first, so out there the hero gets this message even with an
        ' empty backpack.
        If m_Hero.Overland Then Return "You cannot drop things out here. "
        If m_Hero.Equipment.BackPack.Count = 0 Then Return "You are carrying nothing. "

        For Each itm As m_Items.Item In m_Hero.Equipment.BackPack
            colNames.Add(itm.Walkover)
        Next
        ' colNames follows backpack order, so the index ChooseFrom returns is also the backpack
        ' index that DropItem needs.
        intChoice = ChooseFrom("Drop what?", colNames)
        If intChoice = -1 Then Return "You have no such item. "

        Return DropItem(intChoice)
    End Function

    ''' <summary>
    ''' The backpack's item at intItem goes onto the hero's cell.
    ''' </summary>
    Friend Function DropItem(ByVal intItem As Integer) As String
        ' intItem must lie within the backpack. kbDrop only passes an index that ChooseFrom has
        ' checked against the list's count.
        Dim itm As m_Items.Item = CType(m_Hero.Equipment.BackPack(intItem), m_Items.Item)

        m_Hero.Equipment.BackPack.RemoveAt(intItem)
        With m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ)
            ' A cell that never held anything has items as Nothing, so a list is made for it here,
            ' as NewFloor does for new items.
            If .items Is Nothing Then .items = New ArrayList
            .items.Add(itm)
            ' Keeping itemcount in step means isFreeSpace, and so GetFreeFloor, no longer treat
            ' this cell as free.
            .itemcount = .items.Count
        End With

        Return "You drop the " & itm.Walkover & ". "
    End Function

    Friend Function kbDrink() As String
        ' colPotions and colNames are filled together in the same order, so a letter picks the
        ' matching potion. A backpack of Apple, PoHealing, PoPoison gives "a) healing, b) poison",
        ' and "b" picks PoPoison.
        Dim colPotions As New List(Of m_Items.Potion)
        Dim colNames As New List(Of String)
        Dim intChoice As Integer

        For Each itm As m_Items.Item In m_Hero.Equipment.BackPack
            If TypeOf itm Is m_Items.Potion Then
                colPotions.Add(CType(itm, m_Items.Potion))
                colNames.Add(itm.Walkover)
            End If
        Next
        ' Unlike dropping, drinking has no overland check and works anywhere.
        If colPotions.Count = 0 Then Return "You have nothing to drink. "

        intChoice = ChooseFrom("Drink what?", colNames)
        If intChoice = -1 Then Return "You have no such potion. "

        Return Drink(colPotions(intChoice))
    End Function

    ''' <summary>
    ''' The hero drinks a potion from the backpack, which uses it up.
    ''' </summary>
    Friend Function Drink(ByVal potion As m_Items.Potion) As String
        Dim strMessage As String

        ' A liquid answers for itself; the other potions work through the hero's DrinkPotion.
        If TypeOf potion Is m_Items.iLiquidItem Then
            strMessage = CType(potion, m_Items.iLiquidItem).drink(m_Hero)
        Else
            m_Hero.DrinkPotion(potion.PType)
            strMessage = potion.Message
            ' The cause is set only on this path and only if the hero died from the drink. It is
            ' always "poison", whichever potion was drunk.
            If m_Hero.Dead Then m_Hero.KilledBy = "poison"
        End If
        ' The potion is removed on both paths, after its effect.
        m_Hero.Equipment.BackPack.Remove(potion)
        ' Either path may change HP, so the display is refreshed before the message returns.
        UpdateHPDisplay()

        Return strMessage & " "
    End Function

    ''' <summary>
    ''' What the hero wears and holds, then the backpack, until a key is pressed.
    ''' </summary>
    Friend Sub kbInventory()
        ' Names and slots are matched by index, so arrSlotNames and arrSlots must keep the same
        ' order and length, 16 each.
        Dim arrSlotNames() As String = {"Helmet", "Neck", "Cloak", "Girdle", "Armor", "Left hand", "Right hand", "Left ring", "Right ring", _
                                        "Gloves", "Bracers", "Boots", "Missile weapon", "Missiles", "Tool", "Barricade"}
        Dim arrSlots() As Object
        Dim i As Integer

        With m_Hero.Equipment
            arrSlots = New Object() {.Helmet, .Neck, .Cloak, .Girdle, .Armor, .LeftHand, .RightHand, .LeftRing, .RightRing, _
                                     .Gloves, .Bracers, .Boots, .MissleWeapon, .Missles, .Tool, .Barricade}
        End With

        Console.Clear()
        WriteAt(1, 1, "Inventory", ConsoleColor.Yellow)

        WriteAt(1, 3, "Worn and held:", ConsoleColor.Gray)
        For i = 0 To arrSlots.Length - 1
            WriteAt(3, 4 + i, arrSlotNames(i) & ":", ConsoleColor.Gray)
            If arrSlots(i) Is Nothing Then
                WriteAt(19, 4 + i, "-", ConsoleColor.DarkGray)
            Else
                WriteAt(19, 4 + i, CType(arrSlots(i), m_Items.Item).Walkover)
            End If
        Next
        ' The 16 slots fill rows 4 to 19, so gold goes on row 21 and leaves row 20 blank.
        WriteAt(3, 5 + arrSlots.Length, "Gold:", ConsoleColor.Gray)
        WriteAt(19, 5 + arrSlots.Length, CStr(m_Hero.GP), ConsoleColor.Yellow)

        WriteAt(60, 3, "Backpack:", ConsoleColor.Gray)
        If m_Hero.Equipment.BackPack.Count = 0 Then WriteAt(62, 4, "(empty)", ConsoleColor.DarkGray)
        For i = 0 To m_Hero.Equipment.BackPack.Count - 1
            ' The letters match the ones ChooseFrom offers when dropping, since both follow
            ' backpack order.
            WriteAt(62, 4 + i, Chr(97 + i) & ") " & CType(m_Hero.Equipment.BackPack(i), m_Items.Item).Walkover)
        Next

        ' The screen stays until a key is pressed, then RedrawDisplay puts back the normal view
        ' that Console.Clear wiped.
        PressAKey()
        RedrawDisplay()
    End Sub

    ''' <summary>
    ''' The character sheet, until a key is pressed.
    ''' </summary>
    Friend Sub HeroDisplay()
        Dim intRow As Integer

        Console.Clear()
        With m_Hero
            WriteAt(1, 1, "Character sheet", ConsoleColor.Yellow)
            WriteAt(1, 3, .Name & ", " & GetRace(.HeroRace) & " " & GetClass(.HeroClass))

            ' Base scores, with the effective ones (base plus mods) in brackets.
            WriteAt(1, 5, "Strength      " & .Strength & " (" & .EStrength & ")")
            WriteAt(1, 6, "Intelligence  " & .Intelligence & " (" & .EIntelligence & ")")
            WriteAt(1, 7, "Wisdom        " & .Wisdom & " (" & .EWisdom & ")")
            WriteAt(1, 8, "Dexterity     " & .Dexterity & " (" & .EDexterity & ")")
            WriteAt(1, 9, "Constitution  " & .Constitution & " (" & .EConstitution & ")")
            WriteAt(1, 10, "Charisma      " & .Charisma & " (" & .ECharisma & ")")

            WriteAt(1, 12, "HP            " & .CurrentHP & "/" & .HP)
            WriteAt(1, 13, "AC            " & .TotalAC)
            ' This adds the ability modifier of effective Strength to the base bonus. The format
            ' shows the sign, so 3 prints as +3, -1 as -1, and 0 as +0.
            WriteAt(1, 14, "Attack bonus  " & Format(.BaseAtkBonus + AbilityMod(.EStrength), "+0;-0"))
            WriteAt(1, 15, "XP            " & .XP)
            WriteAt(1, 16, "Level         " & .TotalLevels)
            WriteAt(1, 17, "Despair       " & .Despair)
            ' The infection level is shown only while Infected is set. Otherwise the word "none"
            ' is shown.
            WriteAt(1, 18, "Infection     " & If(.Infected, CStr(.InfectionLevel), "none"))

            WriteAt(60, 5, "Skills", ConsoleColor.Yellow)
            intRow = 6
            ' Skills fill column 60 with one row each from row 6, names left and ranks at column
            ' 84.
            For Each mySkill As Skills.Skill In .Skills
                WriteAt(60, intRow, mySkill.Name)
                WriteAt(84, intRow, CStr(mySkill.Ranks))
                intRow += 1
            Next

            WriteAt(1, 20, "Feats", ConsoleColor.Yellow)
            intRow = 21
            For Each myFeat As m_Feats.Feat In .Feats
                WriteAt(1, intRow, myFeat.Name)
                ' WriteWrapped returns the row after the description, so a long description pushes
                ' the next feat further down.
                intRow = WriteWrapped(3, intRow + 1, myFeat.Description, 114)
            Next
        End With

        PressAKey()
        RedrawDisplay()
    End Sub

    ''' <summary>
    ''' Every key ProcessKeyStroke handles, until a key is pressed.
    ''' </summary>
    Friend Sub kbShowKeyBindings()
        Dim arrKeys() As String = { _
            "1-9, arrows  walk, or attack what is in the way", _
            "w            walk on in a direction", _
            ",            pick up", _
            "d            drop", _
            "D            drink", _
            "i            inventory", _
            "@            character sheet", _
            "a            use a skill", _
            "C            chat", _
            "o            open a door", _
            "c            close a door", _
            "k            kick", _
            "s            search", _
            "<            go up stairs", _
            ">            go down stairs, or enter a building", _
            "Q            quit", _
            "?            this help", _
            "", _
            "Debug keys:", _
            "^            +500 XP", _
            ")            invincible on/off", _
            "(            despair check details on/off", _
            "*            massive damage on/off", _
            "&            light: daylight, darkness, torch", _
            "%            zombies ignore you on/off"}

        Console.Clear()
        WriteAt(1, 1, "Keys", ConsoleColor.Yellow)
        For i As Integer = 0 To arrKeys.Length - 1
            WriteAt(3, 3 + i, arrKeys(i))
        Next

        PressAKey()
        RedrawDisplay()
    End Sub

    Friend Function kbChat() As String
        If m_Hero.Overland Then Return "There is nobody here to talk to. "
        Return ChatWith(AskDirection())
    End Function

    ''' <summary>
    ''' What the creature next to the hero in a direction key answers.
    ''' </summary>
    Friend Function ChatWith(ByVal strDirection As String) As String
        Dim x, y As Integer
        Dim intMonster As Integer
        Dim creature As Hero

        ' Target fills x and y by reference from the direction key. It returns False for any key
        ' that is not a direction.
        If Not Target(strDirection, x, y) Then Return "That is not a direction. "

        intMonster = m_arrLevel(x, y, m_Hero.LocZ).Monster
        ' -1 marks a cell with no creature, as NewFloor sets on every cell. Other values index
        ' m_arrMonster.
        If intMonster = -1 Then Return "There is nobody there. "
        creature = CType(m_arrMonster(intMonster), Hero)

        If TypeOf creature Is NPC Then
            With CType(creature, NPC)
                If .Stranger Then
                    ' On meeting, the survivor gives a name, and is known by it from then on.
                    .Stranger = False
                    Return creature.DescribeSelf(True) & " says: """ & .Greeting & " I'm " & .RealName & "."" "
                End If
                ' Once met, an NPC is named by RealName, not by its description.
                Return .RealName & " says: """ & .Greeting & """ "
            End With
        End If

        ' Creatures that are not NPCs answer with their own Chat text and are never named.
        Return creature.DescribeSelf(True) & " says: """ & creature.Chat & """ "
    End Function

    ''' <summary>
    ''' bolValid is set True only when a skill was actually chosen. On a bad key it keeps whatever
    ''' the caller passed in.
    ''' </summary>
    Friend Function kbSkills(ByRef bolValid As Boolean) As String
        Dim colNames As New List(Of String)
        Dim intChoice As Integer

        For Each mySkill As Skills.Skill In m_Hero.Skills
            colNames.Add(mySkill.Name)
        Next
        intChoice = ChooseFrom("Use which skill?", colNames)
        If intChoice = -1 Then Return "You have no such skill. "

        bolValid = True
        ' The skills and colNames share one order, so the chosen index picks the matching skill.
        Return UseSkill(CType(m_Hero.Skills(intChoice), Skills.Skill))
    End Function

    ''' <summary>
    ''' The skill is checked with d20 + ranks + its ability bonus; 10 or more is a success.
    ''' </summary>
    Friend Function UseSkill(ByVal mySkill As Skills.Skill) As String
        ' The check is rolled before the Select, so it is made for every skill, even the ones that
        ' never use it.
        Dim intCheck As Integer = D20() + GetSkillRank(m_Hero, mySkill) + GetSkillBonus(m_Hero, mySkill)
        Dim colFound As New List(Of String)
        Dim strDirection As String

        Select Case mySkill.Name
            Case "Search"
                Return kbSearch()

            Case "Listen"
                If m_Hero.Overland Then Return "There is nothing to listen to out here. "
                ' The bonus lasts for this turn: MainLoop sets it back to 0 before the next key.
                m_Hero.ListenBonus += intCheck
                ' Only living creatures the hero cannot see are listened for. canHeroHear gives ""
                ' when a creature is not heard.
                For Each creature As Hero In m_arrMonster
                    If Not creature.Dead And Not canHeroSee(creature) Then
                        strDirection = canHeroHear(creature)
                        ' If gives MoveSound when it is not Nothing, and "something" otherwise,
                        ' for example "something to the north".
                        If strDirection <> "" Then colFound.Add(If(creature.MoveSound, "something") & " to the " & strDirection)
                    End If
                Next
                If colFound.Count = 0 Then Return "You listen, but hear nothing. "
                Return "You hear " & String.Join(", ", colFound.ToArray) & ". "

            Case "Spot"
                If m_Hero.Overland Then Return "There is nothing to spot out here. "
                For Each creature As Hero In m_arrMonster
                    If Not creature.Dead And canHeroSee(creature) Then colFound.Add("a " & creature.MonsterRace)
                Next
                If colFound.Count = 0 Then Return "You spot nobody about. "
                Return "You spot " & String.Join(", ", colFound.ToArray) & ". "

            Case "First Aid"
                ' Full health is tested before the roll, so an unhurt hero is told so even if the
                ' check would have failed.
                If m_Hero.CurrentHP >= m_Hero.HP Then Return "You have no wounds to treat. "
                If intCheck < 10 Then Return "You fumble with your wounds to no avail. "
                ' The heal is a d4 capped at maximum HP. At 10 of 12 HP, a roll of 4 brings the
                ' hero to 12, not 14.
                m_Hero.CurrentHP = Math.Min(m_Hero.HP, m_Hero.CurrentHP + D4())
                UpdateHPDisplay()
                Return "You dress your wounds. "

            Case Else
                Return "There is nothing here to use " & mySkill.Name & " on. "
        End Select
    End Function

    ''' <summary>
    ''' Lists the names with letters in the message line and reads a key. Returns the chosen
    ''' index, or -1 for a key that names nothing.
    ''' </summary>
    Private Function ChooseFrom(ByVal strPrompt As String, ByVal colNames As List(Of String)) As Integer
        Dim strList As String = strPrompt
        Dim intChoice As Integer

        For i As Integer = 0 To colNames.Count - 1
            strList &= " " & Chr(97 + i) & ") " & colNames(i)
        Next
        MessageHandler(strList, 0, ConsoleColor.White)

        ' Subtracting 97 maps "a" to 0. Upper-case letters and digits come out negative, so with
        ' three names "c" gives 2 while "d", "A" or "1" give -1.
        intChoice = AscW(Console.ReadKey(True).KeyChar) - 97
        If intChoice < 0 Or intChoice >= colNames.Count Then Return -1
        Return intChoice
    End Function

    ''' <summary>
    ''' Writes the text in lines of fewer than intWidth characters, breaking between words, and
    ''' returns the row after the last line.
    ''' </summary>
    Private Function WriteWrapped(ByVal x As Integer, ByVal y As Integer, ByVal strText As String, ByVal intWidth As Integer) As Integer
        Dim strLine As String = ""

        For Each strWord As String In strText.Split(" "c)
            ' The current line is written out before a word that would bring it to intWidth or
            ' more. A first word of intWidth or more characters therefore writes an empty line
            ' first.
            If strLine.Length + strWord.Length >= intWidth Then
                WriteAt(x, y, strLine, ConsoleColor.Gray)
                y += 1
                strLine = ""
            End If
            ' Each word keeps a trailing space, which counts toward the width test for the next
            ' word. With width 10, "aaaa bbbb cc" makes "aaaa bbbb " first and puts "cc" on the
            ' next row.
            strLine &= strWord & " "
        Next
        WriteAt(x, y, strLine, ConsoleColor.Gray)

        ' The row after the last written line is returned, so callers can keep writing below the
        ' text.
        Return y + 1
    End Function

End Module

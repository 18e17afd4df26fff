' Draws the hero's stat panel at fixed screen columns from 102 on, reading every value from
' Globals.m_Hero and writing through WriteAt. DisplayStats writes the labels and DisplayValues
' writes the values beside them. The Update methods redraw one value in place at the same row and
' column DisplayValues uses, and DisplayValues calls three of them itself, so positions must stay
' in step across all of them.
Imports Arch


Module GameUI


#Region "Update"


    ''' <summary>
    ''' Shows BaseAtkBonus plus m_ZeroDay.AbilityMod of EStrength at column 113, just past the
    ''' 11-character "Atk Bonus: " label at 102. Non-negative totals get an explicit sign: 2 and -3
    ''' give "-1", while 2 and 0 give "+2".
    ''' </summary>
    Friend Sub UpdateAtkBonus()
        Dim ColNum As Integer = 113
        ' Blanks six cells first so a shorter value never leaves old digits behind.
        WriteAt(ColNum, 15, "      ", 15, 0, False)
        If Globals.m_Hero.BaseAtkBonus + m_ZeroDay.AbilityMod(Globals.m_Hero.EStrength) >= 0 Then
            WriteAt(ColNum, 15, "+" & CStr(Globals.m_Hero.BaseAtkBonus + m_ZeroDay.AbilityMod(Globals.m_Hero.EStrength)) & "  ", 15, 0, False)
        Else
            WriteAt(ColNum, 15, CStr(Globals.m_Hero.BaseAtkBonus + m_ZeroDay.AbilityMod(Globals.m_Hero.EStrength)) & "  ", 15, 0, False)
        End If
    End Sub

    Friend Sub UpdateACDisplay()
        Dim ColNum As Integer = 106
        ' Column 106 follows the 4-character "AC: " label at 102; the trailing spaces erase
        ' leftover digits when the total gets shorter.
        WriteAt(ColNum, 17, CStr(Globals.m_Hero.TotalAC) & "  ", 15, 0, False)
    End Sub

    ''' <summary>
    ''' Colors current HP by its share of the maximum: code 15 above 75%, 14 above 25% up to 75%, 12
    ''' at or below 25%. CInt rounds halves to even, so with HP 10 the cut-offs are 8 and 2:
    ''' CurrentHP 9 shows 15, 3 shows 14, 2 shows 12.
    ''' </summary>
    Friend Sub UpdateHPDisplay()
        Dim ColNum As Integer = 106
        Dim sHP As String = CStr(Globals.m_Hero.CurrentHP)
        If Globals.m_Hero.CurrentHP <= CInt(Globals.m_Hero.HP * 0.75) And Globals.m_Hero.CurrentHP > CInt(Globals.m_Hero.HP * 0.25) Then WriteAt(ColNum, 11, sHP, 14, 0, False) _
        Else If Globals.m_Hero.CurrentHP <= CInt(Globals.m_Hero.HP * 0.25) Then WriteAt(ColNum, 11, sHP, 12, 0, False) _
        Else WriteAt(ColNum, 11, sHP, 15, 0, False)
        ' The maximum starts right after however many characters the current value took, so the
        ' "/" always touches it, and the trailing spaces clear what a longer earlier line left.
        WriteAt(ColNum + Len(sHP), 11, "/" & CStr(Globals.m_Hero.HP) & "   ", 15, 0, False)
    End Sub

    Friend Sub UpdateLvlDisplay()
        Dim ColNum As Integer = 109
        ' Column 109 is the spot DisplayValues also writes the level to (108 + 1).
        WriteAt(ColNum, 19, CStr(Globals.m_Hero.TotalLevels), 15, 0, False)
    End Sub

    Friend Sub UpdateXPDisplay()
        Dim ColNum As Integer = 106
        ' Column 106 matches the XP position in DisplayValues (108 - 2).
        WriteAt(ColNum, 12, CStr(Globals.m_Hero.XP), 15, 0, False)
    End Sub


#End Region


#Region "Display"
    ''' <summary>
    ''' Writes only the static labels, with color code 7; paired attributes share a row, the second
    ''' label 8 columns to the right.
    ''' </summary>
    Friend Sub DisplayStats()
        Dim ColNum As Integer = 102
        WriteAt(ColNum, 3, "Name:", 7, 0, False)
        WriteAt(ColNum, 4, "Class:", 7, 0, False)
        WriteAt(ColNum, 5, "Race:", 7, 0, False)
        WriteAt(ColNum, 7, "Str:", 7, 0, False)
        WriteAt(ColNum + 8, 7, "Int:", 7, 0, False)
        WriteAt(ColNum, 8, "Wis:", 7, 0, False)
        WriteAt(ColNum + 8, 8, "Dex:", 7, 0, False)
        WriteAt(ColNum, 9, "Con:", 7, 0, False)
        WriteAt(ColNum + 8, 9, "Cha:", 7, 0, False)
        WriteAt(ColNum, 11, "HP:", 7, 0, False)
        WriteAt(ColNum, 12, "XP:", 7, 0, False)
        WriteAt(ColNum, 13, "Turns: ", 7, 0, False)
        WriteAt(ColNum, 15, "Atk Bonus: ", 7, 0, False)
        WriteAt(ColNum, 17, "AC: ", 7, 0, False)
        WriteAt(ColNum, 19, "Level: ", 7, 0, False)

        With Globals.m_Hero
            ' The marker needs both the flag and a positive remaining duration.
            If .Poisoned And .PoisonDuration > 0 Then WriteAt(ColNum, 21, "Poisoned", 10, 0, False)
        End With
    End Sub


    Friend Sub DisplayValues()
        Dim ColNum As Integer = 108
        WriteAt(ColNum, 3, Globals.m_Hero.Name, 15, 0, False)
        WriteAt(ColNum + 1, 4, m_ZeroDay.GetClass(Globals.m_Hero.HeroClass), 15, 0, False)
        WriteAt(ColNum, 5, m_ZeroDay.GetRace(Globals.m_Hero.HeroRace), 15, 0, False)

        ' Each attribute shows its E-prefixed value against the base: code 15 when equal, 10 when
        ' higher, 12 when lower. Left values sit at 107 after a 4-character label at 102, right
        ' ones at 115 after the label at 110; the trailing space clears a second digit when, say,
        ' 10 drops to 9.
        If Globals.m_Hero.EStrength = Globals.m_Hero.Strength Then WriteAt(ColNum - 1, 7, CStr(Globals.m_Hero.EStrength) & " ", 15, 0, False) _
        Else If Globals.m_Hero.EStrength > Globals.m_Hero.Strength Then WriteAt(ColNum - 1, 7, CStr(Globals.m_Hero.EStrength) & " ", 10, 0, False) _
        Else If Globals.m_Hero.EStrength < Globals.m_Hero.Strength Then WriteAt(ColNum - 1, 7, CStr(Globals.m_Hero.EStrength) & " ", 12, 0, False)
        If Globals.m_Hero.EIntelligence = Globals.m_Hero.Intelligence Then WriteAt(ColNum + 7, 7, CStr(Globals.m_Hero.EIntelligence) & " ", 15, 0, False) _
        Else If Globals.m_Hero.EIntelligence > Globals.m_Hero.Intelligence Then WriteAt(ColNum + 7, 7, CStr(Globals.m_Hero.EIntelligence) & " ", 10, 0, False) _
        Else If Globals.m_Hero.EIntelligence < Globals.m_Hero.Intelligence Then WriteAt(ColNum + 7, 7, CStr(Globals.m_Hero.EIntelligence) & " ", 12, 0, False)
        If Globals.m_Hero.EWisdom = Globals.m_Hero.Wisdom Then WriteAt(ColNum - 1, 8, CStr(Globals.m_Hero.EWisdom) & " ", 15, 0, False) _
        Else If Globals.m_Hero.EWisdom > Globals.m_Hero.Wisdom Then WriteAt(ColNum - 1, 8, CStr(Globals.m_Hero.EWisdom) & " ", 10, 0, False) _
        Else If Globals.m_Hero.EWisdom < Globals.m_Hero.Wisdom Then WriteAt(ColNum - 1, 8, CStr(Globals.m_Hero.EWisdom) & " ", 12, 0, False)
        If Globals.m_Hero.EDexterity = Globals.m_Hero.Dexterity Then WriteAt(ColNum + 7, 8, CStr(Globals.m_Hero.EDexterity) & " ", 15, 0, False) _
        Else If Globals.m_Hero.EDexterity > Globals.m_Hero.Dexterity Then WriteAt(ColNum + 7, 8, CStr(Globals.m_Hero.EDexterity) & " ", 10, 0, False) _
        Else If Globals.m_Hero.EDexterity < Globals.m_Hero.Dexterity Then WriteAt(ColNum + 7, 8, CStr(Globals.m_Hero.EDexterity) & " ", 12, 0, False)
        If Globals.m_Hero.EConstitution = Globals.m_Hero.Constitution Then WriteAt(ColNum - 1, 9, CStr(Globals.m_Hero.EConstitution) & " ", 15, 0, False) _
        Else If Globals.m_Hero.EConstitution > Globals.m_Hero.Constitution Then WriteAt(ColNum - 1, 9, CStr(Globals.m_Hero.EConstitution) & " ", 10, 0, False) _
        Else If Globals.m_Hero.EConstitution < Globals.m_Hero.Constitution Then WriteAt(ColNum - 1, 9, CStr(Globals.m_Hero.EConstitution) & " ", 12, 0, False)
        If Globals.m_Hero.ECharisma = Globals.m_Hero.Charisma Then WriteAt(ColNum + 7, 9, CStr(Globals.m_Hero.ECharisma) & " ", 15, 0, False) _
        Else If Globals.m_Hero.ECharisma > Globals.m_Hero.Charisma Then WriteAt(ColNum + 7, 9, CStr(Globals.m_Hero.ECharisma) & " ", 10, 0, False) _
        Else If Globals.m_Hero.ECharisma < Globals.m_Hero.Charisma Then WriteAt(ColNum + 7, 9, CStr(Globals.m_Hero.ECharisma) & " ", 12, 0, False)

        ' HP, attack bonus and AC go through their Update methods, so the full draw and later
        ' in-place redraws produce identical output.
        UpdateHPDisplay()
        WriteAt(ColNum - 2, 12, CStr(Globals.m_Hero.XP), 15, 0, False)
        WriteAt(ColNum + 1, 13, CStr(Globals.m_Hero.TurnCount), 15, 0, False)
        UpdateAtkBonus()
        UpdateACDisplay()
        WriteAt(ColNum + 1, 19, CStr(Globals.m_Hero.TotalLevels), 15, 0, False)
    End Sub
#End Region

End Module

''' <summary>
''' Builds ready-made starting characters on top of Hero. The abstract ZDClass constructor always
''' runs first and sets a human race, all six ability scores to 8 and a placeholder name. A subclass
''' constructor such as Cop then fills in the class, equipment, scores, hit points, skill points,
''' feats, skills and map glyph. Bonuses from the added feats are not folded into the scores here;
''' they are read later through m_Feats.GetFeatBonus.
''' </summary>
Module Classes

    MustInherit Class ZDClass
        Inherits Hero

        Sub New()
            Me.HeroRace = Race.Human
            Me.Strength = 8
            Me.Dexterity = 8
            Me.Constitution = 8
            Me.Wisdom = 8
            Me.Charisma = 8
            Me.Intelligence = 8

            Me.Name = "Default"
        End Sub

    End Class

#Region "Class Starter Stuff"
    Class Cop
        Inherits ZDClass

        Sub New()
            Me.HeroClass = PCClass.Cop
            Me.Description = "Law enforcement officers combine a selection of good skills with a level head. Perfect in situations that demand attention and careful consideration, a cop is excellent at controlling crowds, dealing with difficult situations and handling firearms."

            Me.Equipment.Armor = New m_Armor.KevlarVest
            Me.Equipment.RightHand = New m_Weapons.Nightstick
            Me.Equipment.Boots = New m_Armor.Shoes
            Me.Equipment.Helmet = New m_Armor.RiotHelmet

            Me.Strength = 8
            Me.Dexterity = 8
            Me.Constitution = 8
            Me.Wisdom = 8
            Me.Charisma = 8
            Me.Intelligence = 8

            ' These copy the base scores into the E-prefixed fields, so they must come after the
            ' score assignments above; a later change to Strength and the rest is not reflected
            ' here.
            EStrength = Strength
            EWisdom = Wisdom
            EConstitution = Constitution
            EIntelligence = Intelligence
            EDexterity = Dexterity
            ECharisma = Charisma

            Me.HitDie = 10
            ' Hit points are the hit die plus whatever Dice.D10 returns; for example, a return of
            ' 6 gives HP 16.
            Me.HP = Me.HitDie + Dice.D10()
            Me.CurrentHP = Me.HP
            Me.SkillPoints = 8
            Me.BaseAtkBonus = 1

            ' PoliceTraining gives +1 Str, Dex and Con only through GetFeatBonus, so the stored
            ' scores stay at 8.
            Me.Feats.Add(New m_Feats.PoliceTraining)
            Me.Feats.Add(New m_Feats.NaturalLeader)
            Me.Feats.Add(New m_Feats.WeaponProficiency_Pistols)
            Me.Feats.Add(New m_Feats.WeaponProficiency_Bludgeoning)

            Me.Skills.Add(New Skills.Leadership)
            Me.Skills.Add(New Skills.FirstAid)

            Me.Character = "@"
            Me.Color = ConsoleColor.Blue
        End Sub
    End Class


#End Region

End Module

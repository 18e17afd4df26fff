''' <summary>
''' Runs the per-turn rules for characters: adjacency, saving throws, despair, infection, poison,
''' confusion, sleep, item stat modifiers, healing, levelling and XP awards. Most routines work on
''' the hero held in Globals.m_Hero. The others take a Hero or a late-bound object that exposes the
''' same fields. Despair and item modifiers only change the StrMods/DexMods/… totals, and
''' UpdateEffectiveStats turns those into the E-prefixed scores that AbilityMod reads in saves and
''' checks. HeroLevelUpCheck calls it on every run, so stat changes take effect once it has run.
''' Status words are drawn at fixed console positions with WriteAt, and several functions return
''' message text for the caller to show.
''' </summary>
Module Character

	''' <summary>
	''' Parameters are untyped, so locX/locy are late-bound and only need to exist on the objects
	''' passed. This is a king-move test: (5,5) and (6,4) give 1 and 1, which is in range, while
	''' (5,5) and (7,5) give a 2 on x, which is not. A character is in range of itself.
	''' </summary>
	Friend Function InThreatRange(ByVal Character1, ByVal Character2) As Boolean
		Dim xDistance, yDistance As Integer

		xDistance = Math.Abs(Character1.locX - Character2.locX)
		yDistance = Math.Abs(Character1.locy - Character2.locy)

		If xDistance <= 1 And yDistance <= 1 Then
			Return True
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Called once per turn with the Despair_*ThisTurn counters already filled in elsewhere. It
	''' adds despair on a failed Will save, then adjusts stat modifiers when Despair moves into a
	''' different band than OldDespair held. It returns debug text only for the hero with the debug
	''' flag set.
	''' </summary>
	Friend Function DoDespairCheck(ByRef Character As m_ZeroDay.Hero) As String

		'resolve visible despair causes

		Dim DespairDC As Integer

		Dim output As String = ""

		' Each sighting count is weighted by a Levels.Despairs value, and living people seen
		' reduce the DC. The sum is clamped to 0..30 below, so many zombies never push the DC past
		' 30.
		DespairDC += Character.Despair_ZombiesNearSeenThisTurn * Levels.Despairs.ZombieNear
		DespairDC += Character.Despair_ZombiesFarSeenThisTurn * Levels.Despairs.ZombieFar
		DespairDC += Character.Despair_DeadSeenThisTurn * Levels.Despairs.DeadPeople
		DespairDC += Character.Despair_DamageTakenThisTurn * Levels.Despairs.Damage
		DespairDC -= Character.Despair_AliveSeenThisTurn * Levels.Despairs.AlivePeople

		'sanity check
		If DespairDC > 30 Then
			DespairDC = 30
		End If
		If DespairDC < 0 Then
			DespairDC = 0
		End If

		If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
			output = "DEBUG: Despair DC: " & CStr(DespairDC) & "| "
		End If

		' The DC doubles as the despair gained on a failure, so a clamped DC of 30 also caps the
		' gain from one check at 30.
		If DespairDC > 0 Then		'a Will save is only necessary if DC > 0, otherwise, despair chance is insignificant

			If DoWillSave(Character, DespairDC) Then
				If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
					output &= "success. "
				End If
			Else
				If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
					output &= "fail. " & "+" & DespairDC & " Despair. "
				End If
				Character.Despair += DespairDC
			End If

		End If

		Dim currentdespair As Integer = Character.Despair
		Dim olddespair As Integer = Character.OldDespair

		If Character Is Globals.m_Hero Then
			' Blanks the ten-character status field before a band label is written over it; in the
			' lowest band it is left blank.
			WriteAt(102, 26, "          ", 15, 0, False)
		End If
		' Each band applies modifier deltas only when OldDespair lay in a different band. An old
		' value inside the same band matches neither inner branch, so the modifiers stay as they
		' are on repeat turns.
		If currentdespair >= Levels.DespairLevels.Shaken And currentdespair < Levels.DespairLevels.Scared Then
			If Character Is Globals.m_Hero Then
				WriteAt(102, 26, "Shaken", 15, 0, False)
			End If

			' Coming down from Scared or above reverses part of the heavier penalties. Rising from
			' below Shaken adds +2 Str/Dex and -2 Int.
			If olddespair >= Levels.DespairLevels.Scared Then
				Character.StrMods -= 2
				Character.DexMods -= 2
				Character.ChaMods += 2
			ElseIf olddespair < Levels.DespairLevels.Shaken Then
				Character.StrMods += 2
				Character.DexMods += 2
				Character.IntMods -= 2
			End If

		ElseIf currentdespair >= Levels.DespairLevels.Scared And currentdespair < Levels.DespairLevels.Petrified Then
			If Character Is Globals.m_Hero Then
				WriteAt(102, 26, "Frightened", 15, 0, False)
			End If

			' Only a move down from Petrified or up from below Scared is handled. The deltas undo
			' or add the difference between the two bands' modifier sets.
			If olddespair >= Levels.DespairLevels.Petrified Then
				Character.StrMods += 4
				Character.DexMods += 4
				Character.ChaMods += 2
				Character.IntMods += 2
			ElseIf olddespair < Levels.DespairLevels.Scared Then
				Character.StrMods += 2
				Character.DexMods += 2
				Character.ChaMods -= 2
			End If

		ElseIf currentdespair >= Levels.DespairLevels.Petrified And currentdespair < Levels.DespairLevels.LosingIt Then
			If Character Is Globals.m_Hero Then
				WriteAt(102, 26, "Petrified", 15, 0, False)
			End If

			If olddespair >= Levels.DespairLevels.LosingIt Then
				Character.StrMods += 4
				Character.DexMods += 4
				Character.IntMods += 2
				Character.ChaMods += 2
			ElseIf olddespair < Levels.DespairLevels.Petrified Then
				Character.StrMods -= 4
				Character.DexMods -= 4
				Character.IntMods -= 2
				Character.ChaMods -= 2
			End If

		ElseIf currentdespair >= Levels.DespairLevels.LosingIt And currentdespair < Levels.DespairLevels.Catatonic Then
			If Character Is Globals.m_Hero Then
				WriteAt(102, 26, "Losing It", 15, 0, False)
			End If

			If olddespair >= Levels.DespairLevels.Catatonic Then
				Character.StrMods += 4
				Character.DexMods += 4
				Character.IntMods += 2
				Character.ChaMods += 2
			ElseIf olddespair < Levels.DespairLevels.LosingIt Then
				Character.StrMods -= 4
				Character.DexMods -= 4
				Character.IntMods -= 2
				Character.ChaMods -= 2
			End If

		ElseIf currentdespair >= Levels.DespairLevels.Catatonic Then
			If Character Is Globals.m_Hero Then
				WriteAt(102, 26, "Catatonic", 15, 0, False)
			End If

			' Catatonic has no band above it, so only an entry from below changes the modifiers.
			If olddespair < Levels.DespairLevels.Catatonic Then
				Character.StrMods -= 4
				Character.DexMods -= 4
				Character.IntMods -= 2
				Character.ChaMods -= 2
			End If

		Else
			'Lower than Shaken but higher than 0 normal
			If olddespair >= Levels.DespairLevels.Shaken Then
				Character.StrMods -= 2
				Character.DexMods -= 2
				Character.IntMods += 2
			End If

		End If

		' Storing the current value is what makes the band deltas fire once per change. Without
		' it, every call would reapply them and the modifiers would drift without limit.
		Character.OldDespair = currentdespair

		If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then

			output &= Character.Despair_ZombiesNearSeenThisTurn & " Zs close, " & Character.Despair_ZombiesFarSeenThisTurn & " far. "

		End If

		If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
			output &= "Alive seen: " & Character.Despair_AliveSeenThisTurn & ". "
		End If

		If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
			output &= "Dead seen: " & Character.Despair_DeadSeenThisTurn & ". "
		End If

		If Globals.debug_DespairCheckInfo And Character Is Globals.m_Hero Then
			output &= "Despair: " & Character.Despair & " "
		End If

		Return output

	End Function
	''' <summary>
	''' Both sides roll d20 plus their grapple feat bonus and Strength modifier. Ties go to
	''' Character1, so a 14 against 14 returns True.
	''' </summary>
	Friend Function DoOpposedStrengthCheck(ByVal Character1 As m_ZeroDay.Hero, ByVal Character2 As m_ZeroDay.Hero) _
				As Boolean

		'returns true if c1 wins, false otherwise

		Dim c1Result As Integer = m_Feats.GetFeatBonus(Character1, m_Feats.Bonuses.GrappleCheckBonus)
		Dim c2Result As Integer = m_Feats.GetFeatBonus(Character2, m_Feats.Bonuses.GrappleCheckBonus)

		c1Result += Dice.D20 + AbilityMod(Character1.EStrength)
		c2Result += Dice.D20 + AbilityMod(Character2.EStrength)

		If c1Result >= c2Result Then
			Return True 'c1 wins
		Else
			Return False 'c2 wins
		End If

	End Function
	''' <summary>
	''' On a passed Fortitude save nothing changes apart from the hero's message and log line. A
	''' failure on an already infected character also changes nothing.
	''' </summary>
	Friend Function InfectCharacter(ByRef Character As m_ZeroDay.Hero, ByVal DC As Integer) As String
		'only call this function on first infection, for subsequent resist fort save and call InfectionProgression()
		Dim output As String = ""

		If DoFortitudeSave(Character, DC) Then 'resists infection.
			If Character Is Globals.m_Hero Then
				output = "You feel your body rally against the wound. "
				If LogHandler.VerboseLog Then
					LogHandler.WriteToLog("- " & Character.Name & " at (" & Character.LocX & "," & Character.LocY & _
					") resisted infection")
				End If
			Else
			End If

		Else 'is infected

			If Not Character.Infected Then
				Character.Infected = True
				If LogHandler.VerboseLog Then
					LogHandler.WriteToLog("- " & Character.Name & " at (" & Character.LocX & "," & Character.LocY & _
																") was infected")
				End If

				' Maps the save DC to a starting infection level: DC 15 gives 25, DC 20 gives 75
				' and DC 25 gives 150. Any other DC, such as 18 or 30, gives 5.
				Select Case DC - 15 'the DC = 15 for an attempt to save against 0 infection level. 
					Case 0
						Character.InfectionLevel = 25
						If Character Is Globals.m_Hero Then
							output = "The wound burns and you feel uneasy. "
						Else
						End If
					Case 5
						Character.InfectionLevel = 75
						If Character Is Globals.m_Hero Then
							output = "The wound oozes pus and a fiery pain shoots through your body. "
						Else
						End If
					Case 10
						Character.InfectionLevel = 150
						If Character Is Globals.m_Hero Then
							output = "The wound leaks blood and pus and you vomit uncontrollably. "
						Else
						End If
					Case Else
						Character.InfectionLevel = 5
						If Character Is Globals.m_Hero Then
							output = "The wound tingles oddly. "
						Else
						End If
				End Select

			End If



		End If

		Return output
	End Function
	''' <summary>
	''' Runs each turn and returns the hero-facing message for the level reached. Non-human NPCs are
	''' skipped entirely, because only humans or the hero pass the first test.
	''' </summary>
	Friend Function InfectionProgression(ByRef Character As m_ZeroDay.Hero) As String
		Dim returnString As String = ""

		'handling infection
		If (Character.MonsterRace = "human") Or (Character Is Globals.m_Hero) Then
			If Character.Infected = True Then
				'raise infection one unit per turn
				Character.InfectionLevel += Globals.InfectionSpeed_Alive

				'if infected, increase infection
				' The lower levels are matched with equality, so HP loss and the message happen
				' only on the turn the level lands exactly on that value. A level that steps past
				' a value skips it. From Deadly upward every turn costs 2 HP.
				Select Case Character.InfectionLevel
					Case Is = Levels.InfectionLevels.Negligible
						returnString = "Your wounds ache. "
						Character.CurrentHP -= 2
					Case Is = Levels.InfectionLevels.Low
						returnString = "Your wounds burn terribly. "
						Character.CurrentHP -= 2
					Case Is = Levels.InfectionLevels.Moderate
						returnString = "A horrible fever wracks your body. "
						Character.CurrentHP -= 4
					Case Is = Levels.InfectionLevels.High
						returnString = "You vomit until your stomach is empty. Your limbs feel numb. "
						Character.CurrentHP -= 6
					Case Is >= Levels.InfectionLevels.Deadly '>= for the rest of fatal infection levels
						returnString = "Your joints ache, your head pounds with pain and you shiver uncontrollably. "
						Character.CurrentHP -= 2
					Case Else
						returnString = ""
				End Select
			Else
				returnString = ""
			End If
			' This HP test sits outside the Infected check. Any human NPC at 0 HP or below is
			' therefore slain here, whatever the cause, while the hero's death is left to other
			' code.
			If Character.CurrentHP <= 0 And Not Character Is Globals.m_Hero Then
				'infection may have killed a non player character
				Slay(Character)

			End If

		End If


		Return returnString
	End Function
	''' <summary>
	''' A natural 1 always poisons. Otherwise the roll plus resistance plus Con modifier must beat 5
	''' + 2×level. At level 3 the target is 11, so a roll of 8 with 0 resistance and +1 Con gives 9
	''' and poisons.
	''' </summary>
	Friend Sub PoisonHero()
		Dim roll As Short
		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		roll = CShort(D20())

		If roll = 1 Or roll + Character.PoisonResistance + AbilityMod(Character.EConstitution) < (5 + Character.CurrentLevel * 2) Then
			Character.Poisoned = True
			'find poison dur - (10-con bonus)d12
			Character.PoisonDuration = CShort(Character.PoisonDuration + (((10 - AbilityMod(Character.EConstitution)) * D6) + (D20() * D12 * Character.CurrentLevel)))
			If Character.Poisoned And Character.PoisonDuration > 0 Then
				WriteAt(61, 20, "Poisoned", 10, 0, False)
			End If
		Else
		End If
		' Clears only the local reference; the hero object in Globals.m_Hero is untouched.
		Character = Nothing
	End Sub
	''' <summary>
	''' Appends to the message passed in and returns it, ticking confusion down once per call. When
	''' the count reaches exactly 0, the label is redrawn with colour 0 where ConfuseHero used 15,
	''' and the flag is cleared.
	''' </summary>
	Friend Function CheckForConfusion(ByVal strMessage As String) As String
		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		If Character.Confused And Character.ConfusionDuration > 0 Then
			strMessage &= "You are confused. "
			Character.ConfusionDuration -= 1S
			If Character.ConfusionDuration = 0 Then
				WriteAt(61, 21, "Confused", 0, 0, False)
				strMessage &= "Your head begins to clear. "
				Character.Confused = False
			End If
		End If

		Character = Nothing
		Return strMessage

	End Function
	''' <summary>
	''' XP needed to reach a level: level 2 needs 500×2×1 = 1000 and level 3 needs 3000, while
	''' levels 0 and 1 give 0. HeroLevelUpCheck passes TotalLevels + 1.
	''' </summary>
	Friend Function LevelLookup(ByVal level As Integer) As Integer
		Return 500 * (level * (level - 1))
	End Function
	''' <summary>
	''' Each call is one turn of poison. There is a 1-in-10 chance of d4 damage, then the duration
	''' drops by one. When it ends there is a 1-in-4 chance of +1 permanent PoisonResistance.
	''' </summary>
	Friend Function CheckForPoison(ByVal strMessage As String) As String
		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		If Character.Poisoned And Character.PoisonDuration > 0 Then
			If D10() = 1 Then
				Character.CurrentHP -= D4()
				strMessage &= "The poison continues to harm you. "
			End If

			Character.PoisonDuration -= 1S
			If Character.PoisonDuration = 0 Then
				WriteAt(61, 20, "Poisoned", 0, 0, False)
				If D4() = 1 Then Character.PoisonResistance += 1S
				Character.Poisoned = False
			End If

			' Death is checked after the tick, so damage on the final turn can still kill. Dead
			' and KilledBy are set here, and the caller reads them.
			If Character.CurrentHP <= 0 Then
				'Ouch
				Character.Dead = True
				Character.KilledBy = "poison"
				UpdateHPDisplay()
				strMessage &= "You die."

			End If
		End If

		Character = Nothing
		Return strMessage
	End Function
	Friend Function SleepHero() As String
		Dim strMessage As String = ""
		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		' Sleep takes hold only when the d20 is strictly above SleepResist, so a SleepResist of 20
		' or more never lets it through. The duration is 1 plus the product of two d4 rolls.
		If D20() > Character.SleepResist Then
			strMessage = "Uhoh, strange magic is... Zzzzzzzz... "
			Character.Sleeping = True
			Character.SleepDuration = CShort(1 + (D4() * D4()))
			If Character.Sleeping And Character.SleepDuration > 0 Then
				WriteAt(61, 22, "Sleeping", 15, 0, False)
			End If
		End If
		Character = Nothing
		Return strMessage
	End Function
	''' <summary>
	''' Confusion always applies with no save, and each call adds 6 plus a d8 roll on top of any
	''' time left. CheckForConfusion later counts it down.
	''' </summary>
	Friend Sub ConfuseHero()
		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		Character.Confused = True
		Character.ConfusionDuration += CShort(6 + D8())
		If Character.Confused And Character.ConfusionDuration > 0 Then
			WriteAt(61, 21, "Confused", 15, 0, False)
		End If

		Character = Nothing
	End Sub
	''' <summary>
	''' Character is late-bound, so any object with WillSave and EWisdom works. The save passes on a
	''' tie: a roll of 12 with WillSave 2 and Wis modifier +1 gives 15, which passes DC 15.
	''' </summary>
	Friend Function DoWillSave(ByVal Character As Object, ByVal DC As Integer) As Boolean

		Dim result As Integer

		result = D20()

		If result + (Character.WillSave + AbilityMod(Character.EWisdom)) >= DC Then
			Return True
			'willsave passed!
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Same pattern as DoWillSave, using FortitudeSave and the Constitution modifier.
	''' InfectCharacter uses it to resist infection.
	''' </summary>
	Friend Function DoFortitudeSave(ByVal Character As Object, ByVal DC As Integer) As Boolean

		Dim result As Integer

		result = D20()

		If result + (Character.FortitudeSave + AbilityMod(Character.EConstitution)) >= DC Then
			Return True
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Returns only the ability modifier of the stat named by the skill's BonusFrom. Ranks come
	''' from GetSkillRank. Nothing returned from an Integer function is 0.
	''' </summary>
	Public Function GetSkillBonus(ByVal Character As m_ZeroDay.Hero, ByVal myskill As Skills.Skill) As Integer
		'return bonus to hit, not stat bonus

		Dim stat As Skills.Stat = myskill.BonusFrom

		Select Case stat
			Case Is = Skills.Stat.Cha
				Return AbilityMod(Character.ECharisma)
			Case Is = Skills.Stat.Con
				Return AbilityMod(Character.EConstitution)
			Case Is = Skills.Stat.Dex
				Return AbilityMod(Character.EDexterity)
			Case Is = Skills.Stat.Int
				Return AbilityMod(Character.EIntelligence)
			Case Is = Skills.Stat.Str
				Return AbilityMod(Character.EStrength)
			Case Is = Skills.Stat.Wis
				Return AbilityMod(Character.EWisdom)
			Case Else
				Return Nothing
		End Select

	End Function
	''' <summary>
	''' Matches by Name against the character's skill list and returns the first match's ranks. A
	''' skill the character lacks gives 0, the same as zero ranks.
	''' </summary>
	Friend Function GetSkillRank(ByVal Character As m_ZeroDay.Hero, ByVal Skillname As Skills.Skill) As Integer

		'This function returns the number of ranks, not the mod total
		Dim mySkill As Skills.Skill

		For Each mySkill In Character.Skills

			If mySkill.Name = Skillname.Name Then
				Return mySkill.Ranks
			End If

		Next

		'character does not have the skill
		Return Nothing

	End Function
	''' <summary>
	''' Only Cop and Priest get a bonus; every other class gets 0. CInt rounds halves to even, so
	''' 6 levels give 4.5 and then 4, and 5 levels give 3.75 and then 4.
	''' </summary>
	Private Function BaseAtkBonus(ByVal heroClass As Integer) As Integer
		' The level comes from Globals.m_Hero rather than a parameter, so this reflects the hero
		' even though only a class is passed.
		Select Case heroClass
			Case Is = PCClass.Cop, PCClass.Priest
				Return CInt(Globals.m_Hero.TotalLevels * 0.75)
		End Select
	End Function

	''' <summary>
	''' Exact inverse of AddMod. Calls must pair up for the same item, or the modifier totals and AC
	''' keep the leftover bonus. The E-scores change only after UpdateEffectiveStats.
	''' </summary>
	Friend Sub RemoveMod(ByVal item) 'not a known class because of format.vb

		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		Select Case item.StatAffected
			Case Is = m_ZeroDay.PCStats.strength
				Character.StrMods -= item.StatBonus
			Case Is = m_ZeroDay.PCStats.intelligence
				Character.IntMods -= item.StatBonus
			Case Is = m_ZeroDay.PCStats.wisdom
				Character.WisMods -= item.StatBonus
			Case Is = m_ZeroDay.PCStats.dexterity
				Character.DexMods -= item.StatBonus
			Case Is = m_ZeroDay.PCStats.constitution
				Character.ConMods -= item.StatBonus
			Case Is = m_ZeroDay.PCStats.charisma
				Character.ChaMods -= item.StatBonus
		End Select

		Character.AC -= item.ACBonus

		Character = Nothing

	End Sub
	''' <summary>
	''' Adds the item's single stat bonus and its AC bonus to the hero. An item whose StatAffected
	''' matches no case still gets its AC bonus applied.
	''' </summary>
	Friend Sub AddMod(ByVal item) 'not a known class because of format.vb


		Dim Character As m_ZeroDay.Hero = Globals.m_Hero

		Select Case item.StatAffected
			Case Is = m_ZeroDay.PCStats.strength
				Character.StrMods += item.StatBonus
			Case Is = m_ZeroDay.PCStats.intelligence
				Character.IntMods += item.StatBonus
			Case Is = m_ZeroDay.PCStats.wisdom
				Character.WisMods += item.StatBonus
			Case Is = m_ZeroDay.PCStats.dexterity
				Character.DexMods += item.StatBonus
			Case Is = m_ZeroDay.PCStats.constitution
				Character.ConMods += item.StatBonus
			Case Is = m_ZeroDay.PCStats.charisma
				Character.ChaMods += item.StatBonus
		End Select

		Character.AC += item.ACBonus

		Character = Nothing
	End Sub

	''' <summary>
	''' Rebuilds every effective score as base plus accumulated modifiers. Despair, items and
	''' level-up stat picks all need this before AbilityMod sees their effect.
	''' </summary>
	Friend Sub UpdateEffectiveStats()
		With Globals.m_Hero

			.EStrength = CInt(.Strength) + .StrMods
			.EIntelligence = CInt(.Intelligence) + .IntMods
			.EWisdom = CInt(.Wisdom) + .WisMods
			.EDexterity = CInt(.Dexterity) + .DexMods
			.EConstitution = CInt(.Constitution) + .ConMods
			.ECharisma = CInt(.Charisma) + .ChaMods

		End With
	End Sub
	Friend Sub HeroLevelUpCheck()

		'check for leveling
		Dim HPIncrease As Short
		Dim key As ConsoleKeyInfo
		Dim validSelect As Boolean
		' This is an If, not a loop, so at most one level is gained per call. Surplus XP carries
		' into the next call.
		If Globals.m_Hero.XP >= LevelLookup(Globals.m_Hero.TotalLevels + 1) Then
			MessageHandler("You went up a level. You feel more powerful.", 0, ConsoleColor.White)
			More(46, 0)
			WriteAt(1, 0, CLEARSPACE, 15, 0, False)
			Globals.m_Hero.TotalLevels += 1
			UpdateLvlDisplay()

			Globals.m_Hero.BaseAtkBonus = BaseAtkBonus(Globals.m_Hero.HeroClass)
			UpdateAtkBonus()

			' Every fourth total level, for HeroClass above 0, the player chooses a stat. The loop
			' keeps reading keys while validSelect stays False, and keys 1 to 6 end it.
			If Globals.m_Hero.TotalLevels Mod 4 = 0 And Globals.m_Hero.HeroClass > 0 Then
				MessageHandler("You may increase a stat by 1 point.", 0, ConsoleColor.White)
				More(37, 0)
				WriteAt(1, 0, CLEARSPACE, 15, 0, False)

				MessageHandler("Please select 1-6 (Str, Int, Wis, Dex, Con, Cha): ", 0, ConsoleColor.White)
				Console.CursorLeft = 51
				Console.CursorTop = 0
				Console.CursorVisible = True
				validSelect = False
				Do While validSelect = False
					key = Console.ReadKey
					With Globals.m_Hero
						Select Case key.KeyChar.ToString
							Case 1
								.Strength += 1S
								validSelect = True
							Case 2
								.Intelligence += 1S
								validSelect = True
							Case 3
								.Wisdom += 1S
								validSelect = True
							Case 4
								.Dexterity += 1S
								validSelect = True
							Case 5
								.Constitution += 1S
								validSelect = True
							Case 6
								.Charisma += 1S
								validSelect = True
							Case Else
								validSelect = False
						End Select
					End With
				Loop
				UpdateEffectiveStats()
				WriteAt(1, 0, CLEARSPACE, 15, 0, False)
				Console.CursorVisible = False
			End If

			' Random.Next excludes its upper bound, so HitDie + 1 yields 1..HitDie. With HitDie 8,
			' a roll of 5 and Con +1, both max and current HP rise by 6.
			HPIncrease = CShort(RND.Next(1, Globals.m_Hero.HitDie + 1) + AbilityMod(Globals.m_Hero.EConstitution))

			Globals.m_Hero.HP += HPIncrease
			Globals.m_Hero.CurrentHP += HPIncrease

			UpdateHPDisplay()

		End If

		'don't delete this - otherwise the ability scores never recover from despair
		UpdateEffectiveStats()

		If Not Globals.m_Hero.Overland Then
			DisplayValues()
		End If

	End Sub
	''' <summary>
	''' XP for defeating a creature of the given challenge rating, from tables keyed by the hero's
	''' TotalLevels. A level of 0 or a CR matching no branch gives 0.
	''' </summary>
	Friend Function AwardXP(ByVal CR As Single) As Integer
		Dim myXP As Integer
		Dim PlayerLevel As Integer = Globals.m_Hero.TotalLevels

	' CRs above the table recurse on CR − 2 and double. At level 2, CR 5 gives 2 × AwardXP(3) = 2
	' × 900 = 1800, and CR 6 gives 2 × 1350 = 2700.
	If PlayerLevel > 0 AndAlso PlayerLevel < 4 Then
		If CR >= 0 AndAlso CR <= 3 Then
			myXP = CInt(CR * 300)
		ElseIf CR = 4 Then
			myXP = 1350
		ElseIf CR > 4 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 4 Then
		If CR >= 0 AndAlso CR <= 2 Then
			myXP = CInt(CR * 300)
		ElseIf CR = 3 Then
			myXP = 800
		ElseIf CR > 3 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 5 Then
		If CR >= 0 AndAlso CR <= 1 Then
			myXP = CInt(CR * 300)
		ElseIf CR >= 2 AndAlso CR <= 3 Then
			myXP = CInt(CR * 250)
		ElseIf CR > 3 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 6 Then
		If CR >= 0 AndAlso CR <= 1 Then
			myXP = CInt(CR * 300)
		ElseIf CR = 2 Then
			myXP = 450
		ElseIf CR > 2 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 7 Then
		If CR >= 0 AndAlso CR <= 1 Then
			myXP = CInt(CR * 263)
		ElseIf CR = 2 Then
			myXP = 394
		ElseIf CR = 3 Then
			myXP = 525
		ElseIf CR = 4 Then
			myXP = 700
		ElseIf CR > 4 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 8 Then
		If CR >= 0 AndAlso CR <= 1 Then
			myXP = CInt(CR * 200)
		ElseIf CR = 2 Then
			myXP = 300
		ElseIf CR = 3 Then
			myXP = 450
		ElseIf CR = 4 Then
			myXP = 600
		ElseIf CR > 4 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 9 Then
		' From level 9 on, low CRs give nothing. At level 9, CR 5 gives 2 × AwardXP(3) = 676.
		If CR < 2 Then
			myXP = 0
		ElseIf CR = 2 Then
			myXP = 225
		ElseIf CR = 3 Then
			myXP = 338
		ElseIf CR = 4 Then
			myXP = 506
		ElseIf CR > 4 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 10 Then
		If CR < 3 Then
			myXP = 0
		ElseIf CR = 3 Then
			myXP = 250
		ElseIf CR = 4 Then
			myXP = 375
		ElseIf CR = 5 Then
			myXP = 563
		ElseIf CR > 5 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 11 Then
		If CR < 4 Then
			myXP = 0
		ElseIf CR = 4 Then
			myXP = 250
		ElseIf CR = 5 Then
			myXP = 375
		ElseIf CR = 6 Then
			myXP = 563
		ElseIf CR > 6 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel = 12 Then
		If CR < 5 Then
			myXP = 0
		ElseIf CR = 5 Then
			myXP = 250
		ElseIf CR = 6 Then
			myXP = 375
		ElseIf CR = 7 Then
			myXP = 563
		ElseIf CR > 7 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	ElseIf PlayerLevel > 12 Then
		' Above level 12 the table slides with level. At level 13, CR 6 gives 250, CR 8 gives 563,
		' and CR 9 gives 2 × AwardXP(7) = 750.
		If CR < Globals.m_Hero.TotalLevels - 7 Then
			myXP = 0
		ElseIf CR = Globals.m_Hero.TotalLevels - 7 Then
			myXP = 250
		ElseIf CR = Globals.m_Hero.TotalLevels - 6 Then
			myXP = 375
		ElseIf CR = Globals.m_Hero.TotalLevels - 5 Then
			myXP = 563
		ElseIf CR > Globals.m_Hero.TotalLevels - 5 Then
			myXP = (AwardXP(CR - 2) * 2)
		End If
	End If
	Return myXP
End Function
	''' <summary>
	''' Called each turn: one HP regenerates every xTurns turns, then despair decays.
	''' </summary>
	Friend Sub HeroHealing()
		Dim xTurns As Integer

		' A better Con heals faster: a +2 modifier gives every 25 turns and −1 gives every 40. A
		' modifier of +7 or more would reach 0 or less, so it is clamped to 1 to keep the Mod
		' divisor nonzero.
		xTurns = (35 - (AbilityMod(Globals.m_Hero.EConstitution) * 5))
		If xTurns < 1 Then xTurns = 1

		If Globals.m_Hero.TurnCount Mod xTurns = 0 And Globals.m_Hero.CurrentHP < Globals.m_Hero.HP Then
			Globals.m_Hero.CurrentHP += 1
			UpdateHPDisplay()
		End If

		'despair recovery
		With Globals.m_Hero
			' Despair drops by the Wisdom modifier when that is positive, otherwise by 1. It is
			' then held in 0..200.
			If .Despair > 0 Then
				If AbilityMod(Globals.m_Hero.EWisdom) > 0 Then

					.Despair -= AbilityMod(Globals.m_Hero.EWisdom)

				Else

					.Despair -= 1

				End If

				If .Despair < 0 Then

					.Despair = 0

				ElseIf .Despair > 200 Then

					.Despair = 200

				End If

			End If

		End With
	End Sub

End Module

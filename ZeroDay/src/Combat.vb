''' <summary>
''' Resolves one melee attack between two Hero objects and returns the text the player should read
''' about it. Attack rolls to hit against the victim's total AC and picks damage from the attacker's
''' first attack entry or right-hand weapon. It then handles zombie grabs and bites, applies the
''' damage and, on a kill, clears grapple links, eases despair, awards XP, places a corpse and sets
''' nearby monsters to eat it. AttackMessage is called from Attack only after damage lands; it adds
''' flavour text keyed to how hard the blow was and, for zombies biting a grappled victim, appends
''' InfectCharacter's result. Both functions read and change shared state: m_Hero, m_arrLevel,
''' m_arrMonster and the random source in m_RandomTables.
''' </summary>
Module Combat

    ''' <summary>
    ''' Sorts the blow into three tiers by comparing Damage with fractions of maxDamage, using
    ''' strict greater-than. With maxDamage 8, a damage of 7 beats 6 and is the top tier. A damage
    ''' of 6 is not above 6, but beats 4, so it is the middle tier. A damage of 4 is not above 4 and
    ''' lands in the lowest tier.
    ''' </summary>
    Public Function AttackMessage(ByVal Attacker As Hero, ByVal Victim As Hero, ByVal maxDamage As Integer, ByVal Damage As Integer) As String

        Dim sDamageSuffix As String
        sDamageSuffix = ""

        ' The zombie-bite texts read AttackList(0), so a zombie attacker needs at least one attack
        ' entry. Both sides of And are evaluated, because And does not short-circuit.
        If Victim.GrappleState = GrappleState.Grappled And Attacker.MonsterRace = "zombie" Then
            Select Case Damage
                Case Is > (maxDamage * 0.75)
                    If Victim Is m_Hero Then
                        sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " you savagely with their " & Attacker.AttackList(0).name & "! "
                    Else
                        If canHeroSee(Victim) Then
                            sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " " & Victim.DescribeSelf(False, False) & " savagely with their " & Attacker.AttackList(0).name & "! "
                        End If
                    End If

                    ' InfectCharacter is called in every tier of this branch, even when the hero
                    ' cannot see the victim. Its second argument falls from 25 to 20 to 15 as the
                    ' tier drops, and whatever string it returns is appended to the message.
                    sDamageSuffix += InfectCharacter(Victim, 25)
                Case Is > (maxDamage * 0.5)
                    ' Random.Next excludes its upper bound, so this picks 1, 2 or 3 and chooses
                    ' one of three phrasings.
                    Select Case m_RandomTables.RND.Next(1, 4)
                        Case 1
                            If Victim Is m_Hero Then
                                sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " you with their " & Attacker.AttackList(0).name & "! "
                            Else
                                If canHeroSee(Victim) Then
                                    sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " " & Victim.DescribeSelf(False, False) & " with their " & Attacker.AttackList(0).name & "! "
                                End If
                            End If
                        Case 2
                            If Victim Is m_Hero Then
                                sDamageSuffix += Attacker.DescribeSelf(True, False) & " lands a solid hit on you with their " & Attacker.AttackList(0).name & "! "
                            Else
                                If canHeroSee(Victim) Then
                                    sDamageSuffix += Attacker.DescribeSelf(True, False) & " lands a solid hit on " & Victim.DescribeSelf(False, False) & " with their " & Attacker.AttackList(0).name & "! "
                                End If
                            End If
                        Case 3
                            If Victim Is m_Hero Then
                                sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " you! "
                            Else
                                If canHeroSee(Victim) Then
                                    sDamageSuffix += Attacker.DescribeSelf(True, False) & " " & Attacker.AttackList(0).Verb & " " & Victim.DescribeSelf(False, False) & "!"
                                End If
                            End If
                    End Select

                    sDamageSuffix += InfectCharacter(Victim, 20)
                Case Else
                    ' The upper bound is exclusive here too, so only 1 or 2 come back, for two
                    ' grazing phrasings.
                    Select Case m_RandomTables.RND.Next(1, 3)
                        Case 1
                            If Victim Is m_Hero Then
                                sDamageSuffix += Attacker.DescribeSelf(True, False) & " grazes you with their " & Attacker.AttackList(0).name & "! "
                            Else
                                If canHeroSee(Victim) Then
                                    sDamageSuffix += Attacker.DescribeSelf(True, False) & " grazes " & Victim.DescribeSelf(False, False) & " with their " & Attacker.AttackList(0).name & "! "
                                End If
                            End If
                        Case 2
                            If Victim Is m_Hero Then
                                sDamageSuffix += Attacker.DescribeSelf(True, False) & " barely hits you with their " & Attacker.AttackList(0).name & "! "
                            Else
                                If canHeroSee(Victim) Then
                                    sDamageSuffix += Attacker.DescribeSelf(True, False) & " barely hits " & Victim.DescribeSelf(False, False) & " with their " & Attacker.AttackList(0).name & "! "
                                End If
                            End If
                    End Select

                    sDamageSuffix += InfectCharacter(Victim, 15)
            End Select
        Else
            ' Outside the zombie-bite case, a suffix is written only when the hero is the victim
            ' or the attacker. Fights between two monsters get no extra text here.
            Select Case Damage
                Case Is > (maxDamage * 0.75)
                    If Victim Is m_Hero Then
                        sDamageSuffix += "The blow crushes bones and tears into your flesh. "
                    Else
                        If Attacker Is m_Hero Then
                            sDamageSuffix += "You hear the snapping of bones as your attack devastates " & Victim.DescribeSelf(False, False) & ". "
                        End If
                    End If
                Case Is > (maxDamage * 0.5)
                    If Victim Is m_Hero Then
                        sDamageSuffix += "You stagger under the attack. "
                    Else
                        If Attacker Is m_Hero Then
                            sDamageSuffix += Victim.DescribeSelf(True, False) & " jerks painfully as your blow connects. "
                        End If
                    End If
                Case Else
                    If Victim Is m_Hero Then
                        sDamageSuffix += "The blow glances across your body. "
                    Else
                        If Attacker Is m_Hero Then
                            sDamageSuffix += Victim.DescribeSelf(True, False) & " takes the blow in their stride. "
                        End If
                    End If
            End Select
        End If

        Return sDamageSuffix
    End Function

    ''' <summary>
    ''' Victim is told who attacked it and its Attacked counter grows by 20 before the to-hit roll,
    ''' so misses are recorded as well. The returned string only describes the attack; Attack makes
    ''' every state change itself.
    ''' </summary>
    Public Function Attack(ByRef Attacker As Hero, ByRef Victim As Hero) As String
        Dim iAttack As Integer
        Dim bRevealed As Boolean = False
        Dim sSound As String
        Dim iDamage As Integer
        Dim iMinDamage As Integer
        Dim iMaxDamage As Integer
        Dim iHitMod As Integer
        Dim iAC As Integer

        Dim m_sRtnMessage As String
        Dim sWeaponName As String = ""
        Dim sAttackVerb As String
        sSound = ""
        m_sRtnMessage = ""

        ' Worked example: a d20 roll of 12, a strength modifier of +2 and a base attack bonus of 1
        ' give 15. Against a TotalAC of 15 that hits, because the test below is greater-or-equal.
        iAttack = Dice.D20 + (AbilityMod(Attacker.EStrength)) + Attacker.BaseAtkBonus
        iAC = Victim.TotalAC

        Victim.Attacker = Attacker
        Victim.Attacked += 20

        If iAttack >= iAC Then
            'hit!
            If Attacker.SimpleAttack Then
                ' Simple attackers take their damage range from their first attack entry.
                ' Random.Next excludes the maximum, so with a range of 1 to 6 the roll is 1 to 5
                ' before the strength modifier is added.
                iMinDamage = Attacker.AttackList(0).MinDamage
                iMaxDamage = Attacker.AttackList(0).MaxDamage
                iDamage = m_RandomTables.RND.Next(iMinDamage, iMaxDamage) + AbilityMod(Attacker.EStrength)
            Else
                ' When the right hand is empty or holds something other than a weapon, iMinDamage,
                ' iMaxDamage and iDamage keep their Integer default of 0. A non-zombie hit of that
                ' kind then deals no damage and gets no AttackMessage suffix.
                If Not IsNothing(Attacker.Equipment.RightHand) Then
                    If Attacker.Equipment.RightHand.type = ItemType.Weapon Then
                        iMinDamage += Attacker.Equipment.RightHand.MinDamage
                        iMaxDamage += Attacker.Equipment.RightHand.MaxDamage
                        sWeaponName = Attacker.Equipment.RightHand.name

                        iDamage = m_RandomTables.RND.Next(iMinDamage, iMaxDamage) + AbilityMod(Attacker.EStrength)

                        sAttackVerb = ""
                        Select Case Attacker.Equipment.RightHand.Mode
                            Case AttackType.Bludgeoning
                                sAttackVerb = "swing"
                            Case AttackType.Piercing
                                sAttackVerb = "stab"
                            Case AttackType.Slashing
                                sAttackVerb = "slash"
                            Case AttackType.SlashPierce
                                sAttackVerb = "thrash about"
                        End Select

                    End If
                End If
            End If

            ' For zombies, the damage rolled above stands when the victim is already held. On a
            ' fresh grab attempt it is replaced by grab damage, or by 0 if the grab fails. A
            ' victim whose own state is Grappler matches neither test, so the rolled damage stands
            ' and no zombie text is added.
            If Attacker.MonsterRace = "zombie" Then
                'Deal with zombie grappling here
                If (Victim.GrappleState = GrappleState.Grappled Or Victim.GrappleState = GrappleState.Grappling) Then
                    ' The attacker already holds this victim. The grapple text is added here, and
                    ' AttackMessage later supplies the bite and infection text once damage is
                    ' applied.
                    If Attacker.GrapplePartner Is Victim Then
                        'attacker is grappling victim
                        'zombie eats the face off a grappled opponent, basically
                        If Victim Is m_Hero Then
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " is grappling you! "
                        Else
                            If canHeroSee(Victim) Then
                                m_sRtnMessage += Attacker.DescribeSelf(True, False) & " is grappling " & Victim.DescribeSelf(False, False) & "! "
                            End If
                        End If
                    Else
                        'victim is grappled by someone else
                        'attacker bites a helpless victim to eat, basically
                        If Victim Is m_Hero Then
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " takes advantage of your grappled state. "
                        Else
                            If canHeroSee(Victim) Then
                                m_sRtnMessage += Attacker.DescribeSelf(True, False) & " takes advantage of " & Victim.DescribeSelf(False, True) & " grappled state. "
                            End If
                        End If

                        'grapple partner will get lapping every turn, death come quick
                        If Victim Is m_Hero Then
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " bites you. "
                        Else
                            ' canHeroHear returns a non-empty location word when the hero can hear
                            ' the fight. That word fills the "sounds of a struggle" text when the
                            ' fight cannot be seen.
                            sSound = canHeroHear(Victim, 10)
                            If canHeroSee(Victim) Then
                                m_sRtnMessage += "You see " & Attacker.DescribeSelf(False, False) & " bite " & Victim.DescribeSelf(False, False) & ". "
                            Else
                                If sSound <> "" Then
                                    m_sRtnMessage += "You hear sounds of a struggle from the " & sSound & ". "
                                Else
                                    If bRevealed Then m_sRtnMessage += "NOLOS/HEAR - Hit. "
                                End If
                            End If
                        End If
                    End If
                Else
                    If Victim.GrappleState = GrappleState.None Then
                        If Victim Is m_Hero Then
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " tries to grab you! "
                        Else
                            If canHeroSee(Victim) Then
                                m_sRtnMessage += Attacker.DescribeSelf(True, False) & " tries to grab " & Victim.DescribeSelf(False, False) & "! "
                            End If
                        End If
                        'strength vs strength
                        If DoOpposedStrengthCheck(Attacker, Victim) Then
                            sSound = canHeroHear(Victim, 10)
                            If Victim Is m_Hero Then
                                m_sRtnMessage += Attacker.DescribeSelf(True, False) & " crushes you with its arms. You are grappled! "
                            Else
                                If canHeroSee(Victim) Then
                                    m_sRtnMessage += Attacker.DescribeSelf(True, False) & " crushes " & Victim.DescribeSelf(False, False) & " with its arms. " & Victim.DescribeSelf(True, False) & " is grappled! "
                                Else
                                    If sSound <> "" Then
                                        m_sRtnMessage += "You hear sounds of a struggle from the " & sSound & ". "
                                    End If
                                End If
                            End If

                            ' Both sides are linked to each other. The victim is set to Grappling
                            ' rather than Grappled, so the check after damage can tell that this
                            ' grab is new on this turn.
                            Victim.GrappleState = GrappleState.Grappling
                            Victim.GrapplePartner = Attacker
                            Attacker.GrappleState = GrappleState.Grappler
                            Attacker.GrapplePartner = Victim

                            ' Grab damage is a d4 minus 1 plus the strength modifier, with a floor
                            ' of 1. For example, a roll of 1 with a modifier of -1 gives -1, which
                            ' is raised to 1.
                            iDamage = Dice.D4 - 1 + AbilityMod(Attacker.EStrength)
                            If iDamage <= 0 Then iDamage = 1
                        Else
                            iDamage = 0
                            If Victim Is m_Hero Then
                                m_sRtnMessage += "You easily avoid the zombie's hands. "
                            Else
                                If canHeroSee(Victim) Then
                                    m_sRtnMessage += Victim.DescribeSelf(True, False) & " easily avoids the zombie's hands. "
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Generic hit reporting. The hero sees its own hits and hits taken, and for other
                ' fights the text depends on sight, then on hearing.
                If Victim Is m_Hero Then
                    m_sRtnMessage += Attacker.DescribeSelf(True, False) & " hit you. "
                Else
                    If Attacker Is m_Hero Then
                        m_sRtnMessage += "You hit " & Victim.DescribeSelf(False, False) & " with your " & sWeaponName & ". "
                    Else
                        sSound = canHeroHear(Victim, 10)
                        If canHeroSee(Victim) Then
                            m_sRtnMessage += "You see " & Attacker.DescribeSelf(False, False) & " hit " & Victim.DescribeSelf(False, False) & ". "
                        Else
                            If sSound <> "" Then
                                m_sRtnMessage += "You hear sounds of a struggle from the " & sSound & ". "
                            Else
                                If bRevealed Then m_sRtnMessage += "NOLOS/HEAR - Hit. "
                            End If
                        End If
                    End If
                End If
            End If

            ' A negative strength modifier can push damage below zero, so it is clamped here and a
            ' hit never heals. The invincibility flag is checked first, so it wins over massive
            ' damage when the hero is the victim.
            If iDamage < 0 Then iDamage = 0
            If Victim Is m_Hero And Globals.debug_Invincible Then
                iDamage = 0
            Else
                If Attacker Is m_Hero And Globals.debug_MassiveDamage Then
                    iDamage = 50
                End If
            End If

            ' Only the hero's HP display is refreshed; monster HP changes silently.
            Victim.CurrentHP -= iDamage
            If Victim Is m_Hero Then
                UpdateHPDisplay()
            End If

            If bRevealed Then m_sRtnMessage += iDamage & " damage. "

            ' On the turn a zombie first grabs, the victim moves from Grappling to Grappled and no
            ' AttackMessage is added. On later turns Grappled victims go through AttackMessage's
            ' bite-and-infect texts.
            If Victim.GrappleState = GrappleState.Grappling And Attacker.GrapplePartner Is Victim Then
                'convert to grappled after damage is done
                Victim.GrappleState = GrappleState.Grappled
            Else
                If iDamage > 0 Then
                    ' iMaxDamage is the top of the range used for the roll: the attack entry's
                    ' maximum, the weapon's maximum, or 0 when neither applied. That top sets the
                    ' tier thresholds in AttackMessage.
                    m_sRtnMessage += AttackMessage(Attacker, Victim, iMaxDamage, iDamage)
                End If
            End If

            ' Death happens at zero HP or below, not only below zero.
            If Victim.CurrentHP <= 0 Then
                'monster is dead
                If Victim Is m_Hero Then
                    m_sRtnMessage += " You have died."
                    m_Hero.KilledBy = Attacker.MonsterRace
                    m_Hero.Dead = True
                Else
                    ' The monster index is cleared from the level cell, using the hero's LocZ as
                    ' the level. This matches the victim only when it is on the hero's level.
                    m_arrLevel(Victim.LocX, Victim.LocY, m_Hero.LocZ).Monster = -1
                    If canHeroSee(Victim) Then
                        m_sRtnMessage += Victim.DescribeSelf(True, False) & " dies. "
                    End If

                    ' A dead victim releases its hold on both sides, and the attacker's hold is also
                    ' released on both sides. This assumes GrapplePartner is set whenever
                    ' GrappleState is not None.
                    If Victim.GrappleState <> GrappleState.None Then
                        Victim.GrappleState = GrappleState.None
                        Victim.GrapplePartner.GrappleState = GrappleState.None
                        Victim.GrapplePartner.GrapplePartner = Nothing
                        Victim.GrapplePartner = Nothing
                        ' This releases whatever the attacker held. It runs after the victim's
                        ' partner has been unlinked but before the attacker's own link is cleared,
                        ' so Attacker.GrapplePartner is still readable here.
                        If Attacker.GrapplePartner IsNot Nothing Then Attacker.GrapplePartner.GrappleState = GrappleState.None : Attacker.GrapplePartner.GrapplePartner = Nothing
                        Attacker.GrappleState = GrappleState.None
                        Attacker.GrapplePartner = Nothing
                    End If

                    ' Killing a zombie reduces the killer's Despair by 5, with a floor of 0, and
                    ' then rechecks it. For example, 8 becomes 3 and 4 becomes 0.
                    If Victim.MonsterRace = "zombie" And Attacker.Despair > 0 Then
                        If Attacker.Despair > 5 Then
                            Attacker.Despair -= 5
                        Else
                            Attacker.Despair = 0
                        End If

                        DoDespairCheck(Attacker)
                    End If

                    ' XP and kill counts go only to the hero; monster kills award nothing.
                    If Attacker Is m_Hero Then m_Hero.XP += AwardXP(Victim.CR) : m_Hero.TotalKills += 1 : UpdateXPDisplay()
                    Victim.Dead = True
                    Victim.DoCleanDeath = True

                    ' PlaceCorpse returns the corpse item, which a zombie killer and its
                    ' neighbours then target for eating.
                    Dim NewCorpse As Item = PlaceCorpse(Victim)

                    If Attacker.MonsterRace = "zombie" Then
                        Attacker.Eating = True
                        Attacker.EatThis = NewCorpse
                        ' Scans the 3x3 block around the victim on the hero's level. Any monster
                        ' in that block is set to eat the new corpse, whatever its race, and that
                        ' includes the attacker if it stands there. iAttack is reused here as an
                        ' index into m_arrMonster.
                        For iX = Victim.LocX - 1 To Victim.LocX + 1
                            For iY = Victim.LocY - 1 To Victim.LocY + 1
                                If m_arrLevel(iX, iY, m_Hero.LocZ).Monster > -1 Then
                                    If Not (Victim.LocX = iX And Victim.LocY = iY) Then
                                        iAttack = m_arrLevel(iX, iY, m_Hero.LocZ).Monster
                                        m_arrMonster(iAttack).eating = True
                                        m_arrMonster(iAttack).Eatthis = NewCorpse
                                    End If
                                End If
                            Next
                        Next
                    End If

                End If
            End If
        Else

            ' A zombie's miss against a Grappled victim is reported as a failed bite and returns
            ' early, so the generic miss text below never appears alongside it.
            If Victim.GrappleState = GrappleState.Grappled And Attacker.MonsterRace = "zombie" Then
                ' When the zombie holds this victim itself, the grapple line comes before the
                ' missed bite. When another creature holds the victim, only the missed bite is
                ' reported.
                If Attacker.GrapplePartner Is Victim Then
                    'Monster is grappling victim
                    If Victim Is m_Hero Then
                        m_sRtnMessage += Attacker.DescribeSelf(True, False) & " is grappling you! "
                        m_sRtnMessage += Attacker.DescribeSelf(True, False) & " tries to bite you, but misses. "
                    Else
                        If canHeroSee(Victim) Then
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " is grappling " & Victim.DescribeSelf(False, False) & "! "
                            m_sRtnMessage += Attacker.DescribeSelf(False, False) & " tries to bite " & Victim.DescribeSelf(False, False) & ", but misses. "
                        End If
                    End If
                Else
                    'monster is grappling something else
                    If Victim Is m_Hero Then
                        m_sRtnMessage += Attacker.DescribeSelf(True, False) & " tries to bite you, but misses. "
                    Else
                        If canHeroSee(Victim) Then
                            ' Unlike the other texts, this one names the victim by its MonsterRace
                            ' instead of DescribeSelf.
                            m_sRtnMessage += Attacker.DescribeSelf(True, False) & " tries to bite the " & Victim.MonsterRace & ", but misses. "
                        End If
                    End If
                End If

                Return m_sRtnMessage
            End If

            'miss!
            If Victim Is m_Hero Then
                ' Misses are reported in the same order as hits: hero as victim, then hero as
                ' attacker, then sight or hearing for other fights.
                m_sRtnMessage += Attacker.DescribeSelf(True, False) & " missed you. "
            Else
                If Attacker Is m_Hero Then
                    m_sRtnMessage += "You missed " & Victim.DescribeSelf(False, False) & ". "
                Else
                    ' A miss passes 15 to canHeroHear, where hits pass 10.
                    sSound = canHeroHear(Victim, 15)
                    If canHeroSee(Victim) Then
                        m_sRtnMessage += "You see " & Victim.DescribeSelf(False, False) & " dodge " & Attacker.DescribeSelf(False, False) & ". "
                    Else
                        If sSound <> "" Then
                            m_sRtnMessage += "You hear sounds of a struggle from the " & sSound & ". "
                        Else
                            If bRevealed Then m_sRtnMessage += "NOLOS/HEAR - Miss. "
                        End If
                    End If
                End If
            End If
        End If

        ' The message is returned for both hits and non-zombie misses. The state changes above
        ' have already happened, whether or not any text was produced.
        Return m_sRtnMessage
    End Function

End Module

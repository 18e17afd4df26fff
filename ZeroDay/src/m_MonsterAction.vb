Imports Arch

''' <summary>
''' The world's turn: what the creatures do, and what is left when they die.
''' </summary>
Module m_MonsterAction

    ''' <summary>
    ''' Every living creature acts once. Zombies rot, eat, attack or close in; the others try to
    ''' break a hold or wander, and never attack. What the hero sees or hears is added to
    ''' strMessage.
    ''' </summary>
    Friend Function MonsterAction(ByVal strMessage As String) As String
        Dim Monster As Hero
        Dim Victim As Hero

        ' Cleared first, so LoS counts each creature again this turn, as DoItemRot does corpses.
        For Each Monster In m_arrMonster
            Monster.SeenThisTurn = False
        Next

        For i As Integer = 0 To m_arrMonster.Count - 1
            ' A dead hero ends the world's turn, as it ends the game.
            If m_Hero.Dead Then Exit For
            Monster = CType(m_arrMonster(i), Hero)
            If Monster.Dead Then Continue For

            If Monster.MonsterRace = "zombie" Then
                DoZombieDeterioration(Monster)
                If Monster.Dead Then Continue For

                ' A search that finds nothing to walk to leaves the zombie's destination its own
                ' cell: it then starts eating, has bashed a door, or stands next to its target.
                Monster.DestX = Monster.LocX : Monster.DestY = Monster.LocY
                If Monster.Eating Then
                    Monster.EatThis.HowMuchEaten += EatSpeed
                    If canHeroSee(Monster) Then strMessage &= Monster.DescribeSelf(True, False) & " feeds on a corpse. "
                    If Monster.EatThis.HowMuchEaten > EatenLevels.Skeleton Then
                        Monster.EatThis.Eaten = True
                        Monster.Eating = False
                    End If
                ElseIf Monster.GrappleState = GrappleState.Grappler AndAlso Not Monster.GrapplePartner.Dead Then
                    ' A zombie holding someone keeps at them rather than turning to a new target.
                    Victim = Monster.GrapplePartner
                    strMessage &= Attack(Monster, Victim)
                ElseIf MonsterLOS(i) Then
                    If Math.Abs(Monster.DestX - Monster.LocX) <= 1 And Math.Abs(Monster.DestY - Monster.LocY) <= 1 Then
                        If Monster.DestX = m_Hero.LocX And Monster.DestY = m_Hero.LocY Then
                            Victim = m_Hero
                        Else
                            Victim = m_arrMonster(m_arrLevel(Monster.DestX, Monster.DestY, m_Hero.LocZ).Monster)
                        End If
                        strMessage &= Attack(Monster, Victim)
                    Else
                        StepTowards(i)
                    End If
                ElseIf MonsterLOS(i, SearchForCorpses:=True) OrElse MonsterLOS(i, SearchForDoors:=True) Then
                    StepTowards(i)
                Else
                    StepCreature(i, RND.Next(1, 10))
                End If
            Else
                If Monster.MonsterRace = "human" Then
                    ' The infection's messages speak to the hero, so only its death is told.
                    InfectionProgression(Monster)
                    If Monster.Dead Then
                        If canHeroSee(Monster) Then strMessage &= Monster.DescribeSelf(True, False) & " collapses and dies. "
                        Continue For
                    End If
                    DoDespairCheck(Monster)
                End If

                If Monster.GrappleState = GrappleState.Grappled Then
                    ' Both sides of the hold are cleared, the partner's first, as for the hero.
                    If DoOpposedStrengthCheck(Monster, Monster.GrapplePartner) Then
                        Monster.GrapplePartner.GrappleState = GrappleState.None
                        Monster.GrapplePartner.GrapplePartner = Nothing
                        Monster.GrappleState = GrappleState.None
                        Monster.GrapplePartner = Nothing
                        If canHeroSee(Monster) Then strMessage &= Monster.DescribeSelf(True, False) & " breaks free. "
                    End If
                Else
                    StepCreature(i, RND.Next(1, 10))
                End If
            End If
        Next

        Return strMessage
    End Function

    ''' <summary>
    ''' One step straight towards the creature's DestX/DestY; none when it is already there.
    ''' </summary>
    Private Sub StepTowards(ByVal intMID As Integer)
        Dim Monster As Hero = CType(m_arrMonster(intMID), Hero)
        ' Keypad directions: 5 stays, each column right adds 1 and each row up adds 3.
        StepCreature(intMID, 5 + Math.Sign(Monster.DestX - Monster.LocX) - 3 * Math.Sign(Monster.DestY - Monster.LocY))
    End Sub

    ''' <summary>
    ''' Walks the creature (its speed tick decides whether it moves) and puts it back unless it
    ''' landed on free floor. A cell in sight that it leaves is redrawn.
    ''' </summary>
    Private Sub StepCreature(ByVal intMID As Integer, ByVal intDirection As Integer)
        Dim Monster As Hero = CType(m_arrMonster(intMID), Hero)
        Dim intZ As Integer = m_Hero.LocZ

        Monster.OldLocX = Monster.LocX : Monster.OldLocY = Monster.LocY
        Monster.Walk(intDirection)
        If Monster.LocX = Monster.OldLocX And Monster.LocY = Monster.OldLocY Then Exit Sub

        If Not isFreeCell(Monster.LocX, Monster.LocY, intZ) Then
            Monster.LocX = Monster.OldLocX : Monster.LocY = Monster.OldLocY
            Exit Sub
        End If

        m_arrLevel(Monster.OldLocX, Monster.OldLocY, intZ).Monster = -1
        m_arrLevel(Monster.LocX, Monster.LocY, intZ).Monster = intMID
        If m_arrLevel(Monster.OldLocX, Monster.OldLocY, intZ).InLoS Then RedrawCell(Monster.OldLocX, Monster.OldLocY, intZ)
    End Sub

    ''' <summary>
    ''' Where the hero could step (floor, stairs or an open door with no blocking item), with no
    ''' creature and not the hero's own cell.
    ''' </summary>
    Private Function isFreeCell(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As Boolean
        If x <> CheckBoundsX(x) Or y <> CheckBoundsY(y) Then Return False
        Return InTheWay(x, y, z) = "" And m_arrLevel(x, y, z).Monster = -1 And Not (x = m_Hero.LocX And y = m_Hero.LocY)
    End Function

    ''' <summary>
    ''' Draws each living creature in the hero's sight, then the hero on top.
    ''' </summary>
    Friend Sub RefreshMonstersOnMap()
        For Each Monster As Hero In m_arrMonster
            If Not Monster.Dead AndAlso m_arrLevel(Monster.LocX, Monster.LocY, m_Hero.LocZ).InLoS Then
                WriteAt(Monster.LocX, Monster.LocY, Monster.Character, Monster.Color, 0, False)
            End If
        Next
        WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color, 0, False)
    End Sub

    ''' <summary>
    ''' Leaves a corpse in the victim's cell and returns it, so that a zombie that killed can eat
    ''' it. A zombie's remains are a human corpse, as DoItemRot names them, and keep its decay.
    ''' </summary>
    Friend Function PlaceCorpse(ByVal Victim As Hero) As m_Items.Item
        Dim Corpse As New m_Items.Corpse
        Dim intZ As Integer = m_Hero.LocZ

        Corpse.WasMonster = Victim.MonsterRace
        Corpse.InfectionLevel = Victim.InfectionLevel
        Corpse.Deterioration = Victim.Deterioration
        Corpse.OldMaxHP = Victim.HP
        Corpse.Name = If(Victim.MonsterRace = "zombie", "human", Victim.MonsterRace) & " corpse"
        Corpse.Walkover = Corpse.Name
        Corpse.Color = ConsoleColor.Red

        If m_arrLevel(Victim.LocX, Victim.LocY, intZ).items Is Nothing Then m_arrLevel(Victim.LocX, Victim.LocY, intZ).items = New ArrayList
        m_arrLevel(Victim.LocX, Victim.LocY, intZ).items.Add(Corpse)
        m_arrLevel(Victim.LocX, Victim.LocY, intZ).itemcount += 1
        Return Corpse
    End Function

    ''' <summary>
    ''' A creature that infection kills: dead, off its cell, and a corpse left there. An infected
    ''' human corpse later rises through DoItemRot.
    ''' </summary>
    Friend Sub Slay(ByVal Character As Hero)
        Character.Dead = True
        m_arrLevel(Character.LocX, Character.LocY, m_Hero.LocZ).Monster = -1
        PlaceCorpse(Character)
    End Sub

End Module

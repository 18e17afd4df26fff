Imports ZeroDay.Levels

Public Module Zombies

    ''' <summary>
    ''' Decays a zombie by one step, kills it once it passes the skeleton threshold, and raises
    ''' its speed from its decay band and remaining HP. Other races are left unchanged.
    ''' </summary>
    Public Sub DoZombieDeterioration(ByRef Zombie As Hero)
        If Zombie.MonsterRace <> "zombie" Then Exit Sub
        Dim SpeedMod As Integer = 0

        ' Deterioration grows by DeteriorationSpeed on each call. The bands below are tested
        ' from the highest threshold down, so only the worst matching band counts. Reordering
        ' them would let a rotten zombie fall into a milder band.
        Zombie.Deterioration += DeteriorationSpeed
        'Level 3: Totally skeletal.
        If Zombie.Deterioration > DeteriorationLevels.Skeleton Then
            Zombie.Dead = True
            ' A Monster value of -1 marks the tile as having no monster.
            Globals.m_arrLevel(Zombie.LocX, Zombie.LocY, m_Hero.LocZ).Monster = -1
            PlaceCorpse(Zombie)
            'Level 2: Severly decomposed. Bonus Speed.
        ElseIf Zombie.Deterioration > DeteriorationLevels.SeverlyDecomposed Then
            SpeedMod += 2
            'Level 1: Very decomposed. Minor speed bonus.
        ElseIf Zombie.Deterioration > DeteriorationLevels.VeryDecomposed Then
            SpeedMod += 1
            'Level 0: Slightly decomposed.
        ElseIf Zombie.Deterioration > DeteriorationLevels.SlightlyDecomposed Then
            SpeedMod += 1
        Else
            'Level -1: Fresh. No or Negligible speed penalty.
        End If

        ' Above half HP adds 1, above a quarter adds 2, and a quarter or less adds nothing.
        Select Case Zombie.CurrentHP
            Case Is > (Zombie.HP * 0.5)
                SpeedMod += 1
                'Speed boosts:

            Case Is > (Zombie.HP * 0.25)
                SpeedMod += 2
        End Select

        ' Speed only rises here. Example: deterioration 2500 gives +2 and CurrentHP at 60% of
        ' HP gives +1, so SpeedMod 3 replaces a speed of 1 and the zombie turns Maroon.
        If SpeedMod > Zombie.Speed Then
            Zombie.Speed = SpeedMod
        End If

        Select Case Zombie.Speed
            Case 0, 1 'Slow!
                Zombie.Color = ColorList.Magenta
            Case 2 ' Average.
                Zombie.Color = ColorList.Red
            Case Else 'Fast.
                Zombie.Color = ColorList.Maroon
        End Select

    End Sub

    Public Sub DoItemRot()
        Dim intMaxItemX As Integer = m_arrLevel.GetLength(0) - 2
        Dim intMaxItemY As Integer = m_arrLevel.GetLength(1) - 2
        Dim curItem As m_Items.Item

        For item_x As Integer = 0 To intMaxItemX
            For item_y As Integer = 0 To intMaxItemY

                If m_arrLevel(item_x, item_y, m_Hero.LocZ).itemcount > 0 Then
                    ' Counts every item, corpse or not, so it stays equal to the item's
                    ' position in the tile's collection for the purge queue.
                    Dim item_index As Integer = 0

                    For Each curItem In m_arrLevel(item_x, item_y, m_Hero.LocZ).items
                        Dim strAdjective As String
                        Dim strAdjective2 As String

                        'Deteriate.
                        If curItem.isCorpse = True Then
                            curItem.Deterioration += DeteriorationSpeed
                            curItem.SeenThisTurn = False

                            'Corpses then degrade in several specific ways. 
                            'Firstly, make adjective strings that show how rotten the 'walkover' item is.
                            strAdjective = ""
                            'Also determine how much the corpse has been eaten, which determines the string.
                            'However, a corpse will never be left 'chipped' for long if it's already rotten.
                            Select Case curItem.Deterioration
                                'Level 3: Totally skeletal.
                                Case Is > DeteriorationLevels.Skeleton
                                    ' The leading space is there because this word follows the
                                    ' creature name. The other adjectives come before it and
                                    ' carry a trailing space.
                                    strAdjective = " skeleton"
                                    'Level 2: Severly decomposed.
                                Case Is > DeteriorationLevels.SeverlyDecomposed
                                    strAdjective = "severly decomposed "
                                    'Level 1: Very decomposed.
                                Case Is > DeteriorationLevels.VeryDecomposed
                                    strAdjective = "very decomposed "
                                    'Level 0: Slightly decomposed.
                                Case Is > DeteriorationLevels.SlightlyDecomposed
                                    strAdjective = "slightly decomposed "
                                    'Level -1: Fresh.
                                Case Else
                                    strAdjective = ""
                            End Select

                            strAdjective2 = ""
                            Select Case curItem.HowMuchEaten
                                Case Is > EatenLevels.Skeleton
                                    strAdjective2 = "chipped "
                                    strAdjective = " skeleton"
                                    ' A corpse eaten to the bone is forced past the skeleton
                                    ' threshold (4001 with the default levels). The skeleton
                                    ' wording and colour then stick, and the corpse can no
                                    ' longer rise.
                                    curItem.Deterioration = DeteriorationLevels.Skeleton + 1
                                Case Is > EatenLevels.MostlyEaten
                                    strAdjective2 = "near-devoured "
                                    ' A comma separates the two adjectives when both are
                                    ' present, e.g. "half-eaten, very decomposed human
                                    ' corpse".
                                    If strAdjective <> "" Then
                                        strAdjective2 = "near-devoured, "
                                    End If
                                Case Is > EatenLevels.HalfEaten
                                    strAdjective2 = "half-eaten "
                                    If strAdjective <> "" Then
                                        strAdjective2 = "half-eaten, "
                                    End If
                                Case Is > EatenLevels.Mauled
                                    strAdjective2 = "mauled "
                                    If strAdjective <> "" Then
                                        strAdjective2 = "mauled, "
                                    End If
                            End Select

                            'Put it all together.
                            If curItem.WasMonster <> "zombie" Then 'Not really a zombie, anyway, just a corpse.
                                curItem.Walkover = strAdjective2 & strAdjective & curItem.WasMonster & " corpse"

                                'If a corpse is too far gone, let's just assume it's not recognisable anymore.
                                If curItem.Deterioration > DeteriorationLevels.Skeleton Then
                                    ' Past the skeleton threshold "corpse" is dropped and "
                                    ' skeleton" follows the name, e.g. "chipped human
                                    ' skeleton".
                                    curItem.Walkover = strAdjective2 & curItem.WasMonster & strAdjective
                                End If
                            Else    'It is a zombie. 
                                ' Zombie remains are described as human.
                                curItem.Walkover = strAdjective2 & strAdjective & "human corpse"

                                If curItem.Deterioration > DeteriorationLevels.Skeleton Then
                                    curItem.Walkover = strAdjective2 & "human" & strAdjective
                                End If
                            End If

                            If curItem.Deterioration > DeteriorationLevels.Skeleton Or curItem.HowMuchEaten > EatenLevels.Skeleton And curItem.Color <> ConsoleColor.White Then
                                curItem.Color = ConsoleColor.White
                                ' Redraws only a tile in line of sight that holds neither a
                                ' monster nor the hero, so their symbols are not painted over.
                                If m_arrLevel(item_x, item_y, m_Hero.LocZ).Monster = -1 And Not (m_Hero.LocX = item_x And m_Hero.LocY = item_y) Then
                                    If m_arrLevel(item_x, item_y, m_Hero.LocZ).InLoS = True Then
                                        WriteAt(item_x, item_y, curItem.Symbol, curItem.Color, 0, False)
                                    End If
                                End If
                            End If

                            'Next determine whether the corpse rises as a zombie.
                            If curItem.WasMonster = "human" And curItem.InfectionLevel > 0 And curItem.Deterioration < DeteriorationLevels.Skeleton And Not (m_Hero.LocX = item_x And m_Hero.LocY = item_y) Then    'Only people become zombies. Wonder why?
                                curItem.InfectionLevel += InfectionSpeed_Dead
                                ' A corpse on an occupied tile keeps gaining infection and
                                ' rises on a later call once the tile is free. Example:
                                ' infection 100 at speed 1 reaches Deadly (500) after 400
                                ' calls.
                                If curItem.InfectionLevel >= InfectionLevels.Deadly And m_arrLevel(item_x, item_y, m_Hero.LocZ).Monster = -1 Then

                                    If VerboseLog = True Then WriteToLog("- " & curItem.WasMonster & " at (" & item_x & "," & item_y & ") came back from the dead")

                                    'Make the zombie
                                    Dim newZombie As New ZD_Zombie()
                                    newZombie.LocX = item_x
                                    newZombie.LocY = item_y
                                    newZombie.LocZ = m_Hero.LocZ

                                    ' The zombie inherits the corpse's decay, so it starts in
                                    ' the same band and gets the same speed bonus.
                                    newZombie.Deterioration = curItem.Deterioration

                                    m_arrMonster.Add(newZombie)

                                    ' The tile's Monster field stores this position in
                                    ' m_arrMonster. Removing earlier entries from the list
                                    ' would shift it.
                                    Dim arrIndex As Integer = m_arrMonster.IndexOf(newZombie)
                                    'Set the correct monster onto the tile.
                                    m_arrLevel(item_x, item_y, m_Hero.LocZ).Monster = arrIndex

                                    Dim deadItem As New purgeItem
                                    deadItem.x = item_x : deadItem.y = item_y : deadItem.index = item_index

                                    ' The corpse is queued rather than removed here so the
                                    ' collection is not changed while the For Each walks it,
                                    ' and queued indexes stay valid.
                                    ItemPurgeQueue.Add(deadItem)
                                End If
                            End If

                        End If

                        item_index += 1
                    Next
                End If
            Next
        Next

        ' All queued corpses are removed at once, after the whole level has been scanned.
        DoItemPurge()
    End Sub

End Module

''' <summary>
''' The world's turn: creatures act, fight, die and rot.
''' </summary>
Public Class MonsterActionTests

    ''' <summary>
    ''' A new floor emptied of creatures, with a bare stone row 11 from x 10 to 20 and the hero at
    ''' its west end.
    ''' </summary>
    Private Sub StartOnEmptyRow()
        StartGame()
        ' Each creature's cell marker is reset to -1 before the list is cleared, while their
        ' locations can still be read. Otherwise cells would keep indexes that point at removed or
        ' later creatures.
        For Each Creature As Hero In m_arrMonster
            m_arrLevel(Creature.LocX, Creature.LocY, 0).Monster = -1
        Next
        m_arrMonster.Clear()
        For x As Integer = 10 To 20
            ' The row is made bare stone with no items, so the later itemcount checks start from
            ' 0.
            m_arrLevel(x, 11, 0).FloorType = Floor.Stone
            m_arrLevel(x, 11, 0).items = Nothing
            m_arrLevel(x, 11, 0).itemcount = 0
        Next
        m_Hero.LocX = 10 : m_Hero.LocY = 11
    End Sub

    ''' <summary>
    ''' The cell stores the creature's index in m_arrMonster, which is Count-1 after Add. The first
    ''' Put gets 0 and the second gets 1, as 530 and MonsterLOS(0) expect.
    ''' </summary>
    Private Function Put(ByVal Creature As Hero, ByVal x As Integer) As Hero
        Creature.LocX = x : Creature.LocY = 11
        m_arrMonster.Add(Creature)
        m_arrLevel(x, 11, 0).Monster = m_arrMonster.Count - 1
        Return Creature
    End Function

    <Fact>
    Public Sub AZombieNextToTheHeroAttacksAndOneThatSeesHimStepsTowardsHim()
        StartOnEmptyRow()
        Dim Biter As Hero = Put(New ZD_Zombie, 11)
        Dim Walker As Hero = Put(New ZD_Zombie, 14)
        ' The one MonsterAction call below is expected to move this zombie one step.
        Walker.Speed = 1 : Walker.SpeedTick = 1

        Dim strMessage As String = MonsterAction("")

        Assert.Same(Biter, m_Hero.Attacker)
        Assert.Contains("The zombie", strMessage)
        Assert.Equal(11, Biter.LocX)
        ' The zombie moved from 14 to 13, towards the hero at 10, and its index moved from cell 14
        ' to cell 13.
        Assert.Equal(13, Walker.LocX)
        Assert.Equal(1, m_arrLevel(13, 11, 0).Monster)
        Assert.Equal(-1, m_arrLevel(14, 11, 0).Monster)
    End Sub

    <Fact>
    Public Sub AZombieTheHeroKillsLeavesACorpseFreesItsCellAndGivesXP()
        StartOnEmptyRow()
        Dim Zombie As Hero = Put(New ZD_Zombie, 11)
        ' d12 less one, with Constitution 14's +2 twice: a zombie is born alive.
        Assert.InRange(Zombie.CurrentHP, 5, 15)
        ' Natural armour counts once towards the AC.
        Zombie.NaturalArmor = 5
        ' The AC is 10, plus natural armour once, plus the Dexterity modifier.
        Assert.Equal(10 + 5 + AbilityMod(Zombie.EDexterity), Zombie.TotalAC)
        ' Natural armour of 50 makes this attack expected to miss.
        Zombie.NaturalArmor = 50
        Assert.Equal("You missed the zombie. ", Attack(m_Hero, Zombie))

        Zombie.NaturalArmor = 0
        ' This is a shared flag, so the Finally block resets it even if an attack throws.
        debug_MassiveDamage = True
        Try
            ' Attacks stop as soon as the zombie is dead; the loop covers misses.
            For intTry As Integer = 1 To 100
                If Not Zombie.Dead Then Attack(m_Hero, Zombie)
            Next
        Finally
            debug_MassiveDamage = False
        End Try

        Assert.True(Zombie.Dead)
        Assert.Equal(-1, m_arrLevel(11, 11, 0).Monster)
        ' The corpse becomes the cell's one item, and WasMonster names what it was.
        Assert.Equal(1, m_arrLevel(11, 11, 0).itemcount)
        Assert.Equal("zombie", m_arrLevel(11, 11, 0).items(0).WasMonster)
        ' The XP and kill count come from this single zombie.
        Assert.Equal(300, m_Hero.XP)
        Assert.Equal(1, m_Hero.TotalKills)
    End Sub

    <Fact>
    Public Sub AZombieThatKillsSetsTheCreaturesBesideTheCorpseEatingIt()
        StartOnEmptyRow()
        Dim Victim As Hero = Put(New NPC, 15)
        ' The killer at 14 and the neighbour at 16 are both next to the victim at 15.
        Dim Killer As Hero = Put(New ZD_Zombie, 14)
        Dim Neighbour As Hero = Put(New ZD_Zombie, 16)
        Victim.CurrentHP = 1
        For intTry As Integer = 1 To 100
            If Not Victim.Dead Then Attack(Killer, Victim)
        Next

        Assert.True(Victim.Dead)
        Assert.True(Killer.Eating)
        Assert.True(Neighbour.Eating)
        ' Both zombies point to the same corpse object.
        Assert.Same(Killer.EatThis, Neighbour.EatThis)
    End Sub

    <Fact>
    Public Sub AZombieFindsAClosedDoorOnItsWestAndHeadsForIt()
        StartOnEmptyRow()
        Dim Zombie As Hero = Put(New ZD_Zombie, 16)
        ' A sight of 2 from x 16 reaches exactly the door at x 14.
        Zombie.Sight = 2
        For x As Integer = 14 To 18
            For y As Integer = 9 To 13
                m_arrLevel(x, y, 0).FloorType = Floor.Stone
            Next
        Next
        m_arrLevel(14, 11, 0).FloorType = SquareType.Door_Closed

        ' Index 0 is this zombie, the only creature on the floor.
        Assert.True(MonsterLOS(0, SearchForDoors:=True))
        Assert.Equal(14, Zombie.destX)
        Assert.Equal(11, Zombie.destY)
    End Sub

    <Fact>
    Public Sub AZombieThatKillsTheHeroEndsTheGame()
        StartOnEmptyRow()
        Put(New ZD_Zombie, 11)
        m_Hero.CurrentHP = 1
        For intTry As Integer = 1 To 100
            ' The zombie beside the hero gets up to 100 turns, which stop once the hero has died.
            If Not m_Hero.Dead Then MonsterAction("")
        Next

        Assert.True(m_Hero.Dead)
        ' The hit can take HP below zero.
        Assert.True(m_Hero.CurrentHP <= 0)
        Assert.Equal("zombie", m_Hero.KilledBy)
    End Sub

    <Fact>
    Public Sub ASurvivorMetFirstGivesHisNameAndIsThenKnownByIt()
        StartOnEmptyRow()
        Dim Survivor As NPC = CType(Put(New NPC, 11), NPC)
        ' The survivor is at x 11, east of the hero, so "6" faces it; the first chat gives its
        ' name.
        Assert.Equal("The human says: ""Thank God, you're not one of them! I'm " & Survivor.RealName & "."" ", ChatWith("6"))
        Assert.StartsWith(Survivor.RealName & " says: ", ChatWith("6"))
        ' The cell west of the hero, x 9, is empty.
        Assert.Equal("There is nobody there. ", ChatWith("4"))
    End Sub

    <Fact>
    Public Sub FirstAidDressesAWoundUpToTheMaximumAndSpotNamesACreatureInSight()
        StartOnEmptyRow()
        Dim FirstAid As Skills.Skill = m_Hero.Skills.Cast(Of Skills.Skill).First(Function(mySkill) mySkill.Name = "First Aid")
        Assert.Equal("You have no wounds to treat. ", UseSkill(FirstAid))
        ' A d4 on one lost HP: the dressing stops at the maximum.
        For intWound As Integer = 1 To 10
            m_Hero.CurrentHP = m_Hero.HP - 1
            For intTry As Integer = 1 To 100
                If m_Hero.CurrentHP < m_Hero.HP Then UseSkill(FirstAid)
            Next
            Assert.Equal(m_Hero.HP, m_Hero.CurrentHP)
        Next

        Put(New ZD_Zombie, 13)
        ' Line of sight is worked out first, so the zombie three cells east can be spotted.
        HeroLOS()
        Assert.Equal("You spot a zombie. ", UseSkill(New Skills.Spot))
    End Sub

    <Fact>
    Public Sub AHumanThatInfectionKillsRisesAsAZombie()
        StartOnEmptyRow()
        Dim Human As Hero = Put(New NPC, 15)
        Human.Infected = True
        ' The level is one step below Deadly, so the world's turn raises it there; with 1 HP the
        ' human dies.
        Human.InfectionLevel = InfectionLevels.Deadly - 1
        Human.CurrentHP = 1

        MonsterAction("")
        Assert.True(Human.Dead)
        Assert.Equal(1, m_arrLevel(15, 11, 0).itemcount)

        DoItemRot()
        ' Rotting turned the corpse into a new zombie in the same cell and removed the item.
        Assert.IsType(Of ZD_Zombie)(m_arrMonster(m_arrLevel(15, 11, 0).Monster))
        Assert.Equal(0, m_arrLevel(15, 11, 0).itemcount)
    End Sub

End Class

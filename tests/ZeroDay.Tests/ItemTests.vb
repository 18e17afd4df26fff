''' <summary>
''' Picking up, dropping and drinking, called as ProcessKeyStroke calls them.
''' </summary>
Public Class ItemTests

    <Fact>
    Public Sub PickUpAndDropKeepTheCellInStepAndGoldGoesToGP()
        StartGame()
        ' The hero's own cell is the one used for both picking up and dropping.
        Dim x As Integer = m_Hero.LocX, y As Integer = m_Hero.LocY
        Dim apple As New m_Items.Apple, table As New m_Items.Table, gold As New m_Items.Gold
        gold.Quantity = 12

        Assert.Equal("There is nothing here to pick up. ", kbGet(x, y, 0))
        ' The items list and itemcount are set together, and the test checks that they stay equal.
        m_arrLevel(x, y, 0).items = New ArrayList From {apple, gold, table}
        m_arrLevel(x, y, 0).itemcount = 3

        ' The table stays behind. The gold goes to GP instead of the backpack, so only the apple
        ' is carried.
        Assert.Equal("You pick up the apple, 12 gold coins. ", kbGet(x, y, 0))
        Assert.Equal(12, m_Hero.GP)
        Assert.Equal(New Object() {apple}, m_Hero.Equipment.BackPack.ToArray)
        Assert.Equal(New Object() {table}, m_arrLevel(x, y, 0).items.ToArray)
        Assert.Equal(1, m_arrLevel(x, y, 0).itemcount)
        ' Only the table is left, which gives a different message from the empty cell at 355.
        Assert.Equal("There is nothing here you can carry. ", kbGet(x, y, 0))

        ' The 0 is a backpack index. The dropped apple is added to the end of the cell's list,
        ' after the table.
        Assert.Equal("You drop the apple. ", DropItem(0))
        Assert.Equal(0, m_Hero.Equipment.BackPack.Count)
        Assert.Equal(New Object() {table, apple}, m_arrLevel(x, y, 0).items.ToArray)
        Assert.Equal(2, m_arrLevel(x, y, 0).itemcount)
    End Sub

    <Fact>
    Public Sub DrinkingHealsPoisonsOrRefreshesAndUsesThePotionUp()
        StartGame()
        m_Hero.HP = 20
        m_Hero.CurrentHP = 1
        Dim healing As New m_Items.PoHealing, poison As New m_Items.PoPoison, water As New m_Items.PoWater
        m_Hero.Equipment.BackPack.AddRange({healing, poison, water})

        Assert.Equal(healing.Message & " ", Drink(healing))
        ' Starting from 1, ending at 2 to 8 means healing adds 1 to 7.
        Assert.InRange(m_Hero.CurrentHP, 2, 8)

        m_Hero.CurrentHP = 20
        Assert.Equal(poison.Message & " ", Drink(poison))
        Assert.True(m_Hero.Poisoned)
        ' Starting from 20, ending at 11 to 19 means poison takes 1 to 9.
        Assert.InRange(m_Hero.CurrentHP, 11, 19)

        Dim intHP As Integer = m_Hero.CurrentHP
        Assert.Equal(water.Message & " ", Drink(water))
        Assert.Equal(intHP, m_Hero.CurrentHP)
        ' Each drink used up its potion: three were added and none are left.
        Assert.Equal(0, m_Hero.Equipment.BackPack.Count)

        ' At 1 HP the poison still takes 1 HP, and kills.
        m_Hero.CurrentHP = 1
        ' This potion is never put in the backpack, yet drinking it still applies its effect.
        Drink(New m_Items.PoPoison)
        Assert.True(m_Hero.Dead)
        Assert.Equal("poison", m_Hero.KilledBy)
    End Sub

End Class

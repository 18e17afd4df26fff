Imports Arch

Module m_MiscRoutines

    ' Declarations
    Public Structure purgeItem
        ''' <summary>
        ''' Cell column and row plus the position in that cell's items list. There is no level
        ''' field, so the purge always uses the hero's current level.
        ''' </summary>
        Dim x As Integer
        Dim y As Integer
        Dim index As Integer
    End Structure

    Public ItemPurgeQueue As New List(Of purgeItem)

    ''' <summary>
    ''' Removes all qued items from the grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoItemPurge()

        Dim q As purgeItem
        ' Highest index first, so a removal does not shift an item still queued in the same cell.
        ItemPurgeQueue.Sort(Function(a, b) b.index.CompareTo(a.index))
        For Each q In ItemPurgeQueue
            ' Grid
            m_arrLevel(q.x, q.y, m_Hero.LocZ).items.RemoveAt(q.index)
            m_arrLevel(q.x, q.y, m_Hero.LocZ).itemcount -= 1
        Next

        ' Clearing stops the next purge from replaying stale indices against lists that have
        ' already shrunk.
        ItemPurgeQueue.Clear()
    End Sub

    ''' <summary>
    ''' Resets all special purpose counters for Despair
    ''' </summary>
    ''' <remarks>This value are not used for game testing, only information purposes</remarks>
    Friend Sub DoDespairCleanUp()
        ' HERO
        m_Hero.Despair_DamageTakenThisTurn = 0
        m_Hero.Despair_DeadSeenThisTurn = 0
        m_Hero.Despair_ZombiesFarSeenThisTurn = 0
        m_Hero.Despair_ZombiesNearSeenThisTurn = 0
        m_Hero.Despair_AliveSeenThisTurn = 0

        ' NPC
        For i As Integer = 0 To m_arrMonster.Count - 1
            ' Only living humans are reset. Other races and dead survivors keep their last values.
            If m_arrMonster(i).MonsterRace = "human" And m_arrMonster(i).Dead = False Then
                With m_arrMonster(i)
                    .Despair_DamageTakenThisTurn = 0
                    .Despair_DeadSeenThisTurn = 0
                    .Despair_ZombiesFarSeenThisTurn = 0
                    .Despair_ZombiesNearSeenThisTurn = 0
                    .Despair_AliveSeenThisTurn = 0
                End With
            End If
        Next
    End Sub

End Module

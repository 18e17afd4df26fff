' Works out what the hero can see each turn and redraws the map to match. It also answers sight,
' hearing and goal-finding questions for monsters. HeroLOS rebuilds a square shadow mask sized by
' the hero's Sight. For each of the eight octants it then walks the straight axis line with
' straight_los and sweeps the wedge beside it with bar_los. Both mark squares Observed and InLoS,
' redraw them through FixFloor and WriteAt, and bump the hero's despair counters once per corpse
' or creature, guarded by SeenThisTurn flags. canReach samples a straight line for walls and
' closed doors, and MonsterLOS uses it to pick a survivor, corpse or door as a monster's goal.
Option Explicit On

Imports System.Math
Imports Arch

Module LoS
    ''' <summary>
    ''' Unit steps for the eight octants in clockwise order, starting at (0,-1), the direction
    ''' canHeroHear calls north; index 1 is (1,-1), index 2 is (1,0), and so on round to (-1,-1).
    ''' straight_los walks these outward from the player.
    ''' </summary>
    Private oc_x_add() As Integer = {0, 1, 1, 1, 0, -1, -1, -1}
    Private oc_y_add() As Integer = {-1, -1, 0, 1, 1, 1, 0, -1}

    ''' <summary>
    ''' Per octant, bar_x_move/bar_y_move give the diagonal step from one bar's start to the next,
    ''' and bar_x_add/bar_y_add the step along a bar. For octant 0 the bars run along (0,-1) and
    ''' each starts one (1,-1) step further out, filling the wedge between the straight lines of
    ''' octants 0 and 1; the other seven wedges follow the same pattern.
    ''' </summary>
    Private bar_x_move() As Integer = {1, 1, 1, 1, -1, -1, -1, -1}
    Private bar_y_move() As Integer = {-1, -1, 1, 1, 1, 1, -1, -1}
    Private bar_x_add() As Integer = {0, 1, 1, 0, 0, -1, -1, 0}
    Private bar_y_add() As Integer = {-1, 0, 0, 1, 1, 0, 0, -1}

    ''' <summary>
    ''' Square grid centred on the player, 2*Sight+3 cells a side; True cells lie outside the
    ''' visible area. create_shadowmask fills it and isMasked reads it, so both must use the same
    ''' bar_length.
    ''' </summary>
    Private shadowMask(,) As Boolean

    '//Determine if Player can see target  
    Public Function canReach(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal intZ As Integer) As Boolean
        ' Starts True and is only cleared by a blocking sample. The step is sized on the longer
        ' axis so no square is skipped along it, and 0.99 instead of 1 keeps the last sample short
        ' of the target.
        canReach = True

        Dim xDelta As Integer
        Dim yDelta As Integer
        xDelta = Abs(x1 - x2)
        yDelta = Abs(y1 - y2)

        Dim dblSteps As Double
        If (xDelta > yDelta) Then  'line is rather 'flat' in X-axis
            ' Example from (0,0) to (4,2): xDelta 4 gives steps of 0.2475, and samples at 0,
            ' 0.2475, 0.495, 0.7425 and 0.99 check (0,0), (0,0), (1,0), (2,1) and (3,1).
            dblSteps = 0.99 / xDelta
        Else  'line is rather 'flat' in Y-axis
            ' Equal deltas, diagonals included, use this branch. When both deltas are zero the
            ' Double division gives infinity, so only the start square is checked and the loop
            ' ends.
            dblSteps = 0.99 / yDelta
        End If

        '//check line towards target  
        Dim dblPos As Double = 0
        Dim intTempX As Integer
        Dim intTempY As Integer
        Do
            ' Fix rounds towards the start square in every direction, so the first sample is the
            ' start square itself and the target square is never sampled.
            intTempX = x1 + Fix(dblPos * (x2 - x1)) 'get next checking position  
            intTempY = y1 + Fix(dblPos * (y2 - y1))

            ' Only Wall and Door_Closed stop this line, a narrower set than IsBlocked uses for the
            ' hero's sight, so hills, stairs and locked doors do not stop it.
            If (m_arrLevel(intTempX, intTempY, intZ).FloorType = SquareType.Wall) Or (m_arrLevel(intTempX, intTempY, intZ).FloorType = SquareType.Door_Closed) Then
                canReach = False
                Exit Function
            End If

            dblPos += dblSteps 'take next step along line  
        Loop While dblPos < 1
    End Function
    '//Determine if location can be seen through  
    Public Function IsBlocked(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As Boolean
        ' Coordinates are passed through CheckBoundsX/CheckBoundsY before the level array is
        ' indexed.
        x = CheckBoundsX(x)
        y = CheckBoundsY(y)
        Select Case m_arrLevel(x, y, z).FloorType
            ' Hills, walls, closed and locked doors, SeeLockedDoor and the stair types stop sight;
            ' every other floor type lets it through. The sweeps still draw the blocking square
            ' itself and hide only what lies past it.
            Case SquareType.Hills, SquareType.Wall, SquareType.Door_Locked, SquareType.Door_Closed, SquareType.SeeLockedDoor, SquareType.Facility_Stairs_Enter, SquareType.Facility_Stairs_Exit, SquareType.Facility_Stairs_EnterExit, SquareType.City_Stairs_Enter
                Return True
        End Select
        Return False
    End Function
    '//Determine if a square is hidden by the shadow mask around the player
    Private Function isMasked(ByVal x As Integer, ByVal y As Integer, ByVal plx As Integer, ByVal ply As Integer, Optional ByVal bar_length As Integer = 1) As Boolean
        Dim intMaskX As Integer
        Dim intMaskY As Integer
        Dim intOriginX As Integer
        Dim intOriginY As Integer
        ' intHalf comes to bar_length + 1, the player's index in the mask. With bar_length 3 the
        ' origin is the player minus 4, so a square 2 left and 4 up reads shadowMask(2, 0), a
        ' masked edge cell. The square must be within bar_length + 1 of the player on each axis to
        ' land inside the array.
        Dim intHalf As Integer = CInt((bar_length * 2 + 2) / 2)
        intOriginX = plx - intHalf
        intOriginY = ply - intHalf
        intMaskX = x - intOriginX
        intMaskY = y - intOriginY
        Return shadowMask(intMaskX, intMaskY)
    End Function
    '//Build the mask that hides the edges of the sight square
    Private Sub create_shadowmask(Optional ByVal bar_length As Integer = 1)
        Dim blnMaskEdges As Boolean
        Dim intSize As Integer = bar_length * 2 + 2
        ' ReDim without Preserve allocates a new all-False array with indices 0 to intSize on each
        ' axis, discarding the previous turn's mask.
        ReDim shadowMask(intSize, intSize)
        blnMaskEdges = True
        Dim x As Integer
        Dim y As Integer
        ' The outer ring, at offset bar_length + 1 from the player, is masked; straight_los's last
        ' step and each bar's last cell land there.
        If blnMaskEdges Then
            For x = 0 To intSize
                shadowMask(x, 0) = True
                shadowMask(x, intSize) = True
            Next
            For y = 0 To intSize
                shadowMask(0, y) = True
                shadowMask(intSize, y) = True
            Next
            ' For sight above 1 the four cells one in from the corners are masked too, trimming
            ' the diagonal corners of the visible square. With sight 1 those cells are the
            ' player's own neighbours, so they stay visible.
            If bar_length > 1 Then
                shadowMask(1, 1) = True
                shadowMask(1, intSize - 1) = True
                shadowMask(intSize - 1, 1) = True
                shadowMask(intSize - 1, intSize - 1) = True
            End If
        End If
    End Sub
    '//Walk a straight line out from the player along one octant's edge
    Private Sub straight_los(ByVal ox As Integer, ByVal oy As Integer, ByVal octant As Integer, Optional ByVal bar_length As Integer = 1, Optional ByVal ForceRefresh As Boolean = False)
        Dim blnBlocked As Boolean
        Dim intStep As Integer
        ' Starts one step from the player, so the player's own square is never handled here;
        ' HeroLOS deals with it.
        Dim x As Integer = ox + oc_x_add(octant)
        Dim y As Integer = oy + oc_y_add(octant)
        blnBlocked = False
        intStep = 0
        x = CheckBoundsX(x)
        y = CheckBoundsY(y)
        Dim intItem As Integer
        Dim intMonster As Integer
        Do
            ' Drawing order is floor, then the top item, then the monster, so a monster's glyph
            ' ends up over an item's.
            If blnBlocked = False And Not isMasked(x, y, ox, oy, bar_length) Then
                m_arrLevel(x, y, m_Hero.LocZ).Observed = True
                ' A square already in sight is only redrawn when ForceRefresh is set. FixFloor is
                ' skipped only when the square holds both a monster and items, both of which
                ' WriteAt draws below.
                If Not m_arrLevel(x, y, m_Hero.LocZ).InLoS Or ForceRefresh Then
                    m_arrLevel(x, y, m_Hero.LocZ).InLoS = True
                    If m_arrLevel(x, y, m_Hero.LocZ).Monster = -1 Or m_arrLevel(x, y, m_Hero.LocZ).itemcount = 0 Then FixFloor(x, y, m_Hero.LocZ, False)
                End If
                ' Only items(0)'s symbol is shown, but every item is checked. A zombie or human
                ' corpse adds to Despair_DeadSeenThisTurn once, and its SeenThisTurn flag stops it
                ' being counted again while set.
                If m_arrLevel(x, y, m_Hero.LocZ).itemcount > 0 And m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                    WriteAt(x, y, m_arrLevel(x, y, m_Hero.LocZ).items(0).symbol, m_arrLevel(x, y, m_Hero.LocZ).items(0).Color, 0, False)
                    intItem = 0
                    For intItem = 0 To m_arrLevel(x, y, m_Hero.LocZ).itemcount - 1
                        If m_arrLevel(x, y, m_Hero.LocZ).items(intItem).WasMonster = "zombie" Or m_arrLevel(x, y, m_Hero.LocZ).items(intItem).WasMonster = "human" Then
                            If m_arrLevel(x, y, m_Hero.LocZ).items(intItem).SeenThisTurn = False Then
                                m_Hero.Despair_DeadSeenThisTurn += 1
                                m_arrLevel(x, y, m_Hero.LocZ).items(intItem).SeenThisTurn = True
                            End If
                        End If
                    Next
                End If
                If m_arrLevel(x, y, m_Hero.LocZ).Monster > -1 And m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                    intMonster = m_arrLevel(x, y, m_Hero.LocZ).Monster
                    WriteAt(x, y, m_arrMonster(intMonster).Character, m_arrMonster(intMonster).Color, 0, False)
                    ' SeenThisTurn keeps each monster from being counted more than once while the
                    ' flag stays set. Despair-causing monsters count as near or far by
                    ' InThreatRange; any other monster counts only if its race is human.
                    If m_arrMonster(intMonster).SeenThisTurn = False Then
                        m_arrMonster(intMonster).SeenThisTurn = True
                        If m_arrMonster(intMonster).CauseDespair = True Then
                            If Character.InThreatRange(m_Hero, m_arrMonster(intMonster)) Then
                                m_Hero.Despair_ZombiesNearSeenThisTurn += 1
                            Else
                                m_Hero.Despair_ZombiesFarSeenThisTurn += 1
                            End If
                        Else
                            If m_arrMonster(intMonster).MonsterRace = "human" Then
                                m_Hero.Despair_AliveSeenThisTurn += 1
                            End If
                        End If
                    End If
                End If
            Else
                ' Only squares lit by Torch that were already observed and still flagged
                ' InLoS are redrawn as out of sight. Squares never observed are left untouched.
                If m_arrLevel(x, y, m_Hero.LocZ).Illumination = IlluminationStrength.Torch Then
                    If Not m_arrLevel(x, y, m_Hero.LocZ).Observed Then
                    ElseIf m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                        FixFloor(x, y, m_Hero.LocZ, True)
                        m_arrLevel(x, y, m_Hero.LocZ).InLoS = False
                    End If
                End If
            End If
            ' Blocking is tested after the square is handled, so the first blocking square on the
            ' line is drawn and only squares past it are hidden.
            If IsBlocked(x, y, m_Hero.LocZ) Then blnBlocked = True
            x += oc_x_add(octant)
            y += oc_y_add(octant)
            x = CheckBoundsX(x)
            y = CheckBoundsY(y)
            ' Runs bar_length + 1 steps. The last step lands on the mask's edge ring and so only
            ' takes the out-of-sight branch.
            intStep += 1
        Loop While intStep < bar_length + 1
    End Sub
    '//Sweep the bars of one octant, casting shadows behind blocking squares
    Private Sub bar_los(ByVal ox As Integer, ByVal oy As Integer, ByVal octant As Integer, Optional ByVal bar_length As Integer = 1, Optional ByVal ForceRefresh As Boolean = False)
        Dim intBarLen As Integer
        ' One shadow flag per cell position in a bar, index 0 being the bar's first cell, next to
        ' the diagonal line. The flags are never cleared between rows, so a shadow carries outward
        ' into every later bar at the same positions.
        Dim blnShadow(bar_length) As Boolean
        Dim blnBlocked As Boolean
        Dim intCell As Integer
        Dim intBarX As Integer
        Dim intBarY As Integer
        Dim intRow As Integer = 0
        intCell = 0
        Dim x As Integer
        Dim y As Integer
        Dim intItem As Integer
        Dim intMonster As Integer
        Dim intShade As Integer
        Do
            blnShadow(intRow) = False
            intRow += 1
        Loop While intRow < bar_length
        ' The first pass scans a straight axis line from the player (for octant 0, the (0,-1)
        ' line) only to seed blnShadow; nothing is drawn on it here.
        x = ox + bar_x_add(octant)
        y = oy + bar_y_add(octant)
        intBarX = x
        intBarY = y
        intBarLen = bar_length
        intRow = 0
        ' Each row rescans the previous bar (or the axis line) for blocking cells, steps one
        ' diagonal move outward, then draws the next, shorter bar. For octant 0 with bar_length 3:
        ' row 0 draws column ox+1 from oy-2 to oy-4, row 1 draws column ox+2 from oy-3 to oy-4,
        ' and row 2 draws the single cell (ox+3, oy-4).
        Do
            blnBlocked = False
            intCell = 0
            Do
                ' Cell i of this scan sets blnShadow(i). The next bar starts one diagonal step
                ' further out, so its cell i lies one diagonal step further from the player than
                ' this one.
                If IsBlocked(x, y, m_Hero.LocZ) Or blnBlocked = 1 Then
                    blnShadow(intCell) = True
                    blnBlocked = True
                End If
                x += bar_x_add(octant)
                y += bar_y_add(octant)
                x = CheckBoundsX(x)
                y = CheckBoundsY(y)
                intCell += 1
            Loop While intCell < intBarLen
            intBarX += bar_x_move(octant)
            intBarY += bar_y_move(octant)
            x = intBarX
            y = intBarY
            x = CheckBoundsX(x)
            y = CheckBoundsY(y)
            intCell = 0
            Do
                ' Visible cells are drawn and counted exactly as in straight_los.
                If blnShadow(intCell) = False And Not isMasked(x, y, ox, oy, bar_length) Then
                    m_arrLevel(x, y, m_Hero.LocZ).Observed = True
                    If Not m_arrLevel(x, y, m_Hero.LocZ).InLoS Or ForceRefresh Then
                        m_arrLevel(x, y, m_Hero.LocZ).InLoS = True
                        If m_arrLevel(x, y, m_Hero.LocZ).Monster = -1 Or m_arrLevel(x, y, m_Hero.LocZ).itemcount = 0 Then FixFloor(x, y, m_Hero.LocZ, False)
                    End If
                    If m_arrLevel(x, y, m_Hero.LocZ).itemcount > 0 And m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                        WriteAt(x, y, m_arrLevel(x, y, m_Hero.LocZ).items(0).symbol, m_arrLevel(x, y, m_Hero.LocZ).items(0).Color, 0, False)
                        intItem = 0
                        For intItem = 0 To m_arrLevel(x, y, m_Hero.LocZ).itemcount - 1
                            If m_arrLevel(x, y, m_Hero.LocZ).items(intItem).WasMonster = "zombie" Or m_arrLevel(x, y, m_Hero.LocZ).items(intItem).WasMonster = "human" Then
                                If m_arrLevel(x, y, m_Hero.LocZ).items(intItem).SeenThisTurn = False Then
                                    m_Hero.Despair_DeadSeenThisTurn += 1
                                    m_arrLevel(x, y, m_Hero.LocZ).items(intItem).SeenThisTurn = True
                                End If
                            End If
                        Next
                    End If
                    If m_arrLevel(x, y, m_Hero.LocZ).Monster > -1 And m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                        intMonster = m_arrLevel(x, y, m_Hero.LocZ).Monster
                        WriteAt(x, y, m_arrMonster(intMonster).Character, m_arrMonster(intMonster).Color, 0, False)
                        If m_arrMonster(intMonster).SeenThisTurn = False Then
                            m_arrMonster(intMonster).SeenThisTurn = True
                            If m_arrMonster(intMonster).CauseDespair = True Then
                                If Character.InThreatRange(m_Hero, m_arrMonster(intMonster)) Then
                                    m_Hero.Despair_ZombiesNearSeenThisTurn += 1
                                Else
                                    m_Hero.Despair_ZombiesFarSeenThisTurn += 1
                                End If
                            Else
                                If m_arrMonster(intMonster).MonsterRace = "human" Then
                                    m_Hero.Despair_AliveSeenThisTurn += 1
                                End If
                            End If
                        End If
                    End If
                Else
                    If m_arrLevel(x, y, m_Hero.LocZ).Illumination = IlluminationStrength.Torch Then
                        If Not m_arrLevel(x, y, m_Hero.LocZ).Observed Then
                        ElseIf m_arrLevel(x, y, m_Hero.LocZ).InLoS Then
                            FixFloor(x, y, m_Hero.LocZ, True)
                            m_arrLevel(x, y, m_Hero.LocZ).InLoS = False
                        End If
                    End If
                    ' An unseen cell also shades every later position in this bar, and through the
                    ' kept flags the same positions in all further bars. The loop runs up to
                    ' intBarLen, one past the bar's last cell, which fits in blnShadow's
                    ' bar_length + 1 slots.
                    For intShade = intCell To intBarLen
                        blnShadow(intShade) = True
                    Next
                End If
                x += bar_x_add(octant)
                y += bar_y_add(octant)
                x = CheckBoundsX(x)
                y = CheckBoundsY(y)
                intCell += 1
            Loop While intCell < intBarLen
            x = intBarX
            y = intBarY
            ' Shortening each bar by one as its start moves outward keeps every bar's far end on
            ' the mask's edge ring.
            intBarLen -= 1
            intRow += 1
        Loop While intRow < bar_length
    End Sub
    '//Work out everything the player can see this turn
    Friend Sub HeroLOS(Optional ByVal ForceRefresh As Boolean = False)
        Dim intHeroX As Integer
        Dim intHeroY As Integer
        Dim intOctant As Integer
        Dim intItem As Integer
        ' In overland mode no sight is computed; only the hero's glyph is drawn at the overland
        ' position.
        If Not m_Hero.Overland Then
            intHeroX = m_Hero.LocX
            intHeroY = m_Hero.LocY
            If m_Hero.Sight > 0 Then
                ' The mask is rebuilt from the current Sight before any isMasked call. The eight
                ' straight lines and eight wedges together cover the square around the hero out to
                ' the masked edge ring, apart from the hero's own square.
                create_shadowmask(m_Hero.Sight)
                For intOctant = 0 To 7
                    straight_los(intHeroX, intHeroY, intOctant, m_Hero.Sight, ForceRefresh)
                    bar_los(intHeroX, intHeroY, intOctant, m_Hero.Sight, ForceRefresh)
                Next
            End If
            intItem = 0
            ' The sweeps never visit the hero's own square, so corpses underfoot are counted here
            ' under the same once-per-turn rule.
            For intItem = 0 To m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).itemcount - 1
                If m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(intItem).WasMonster = "zombie" Or m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(intItem).WasMonster = "human" Then
                    If m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(intItem).SeenThisTurn = False Then
                        m_Hero.Despair_DeadSeenThisTurn += 1
                        m_arrLevel(m_Hero.LocX, m_Hero.LocY, m_Hero.LocZ).items(intItem).SeenThisTurn = True
                    End If
                End If
            Next
            intOctant = 0
            ' The @ goes on the hero's square after the sweeps; none of them draw on that square.
            WriteAt(m_Hero.LocX, m_Hero.LocY, "@", m_Hero.Color, 0, False)
        Else
            WriteAt(m_Hero.OverX, m_Hero.OverY, "@", m_Hero.Color, 0, False)
        End If
    End Sub
    '//Determine if the player can see a character
    Public Function canHeroSee(ByVal Character As Hero) As Boolean
        ' Reads the InLoS flag left by the latest HeroLOS sweep, so the answer is only as current
        ' as that sweep.
        Return m_arrLevel(Character.LocX, Character.LocY, Character.LocZ).InLoS
    End Function
    '//Determine if the player can hear a character, and from which direction
    Public Function canHeroHear(ByVal Character As Hero, Optional ByVal DC As Integer = 10) As String
        Dim strDirection As String
        Dim intRange As Integer = 8
        Dim intX As Integer = Character.LocX
        Dim intY As Integer = Character.LocY
        strDirection = ""
        Dim intRoll As Integer
        Dim intWidth As Integer
        Dim x As Integer
        Dim y As Integer
        Dim blnFound As Boolean
        If (intX <= m_Hero.LocX + intRange Or intX >= m_Hero.LocX - intRange) And (intY <= m_Hero.LocY + intRange Or intY >= m_Hero.LocY - intRange) Then
            ' Listen check: a d20 plus Listen rank, Wisdom modifier and ListenBonus must reach DC
            ' (default 10); below that, the empty string means nothing was heard.
            intRoll = Dice.D20() + ZeroDay.Character.GetSkillRank(m_Hero, New Skills.Listen()) + AbilityMod(m_Hero.EWisdom) + m_Hero.ListenBonus
            If intRoll < DC Then
                strDirection = ""
            Else
                ' "yes" only marks a passed check. It is cleared before the direction search, so
                ' the result stays empty if no scan finds the character.
                strDirection = "yes"
            End If
            If strDirection = "yes" Then
                strDirection = ""

                blnFound = False
                intWidth = 1
                ' North scan: rows from the hero's row out to 8 rows away, with the x span
                ' widening by one per row, so the search area is a cone. A hit more than a third
                ' of the width off centre adds west or east. Example: 3 left and 4 up is row 4
                ' with width 5, and -3 is below -5/3, giving northwest; 1 left would stay north.
                For y = m_Hero.LocY To CheckBoundsY(m_Hero.LocY - intRange) Step -1
                    For x = CheckBoundsX(m_Hero.LocX - intWidth) To CheckBoundsX(m_Hero.LocX + intWidth)
                        If intX = x And intY = y Then
                            strDirection = "north"
                            If x < m_Hero.LocX - intWidth / 3 Then
                                strDirection &= "west"
                            ElseIf x > m_Hero.LocX + intWidth / 3 Then
                                strDirection &= "east"
                            End If
                            blnFound = True
                            Exit For
                        End If
                    Next
                    If blnFound Then Exit For
                    intWidth += 1
                Next

                blnFound = False
                intWidth = 1
                ' The south scan also starts on the hero's own row, so a character on that row
                ' matched by both scans keeps the south result.
                For y = m_Hero.LocY To CheckBoundsY(m_Hero.LocY + intRange)
                    For x = CheckBoundsX(m_Hero.LocX - intWidth) To CheckBoundsX(m_Hero.LocX + intWidth)
                        If intX = x And intY = y Then
                            strDirection = "south"
                            If x < m_Hero.LocX - intWidth / 3 Then
                                strDirection &= "west"
                            ElseIf x > m_Hero.LocX + intWidth / 3 Then
                                strDirection &= "east"
                            End If
                            blnFound = True
                            Exit For
                        End If
                    Next
                    If blnFound Then Exit For
                    intWidth += 1
                Next

                ' The west and east scans run unless the result is exactly north or south, so
                ' diagonal results and unfound characters are re-examined from the side, and a hit
                ' there replaces the earlier direction.
                If strDirection <> "north" And strDirection <> "south" Then
                    blnFound = False
                    intWidth = 1
                    ' Example: a character 1 left on the hero's row gets northwest, then
                    ' southwest, and finally west here, since column 1 has width 2 and an offset
                    ' of 0 is within a third of it.
                    For x = m_Hero.LocX To CheckBoundsX(m_Hero.LocX - intRange) Step -1
                        For y = CheckBoundsY(m_Hero.LocY - intWidth) To CheckBoundsY(m_Hero.LocY + intWidth)
                            If intX = x And intY = y Then
                                strDirection = "west"
                                If y < m_Hero.LocY - intWidth / 3 Then
                                    strDirection = "northwest"
                                ElseIf y > m_Hero.LocY + intWidth / 3 Then
                                    strDirection = "southwest"
                                End If
                                blnFound = True
                                Exit For
                            End If
                        Next
                        If blnFound Then Exit For
                        intWidth += 1
                    Next

                    blnFound = False
                    intWidth = 1
                    For x = m_Hero.LocX To CheckBoundsX(m_Hero.LocX + intRange)
                        For y = CheckBoundsY(m_Hero.LocY - intWidth) To CheckBoundsY(m_Hero.LocY + intWidth)
                            If intX = x And intY = y Then
                                strDirection = "east"
                                If y < m_Hero.LocY - intWidth / 3 Then
                                    strDirection = "northeast"
                                ElseIf y > m_Hero.LocY + intWidth / 3 Then
                                    strDirection = "southeast"
                                End If
                                blnFound = True
                                Exit For
                            End If
                        Next
                        If blnFound Then Exit For
                        intWidth += 1
                    Next
                End If
            End If
        End If
        ' Empty when the roll failed or no scan found the character, otherwise a compass word.
        Return strDirection
    End Function
    ''' <summary>
    ''' Chooses a goal for monster intMID inside its Sight box on its own level. With no flags it
    ''' picks the best-priority reachable target, with SearchForCorpses the least-eaten reachable
    ''' corpse, and with SearchForDoors the first reachable closed door. SearchForCorpses wins if
    ''' both flags are set. Returns True when a goal was found and either stored as the destination
    ''' or acted on.
    ''' </summary>
    Public Function MonsterLOS(ByVal intMID As Integer, Optional ByVal SearchForCorpses As Boolean = False, Optional ByVal SearchForDoors As Boolean = False) As Boolean
        Dim intXDelta As Integer
        Dim intYDelta As Integer
        Dim ClosestTarget As New Hero()
        ' 99 is the nothing-found sentinel: only targets with ZombiePriority below 99 can be
        ' chosen, and lower values win.
        ClosestTarget.ZombiePriority = 99
        Dim x As Integer
        Dim y As Integer
        Dim intXPos As Integer = (m_arrMonster(intMID).LocX)
        Dim intYPos As Integer = (m_arrMonster(intMID).LocY)
        Dim intZPos As Integer = (m_arrMonster(intMID).LocZ)
        Dim intSight As Integer = (m_arrMonster(intMID).sight)
        Dim DarkVision As Integer = (m_arrMonster(intMID).darkvision)

        If SearchForCorpses = False And SearchForDoors = False Then
            ' Every entry of m_arrMonster is a candidate, zombies excepted; the strict comparison
            ' means ties keep the first one found.
            For Each Survivor As Hero In m_arrMonster
                If Survivor.Dead = False And Survivor.LocZ = intZPos Then
                    intXDelta = Abs(intXPos - Survivor.LocX)
                    intYDelta = Abs(intYPos - Survivor.LocY)

                    ' Sight is a square box: both axis distances must be within intSight.
                    If (intXDelta <= intSight) And (intYDelta <= intSight) Then

                        If canReach(intXPos, intYPos, Survivor.LocX, Survivor.LocY, intZPos) Then
                            If (Survivor.ZombiePriority < ClosestTarget.ZombiePriority) And (Survivor.MonsterRace <> "zombie") Then
                                ClosestTarget.ZombiePriority = Survivor.ZombiePriority
                                ClosestTarget.LocX = Survivor.LocX
                                ClosestTarget.LocY = Survivor.LocY
                            End If

                        End If

                    End If
                End If
            Next

            intXDelta = Abs(intXPos - m_Hero.LocX)
            intYDelta = Abs(intYPos - m_Hero.LocY)
            ' The hero is tested after the survivors and also needs a strictly lower priority, so
            ' on a tie the earlier survivor stays the target; no race check applies to the hero.
            If (intXDelta <= intSight) And (intYDelta <= intSight) And m_Hero.LocZ = intZPos Then
                If canReach(intXPos, intYPos, m_Hero.LocX, m_Hero.LocY, intZPos) Then
                    If (m_Hero.ZombiePriority < ClosestTarget.ZombiePriority) Then
                        ClosestTarget.ZombiePriority = m_Hero.ZombiePriority
                        ClosestTarget.LocX = m_Hero.LocX
                        ClosestTarget.LocY = m_Hero.LocY
                    End If
                End If
            End If

            If ClosestTarget.ZombiePriority <> 99 Then
                m_arrMonster(intMID).destX = ClosestTarget.LocX
                m_arrMonster(intMID).destY = (ClosestTarget.LocY)
                Return True
            Else
                Return False
            End If

        ElseIf SearchForCorpses = True Then
            Dim ClosestCorpse As New Corpse()
            ' 9999 marks no corpse found. The pick is the least-eaten corpse below MostlyEaten,
            ' not the nearest. Scan order is x outer, y inner, and ties keep the first.
            ClosestCorpse.HowMuchEaten = 9999
            Dim eatX As Integer
            Dim eatY As Integer
            ' Only the monster's own layer is searched.
            Dim Z As Integer = intZPos

            For x = CheckBoundsX(intXPos - intSight) To CheckBoundsX(intXPos + intSight)
                For y = CheckBoundsY(intYPos - intSight) To CheckBoundsY(intYPos + intSight)
                    If m_arrLevel(x, y, Z).itemcount > 0 Then
                        For Each CheckItem As Item In m_arrLevel(x, y, Z).items
                            ' canReach is evaluated once per item on the square, with the same
                            ' result for each.
                            If canReach(intXPos, intYPos, x, y, Z) Then
                                If CheckItem.Eaten = False And CheckItem.isCorpse = True And CheckItem.WasMonster <> "zombie" Then
                                    If (CheckItem.HowMuchEaten < ClosestCorpse.HowMuchEaten) And (CheckItem.HowMuchEaten < Levels.EatenLevels.MostlyEaten) Then
                                        ClosestCorpse = CheckItem
                                        eatX = x
                                        eatY = y
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            Next

            If ClosestCorpse.HowMuchEaten <> 9999 Then
                intXDelta = Abs(m_arrMonster(intMID).LocX - eatX)
                intYDelta = Abs(m_arrMonster(intMID).LocY - eatY)
                ' Adjacent, diagonals included, means the monster starts eating this corpse;
                ' otherwise only the destination is set.
                If (intXDelta <= 1) And (intYDelta <= 1) Then
                    m_arrMonster(intMID).eating = True
                    m_arrMonster(intMID).eatthis = ClosestCorpse
                Else
                    m_arrMonster(intMID).destX = eatX
                    m_arrMonster(intMID).desty = eatY
                End If
                Return True
            Else
                Return False
            End If

        ElseIf SearchForDoors = True Then
            Dim DoorX As Integer = -1
            Dim DoorY As Integer = -1

            Dim blnDoorFound As Boolean = False
            Dim Z As Integer = intZPos
            ' Scans column by column and takes the first closed door with a clear line. canReach
            ' never samples its target square, so the door being aimed at does not block its own
            ' line.
            For x = CheckBoundsX(intXPos - intSight) To CheckBoundsX(intXPos + intSight)
                For y = CheckBoundsY(intYPos - intSight) To CheckBoundsY(intYPos + intSight)
                    If m_arrLevel(x, y, Z).FloorType = SquareType.Door_Closed Then
                        If canReach(intXPos, intYPos, x, y, Z) Then
                            DoorX = x
                            DoorY = y
                            blnDoorFound = True
                            Exit For
                        End If
                    End If
                Next
                ' Exit For in the inner loop only leaves the y loop, so the flag is checked to
                ' leave the x loop too.
                If blnDoorFound = True Then Exit For
            Next
            If blnDoorFound = True Then

                intXDelta = Abs(m_arrMonster(intMID).LocX - DoorX)
                intYDelta = Abs(m_arrMonster(intMID).LocY - DoorY)

                If (intXDelta <= 1) And (intYDelta <= 1) Then
                    'this monster is not intelligent enough to open doors; they only see them as obstacles.
                    MonsterMovement.BashDoor(DoorX, DoorY, Z)
                Else
                    m_arrMonster(intMID).destX = DoorX
                    m_arrMonster(intMID).desty = DoorY
                End If

                ' True is returned whether the door was bashed or set as the destination, so the
                ' result alone does not tell the caller which happened.
                Return True
            Else
                Return False
            End If

        End If
    End Function
End Module

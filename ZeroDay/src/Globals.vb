Public Module Globals

    ''' <summary>
    ''' Level tiles store positions in this list as their Monster value, with -1 meaning none.
    ''' Removing an entry from the middle would shift the positions that later tiles refer to.
    ''' </summary>
    Friend m_arrMonster As New ArrayList
    ''' <summary>
    ''' Written from column 1, it blanks the rest of a 120-column row without wrapping onto the next.
    ''' </summary>
    Friend CLEARSPACE As String = Space(119)

    Friend Const MINITEMSPERLEVEL As Short = 5
    Friend Const MAXITEMSPERLEVEL As Short = 10

    Friend Const WindowWidth As Integer = 120
    Friend Const WindowHeight As Integer = 52
    Friend Const MAXWIDTH As Short = 98
    Friend Const MAXHEIGHT As Short = 50

    Friend m_version As New Version("0.0.9")                                          'Version number.
    Friend m_gameName As String = "Zero Day"

    Public debug_Invincible As Boolean
    Public debug_DespairCheckInfo As Boolean
    Public debug_MassiveDamage As Boolean

    Public m_stairsUp As New Arch.coord                                               'used to link stairs between levels
    Public m_stairsDn As New Arch.coord                                               'see above

    Public m_minMonsters As Integer = 32
    Public m_maxMonsters As Integer = 32

#Region "Speed Modifiers"
    Public EatSpeed As Integer = 25                                              'Rate of eating
    ''' <summary>
    ''' Added to each corpse and zombie once per decay pass.
    ''' </summary>
    Public DeteriorationSpeed As Integer = 1
    Public InfectionSpeed_Dead As Integer = 1
    Public InfectionSpeed_Alive As Integer = 1
    Public ItemFatigueDegradeSpeed As Integer = 1

#End Region

    Public m_qMessage As Queue = New Queue    ' Log/Message queue


    Public ApplicationPath As String = My.Application.Info.DirectoryPath   'The path to the app. Used to load textfiles and such.
    Public DataPath As String = ApplicationPath & "\Data\"

    Friend m_Hero As Hero

    ''' <summary>
    ''' Indexed as (x, y, z). The decay and rot passes only touch the z the hero is on.
    ''' </summary>
    Friend m_arrLevel(,,) As Arch.GridCell

End Module

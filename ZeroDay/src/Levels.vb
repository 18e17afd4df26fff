''' <summary>
''' Holds the game's threshold tables as public module fields, and InitialiseLevels fills them.
''' Until InitialiseLevels runs, every field keeps the structure default of zero, so it has to be
''' called before any check reads them. DoZombieDeterioration and DoItemRot compare counters against
''' DeteriorationLevels and EatenLevels, testing from the highest threshold down with strict
''' "greater than". The first threshold that is passed decides the stage.
''' </summary>
Public Module Levels

    Public Despairs As New struct_Despairs
    Public InfectionLevels As New struct_InfectionLevels
    Public DespairLevels As New struct_DespairLevels
    Public DeteriorationLevels As New struct_DeteriorationLevels
    Public EatenLevels As New struct_EatenLevels
    Public SocialityLevels As New struct_SocialityLevels

    Public Sub InitialiseLevels()
        Despairs.Damage = 1
        Despairs.ZombieFar = 2
        Despairs.ZombieNear = 8
        Despairs.DeadPeople = 2
        Despairs.AlivePeople = 1

        ' The infection steps rise by 100 each. DoItemRot raises a dead human once InfectionLevel
        ' reaches Deadly (500) or more.
        InfectionLevels.None = 0
        InfectionLevels.Negligible = 100
        InfectionLevels.Low = 200
        InfectionLevels.Moderate = 300
        InfectionLevels.High = 400
        InfectionLevels.Deadly = 500

        DespairLevels.Shaken = 25
        DespairLevels.Scared = 50
        DespairLevels.Petrified = 100
        DespairLevels.LosingIt = 125
        DespairLevels.Catatonic = 150

        ' The values go up from Fresh to Skeleton. Because the checks use ">" from Skeleton
        ' downward, a deterioration of 1500 counts as very decomposed (above 1000, not above
        ' 2000), and exactly 4000 is still severely decomposed.
        DeteriorationLevels.Skeleton = 40 * 100
        DeteriorationLevels.SeverlyDecomposed = 20 * 100
        DeteriorationLevels.VeryDecomposed = 10 * 100
        DeteriorationLevels.SlightlyDecomposed = 5 * 100
        DeteriorationLevels.Fresh = 1 * 100

        ' In DoItemRot, HowMuchEaten above 100 forces Deterioration to Skeleton + 1 (4001), so a
        ' fully eaten corpse is always treated as a skeleton.
        EatenLevels.Skeleton = 1 * 100
        EatenLevels.MostlyEaten = 75
        EatenLevels.HalfEaten = 50
        EatenLevels.Mauled = 25

        ' These steps are 10 apart, from 20 up to 60.
        SocialityLevels.Sociopath = 20
        SocialityLevels.Loner = 30
        SocialityLevels.Centred = 40
        SocialityLevels.Needy = 50
        SocialityLevels.Desperate = 60

    End Sub


    ''' <summary>
    ''' Serializable lets a .NET formatter include these values when game state is serialized.
    ''' </summary>
    <Serializable()> _
    Public Structure struct_Despairs
        Dim Damage As Integer
        Dim ZombieFar As Integer
        Dim ZombieNear As Integer
        Dim DeadPeople As Integer
        Dim AlivePeople As Integer
    End Structure
    <Serializable()> _
   Public Structure struct_InfectionLevels
        Dim None As Integer
        Dim Negligible As Integer
        Dim Low As Integer
        Dim Moderate As Integer
        Dim High As Integer
        Dim Deadly As Integer
    End Structure
    <Serializable()> _
    Public Structure struct_DespairLevels
        Dim Shaken As Integer
        Dim Scared As Integer
        Dim Petrified As Integer
        Dim LosingIt As Integer
        Dim Catatonic As Integer
    End Structure
    <Serializable()> _
    Public Structure struct_DeteriorationLevels
        Dim Skeleton As Integer
        Dim SeverlyDecomposed As Integer
        Dim VeryDecomposed As Integer
        Dim SlightlyDecomposed As Integer
        Dim Fresh As Integer
    End Structure
    <Serializable()> _
    Public Structure struct_EatenLevels
        Dim Skeleton As Integer
        Dim MostlyEaten As Integer
        Dim HalfEaten As Integer
        Dim Mauled As Integer
    End Structure
    <Serializable()> _
    Public Structure struct_SocialityLevels
        Dim Sociopath As Integer
        Dim Loner As Integer
        Dim Centred As Integer
        Dim Needy As Integer
        Dim Desperate As Integer
    End Structure

End Module

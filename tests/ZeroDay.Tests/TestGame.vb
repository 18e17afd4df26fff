' The game keeps its state in modules, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the game as Main does, once for all tests: the data loaded, then a new game.
''' </summary>
Public Module TestGame

    Private bolLoaded As Boolean

    Public Sub StartGame()
        If Not bolLoaded Then
            ' The test host is the entry assembly, so the data is found beside the tests instead.
            DataPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "\Data\"
            LogHandler.InitialiseLog()
            OutsideMap.InitializeOverland()
            Towns.InitializeTowns()
            DataHandler.InitialiseTypes()
            m_RandomTables.InitialiseNames()
            DataHandler.LoadData()
            bolLoaded = True
        End If
        m_MainMenu.NewGame()
        m_Hero.Overland = True
        DoStairs(2)
    End Sub

End Module

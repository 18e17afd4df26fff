' Supplies the shared random generator and the name pools, and uses them to create people and
' creatures. InitialiseNames fills the first-name and last-name lists, and GenerateRandomName
' draws from them, so InitialiseNames has to run first. RandomMonster rolls a number to pick a
' creature type, sets its position and adds it to the shared m_arrMonster list. Every random draw
' in this module goes through the one RND instance.
Imports RNGEngine

Module m_RandomTables

    ' Declarations
    Friend RND As New MersenneTwister

    ''' <summary>
    ''' Only InitialiseNames fills these lists. Each entry is one slot the drawn index can land on,
    ''' so a name added twice can be picked through two slots.
    ''' </summary>
    Friend RandomFirstNames As New List(Of String)
    Friend RandomLastNames As New List(Of String)

    ''' <summary>
    ''' The first and last names are drawn separately from their own lists and joined with one
    ''' space. If either list is empty, no index is valid and the Item call throws.
    ''' </summary>
    Friend Function GenerateRandomName() As String
        Dim firstName As String = RandomFirstNames.Item(RND.Next(RandomFirstNames.Count))
        Dim lastName As String = RandomLastNames.Item(RND.Next(RandomLastNames.Count))
        Return firstName & " " & lastName
    End Function

    ''' <summary>
    ''' Random generated monster table
    ''' </summary>
    ''' <param name="rndX"></param>
    ''' <param name="rndY"></param>
    ''' <remarks></remarks>
    Friend Sub RandomMonster(ByVal rndX As Integer, ByVal rndY As Integer, ByVal intZ As Integer)
        ' Each Case branch below replaces this instance. If the roll matches no band, this plain
        ' Hero is the object that gets placed.
        Dim npc As New Hero

        ' A single roll chooses the creature type, with each Case band below covering a range of
        ' its values.
        Dim d100 As Integer = RND.Next(1, 100)

        ' The bands are contiguous and do not overlap, so each roll fits at most one branch. A
        ' roll of 7, for example, falls in 6 To 10 and makes a Dog.
        Select Case d100
            Case 1 To 5             ' 05% : Cat
                npc = New Cat

            Case 6 To 10            ' 05% : Dog
                npc = New Dog

            Case 11 To 25           ' 15% : Zombie
                npc = New ZD_Zombie

            ' This band covers far more roll values than the other three, so ordinary NPCs are the
            ' usual result.
            Case 26 To 100          ' 74% : NPC
                npc = New NPC
        End Select

        ' The position is set after the type is chosen, so it applies to whichever subclass the
        ' roll produced.
        With npc
            .LocX = rndX
            .LocY = rndY
            .LocZ = intZ
        End With

        ' Creatures added here join the list that DoDespairCleanUp walks each turn. That routine
        ' resets the counters only for entries whose race is "human" and that are not dead.
        m_arrMonster.Add(npc)
    End Sub

    ''' <summary>
    ''' Sets up the names
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitialiseNames()

        ' The lists are appended to and never cleared, so a second call would add every name again
        ' and double each list.
        LogHandler.WriteToLog("* Initialising random name generator...")

        'Male First Names
        RandomFirstNames.Add("Bob")
        RandomFirstNames.Add("Michael")
        RandomFirstNames.Add("John")
        RandomFirstNames.Add("Simon")
        RandomFirstNames.Add("Anthony")
        RandomFirstNames.Add("James")
        RandomFirstNames.Add("Samuel")
        RandomFirstNames.Add("Tim")
        RandomFirstNames.Add("David")
        RandomFirstNames.Add("Allen")
        RandomFirstNames.Add("Jake")
        RandomFirstNames.Add("Richard")

        'Female First names
        RandomFirstNames.Add("Lisa")
        RandomFirstNames.Add("Sarah")
        RandomFirstNames.Add("Olivia")
        RandomFirstNames.Add("Rachael")
        RandomFirstNames.Add("Christine")
        RandomFirstNames.Add("Regina")
        RandomFirstNames.Add("Hayley")
        RandomFirstNames.Add("Kim")
        RandomFirstNames.Add("Melanie")

        RandomFirstNames.Add("Trevor")
        RandomFirstNames.Add("Davis")
        RandomFirstNames.Add("Gregory")
        RandomFirstNames.Add("Julian")

        ' This is the second "Bob" in the first-name list, which gives that name two slots instead
        ' of one.
        RandomFirstNames.Add("Bob")
        RandomFirstNames.Add("Brian")
        RandomFirstNames.Add("Fred")
        RandomFirstNames.Add("Chris")

        RandomFirstNames.Add("Cameron")
        RandomFirstNames.Add("Oscar")

        RandomFirstNames.Add("Amanda")
        RandomFirstNames.Add("Anne")
        RandomFirstNames.Add("Rebecca")
        RandomFirstNames.Add("Wendy")
        RandomFirstNames.Add("Tanya")
        RandomFirstNames.Add("Belinda")
        RandomFirstNames.Add("Nancy")
        RandomFirstNames.Add("Patricia")
        RandomFirstNames.Add("Sally")
        RandomFirstNames.Add("Julia")

        RandomFirstNames.Add("Oliver")
        RandomFirstNames.Add("Brad")

        RandomFirstNames.Add("Harris")
        RandomFirstNames.Add("Ivan")
        RandomFirstNames.Add("Boris")
        RandomFirstNames.Add("Graham")
        RandomFirstNames.Add("Edward")
        RandomFirstNames.Add("Zack")
        RandomFirstNames.Add("George")

        RandomFirstNames.Add("Gloria")
        RandomFirstNames.Add("Vanessa")
        RandomFirstNames.Add("Danielle")
        RandomFirstNames.Add("Fran")
        RandomFirstNames.Add("Cindy")
        RandomFirstNames.Add("Samatha")
        RandomFirstNames.Add("Cassie")
        RandomFirstNames.Add("Jane")
        RandomFirstNames.Add("Xena")

        RandomFirstNames.Add("Craig")
        RandomFirstNames.Add("Ben")
        RandomFirstNames.Add("Jacob")
        RandomFirstNames.Add("Nathan")
        RandomFirstNames.Add("Nick")
        RandomFirstNames.Add("Francis")
        RandomFirstNames.Add("Peter")
        RandomFirstNames.Add("Paul")
        RandomFirstNames.Add("Frank")
        RandomFirstNames.Add("Victor")
        RandomFirstNames.Add("William")
        RandomFirstNames.Add("Brock")
        RandomFirstNames.Add("Liam")
        RandomFirstNames.Add("Henry")
        RandomFirstNames.Add("Matthew")

        RandomFirstNames.Add("Peta")
        RandomFirstNames.Add("Lana")
        RandomFirstNames.Add("Holly")
        RandomFirstNames.Add("Nicole")
        RandomFirstNames.Add("Stephanie")
        RandomFirstNames.Add("Brooke")
        RandomFirstNames.Add("Louise")
        RandomFirstNames.Add("Linda")
        RandomFirstNames.Add("Natalie")
        RandomFirstNames.Add("Sharon")
        RandomFirstNames.Add("Crystal")
        RandomFirstNames.Add("April")
        RandomFirstNames.Add("Summer")
        RandomFirstNames.Add("Autumn")
        RandomFirstNames.Add("Kathleen")
        RandomFirstNames.Add("Tamara")
        RandomFirstNames.Add("Jessica")
        RandomFirstNames.Add("Jade")

        ' Populate last names
        RandomLastNames.Add("Wilson")
        ' The last names form a separate pool, so any first name can be paired with any surname.
        RandomLastNames.Add("Cross")
        RandomLastNames.Add("Smith")
        RandomLastNames.Add("Locke")
        RandomLastNames.Add("Wong")
        RandomLastNames.Add("Poe")
        RandomLastNames.Add("Lovecraft")
        RandomLastNames.Add("Hemmingway")
        RandomLastNames.Add("Freud")
        RandomLastNames.Add("Hubbard")
        RandomLastNames.Add("Coontz")
        RandomLastNames.Add("Howard")
        RandomLastNames.Add("Weinstein")
        RandomLastNames.Add("Spielberg")
        RandomLastNames.Add("Lucas")
        RandomLastNames.Add("Craven")
        RandomLastNames.Add("Grimm")
        RandomLastNames.Add("Cohen")
        RandomLastNames.Add("Wright")
        RandomLastNames.Add("Lewis")
        RandomLastNames.Add("Tolkien")
        RandomLastNames.Add("Romero")
        RandomLastNames.Add("Carroll")
        RandomLastNames.Add("Shakespeare")
        RandomLastNames.Add("Bay")
        RandomLastNames.Add("Fincher")
        RandomLastNames.Add("Ritchie")
        RandomLastNames.Add("Fitzgerald")
        RandomLastNames.Add("Carey")
        RandomLastNames.Add("Lee")
        RandomLastNames.Add("Jackson")
        RandomLastNames.Add("Ford")
        RandomLastNames.Add("Schwartz")
        RandomLastNames.Add("Robinson")
        RandomLastNames.Add("Jones")
        RandomLastNames.Add("Murphy")
        RandomLastNames.Add("Walker")
        RandomLastNames.Add("Avery")
        RandomLastNames.Add("Law")
        RandomLastNames.Add("Newton")

        ' These last entries are also appended to RandomLastNames, so its Count covers them and
        ' they can be drawn like the rest.
        RandomLastNames.Add("Gibson")
        RandomLastNames.Add("McCain")
        RandomLastNames.Add("Federer")
        RandomLastNames.Add("Woods")
        RandomLastNames.Add("Taylor")
        RandomLastNames.Add("Overton")
        RandomLastNames.Add("Hewitt")

    End Sub

End Module

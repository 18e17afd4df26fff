''' <summary>
''' Orders avatars by initiative for the round, highest first.
''' </summary>
Public Class AvatarSorter
    Implements IComparer(Of Avatar)

    Public Function Compare(ByVal x As Avatar, ByVal y As Avatar) As Integer Implements IComparer(Of Avatar).Compare
        Return y.TotalInitForRound.CompareTo(x.TotalInitForRound)
    End Function

End Class

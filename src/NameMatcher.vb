''' <summary>
''' Picks which name in a list best matches an owner name. Both sides are normalized by Clean into
''' lowercase words. Each one-letter owner word adds 0.1 per list word starting with it, and each
''' longer word adds 1 when it equals a whole list word. The first name with the highest score wins
''' if that score reaches 1.
''' </summary>
Public Module NameMatcher
    Class MatchRecord
        Sub New(_Name As String)
            Name = _Name
        End Sub

        Public Name As String = String.Empty
        Public Count As Double = 0
        Public Index As Integer = 0
    End Class

    Private Alpha() As String = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}

    ''' <summary>
    ''' Returns an index into NameList, or -1 for an empty list or when no name scores at least 1.
    ''' </summary>
    Function GetBestMatch(Owner As String, NameList As String()) As Integer
        If NameList.Count = 0 Then Return -1

        Dim List = NameList.Select(Function(Name) Clean(Name).Split(" ")).ToArray
        Owner = Clean(Owner)
        Dim FinalList As New List(Of MatchRecord)

        For I = 0 To List.Length - 1
            Dim NewName As String = String.Join(" ", List(I))
            Dim c = 0
            ' The numeric suffix only keeps MatchRecord names distinct; it never affects scoring.
            While FinalList.Where(Function(L) L.Name = NewName).ToArray.Length > 0
                c += 1
                NewName += $" {c}"
            End While
            Dim Item As New MatchRecord(NewName)
            For Each Ownr In Owner.Split(" ")
                If Ownr.Length = 1 Then

                    ' Example: owner "john a smith" against "smith john andrew" scores 1 + 0.1 + 1
                    ' = 2.1.
                    For Each O In List(I)
                        If O.StartsWith(Ownr) Then
                            Item.Count += 0.1
                        Else

                        End If

                    Next
                Else
                    If List(I).Contains(Ownr) Then Item.Count += 1
                End If
            Next

            Item.Index = I
            FinalList.Add(Item)
        Next

        Dim Max = FinalList.Select(Function(M) M.Count).Max
        FinalList = FinalList.Where(Function(M) M.Count = Max).ToList

        If Max >= 1 AndAlso FinalList.Count > 0 Then Return FinalList.First.Index

        Return -1
    End Function

    ''' <summary>
    ''' Lowercases the name, turns every non-letter into a space, collapses runs of spaces and
    ''' trims, so "O'Brien, J." becomes "o brien j".
    ''' </summary>
    Function Clean(Name As String) As String
        Dim NewName As String = String.Empty

        For Each L In Name.ToLower
            If Alpha.Contains(L) Then
                NewName &= L
            Else
                NewName &= " "
            End If
        Next

        While NewName.Contains("  ")
            NewName = NewName.Replace("  ", " ")
        End While

        Return NewName.TrimStart(" ").TrimEnd(" ")

    End Function
End Module

' An example of PhotoEntryLib: lists the user's competition groups, the competitions of the first group and their
' entries, then saves the classes of the first competition in a mapping table.
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length <> 5 Then
            Console.WriteLine("Usage: mono Example.exe ServiceURL APIKey User Password TableFile")
            Return 2
        End If
        Dim PE As New PhotoEntry(Args(1), "1.0.0", Args(2), Args(3)) With {.ServiceURL = Args(0)}

        Dim Groups As List(Of PECompetitionGroup) = Nothing
        If Failed(PE.CompetitionGroupsList(Groups)) Then Return 1
        For Each Group As PECompetitionGroup In Groups
            Console.WriteLine("Group {0}: {1}", Group.competitionGroupOID, Group.competitionGroupName)
        Next

        Dim Comps As List(Of PECompetition) = Nothing
        If Failed(PE.CompetitionsList(Comps, Groups(0).competitionGroupOID)) Then Return 1
        For Each Comp As PECompetition In Comps
            Console.WriteLine("Competition {0}: {1} ({2})", Comp.competitionOID, Comp.competitionName, PhotoEntry.CompStatusText(Comp.competitionStatus))
            Dim Entries As List(Of PEEntry) = Nothing
            If Failed(PE.EntriesList(Entries, Comp.competitionOID)) Then Return 1
            For Each Entry As PEEntry In Entries
                Console.WriteLine("  {0} by {1}: score {2}", Entry.entryTitle, Entry.entryAuthor, Entry.entryScore)
            Next
        Next

        Dim Table As New PEDCTable(Args(4))
        For Each Item As PEMaximumEntries In Comps(0).competitionMaximumEntries
            Item.DC.CompOID = Comps(0).competitionOID
            Item.DC.CompName = Comps(0).competitionName
            Table.UpdatePEME(Item)
        Next
        Table.Save()
        Console.WriteLine("Saved the classes of {0} to {1}", Comps(0).competitionName, Args(4))
        Return 0
    End Function

    ''' <summary>
    ''' Prints a call's failed Response; True when there is one
    ''' </summary>
    Private Function Failed(ByVal Res As Response) As Boolean
        If Res Is Nothing Then Return False
        Console.WriteLine("Error {0}: {1}", Res.resultCode, Res.resultDescription)
        Return True
    End Function
End Module

Public Class MappingTests

    Private Shared Function PEME(ByVal CompName As String, ByVal ClassName As String, ByVal Rules As String) As PEMaximumEntries
        Dim P As New PEMaximumEntries With {.className = ClassName, .maximumEntries = 3}
        P.DC.CompName = CompName
        P.DC.DCRules = Rules
        Return P
    End Function

    <Fact>
    Public Sub PEDCTableSavesAndLoadsTheMappingTable()
        Dim FileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".json")
        Dim Table As New PEDCTable(FileName)
        Dim Entry As PEMaximumEntries = PEME("Spring", "Colour", "!Spring Colour")
        Entry.DC.LoadStatus = LoadStates.ScoresUploadAttempted
        Table.UpdatePEME(Entry)
        Table.Save()

        Dim Loaded As PEMaximumEntries = New PEDCTable(FileName).GetCompClassData(PEME("Spring", "Colour", ""))
        Assert.Equal("!Spring Colour", Loaded.DC.DCRules)
        Assert.Equal(LoadStates.ScoresUploadAttempted, Loaded.DC.LoadStatus)
        Assert.Equal(3, Loaded.maximumEntries)
    End Sub

    <Fact>
    Public Sub DCDataTableReadsItsOwnJSON()
        Dim Table As New DCDataTable("")
        Table.UpdateDCDataDict(7, New DCData With {.CompOID = 12, .DCRules = "PDI", .MappingState = MappingStates.OK})
        Dim Copy As New DCDataTable(Table.ToJSON())
        Assert.Equal(12, Copy.GetCompClassData(7).CompOID)
        Assert.Equal("PDI", Copy.GetCompClassData(7).DCRules)
        Assert.Equal(MappingStates.OK, Copy.GetCompClassData(7).MappingState)
    End Sub

End Class

''' <summary>
''' xUnit tests of two mapping tables and the helpers around them. PEDCTable holds PEMaximumEntries
''' under "Comp (Class)" keys built by MakePEKey, and DCDataTable holds DCData under integer keys.
''' Both tables are filled with update calls, looked up by key, and copied between tables:
''' ExtractToFile writes the entries whose rules are named, and MergeFromFile reads them into
''' another table. Each test builds its own tables, and its files get fresh names from TempFile. The
''' last two tests check how keys are formed and the defaults that CertState.Clear sets.
''' </summary>
Public Class MappingTests

    ''' <summary>
    ''' Sets DC.CompName straight after construction, so it relies on a new PEMaximumEntries already
    ''' holding a DC object. The key is made from CompName and className, so two PEME calls with the
    ''' same pair address the same table entry.
    ''' </summary>
    Private Shared Function PEME(ByVal CompName As String, ByVal ClassName As String, ByVal Rules As String) As PEMaximumEntries
        Dim P As New PEMaximumEntries With {.className = ClassName, .maximumEntries = 3}
        P.DC.CompName = CompName
        P.DC.DCRules = Rules
        Return P
    End Function

    Private Shared Function TempFile() As String
        ' Only builds a path, unique through the GUID, and creates no file, so File.Exists stays
        ' False until the code under test writes one.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".json")
    End Function

    <Fact>
    Public Sub PEDCTableSavesAndLoadsTheMappingTable()
        Dim FileName As String = TempFile()
        Dim Table As New PEDCTable(FileName)
        Dim Entry As PEMaximumEntries = PEME("Spring", "Colour", "!Spring Colour")
        Entry.DC.LoadStatus = LoadStates.ScoresUploadAttempted
        Table.UpdatePEME(Entry)
        Table.Save()

        ' The probe carries empty rules, so the "!Spring Colour" asserted next can only have come
        ' from the file that Save wrote and the new table read.
        Dim Loaded As PEMaximumEntries = New PEDCTable(FileName).GetCompClassData(PEME("Spring", "Colour", ""))
        Assert.Equal("!Spring Colour", Loaded.DC.DCRules)
        Assert.Equal(LoadStates.ScoresUploadAttempted, Loaded.DC.LoadStatus)
        Assert.Equal(3, Loaded.maximumEntries)
    End Sub

    <Fact>
    Public Sub PEDCTableUpdatePEMEOverwritesAndRemovePEMERemoves()
        Dim Table As New PEDCTable(Nothing)
        Table.UpdatePEME(PEME("Spring", "Colour", "A"))
        ' Same key as the line before, so the test expects the second update to replace "A" with
        ' "B", not to add an entry.
        Table.UpdatePEME(PEME("Spring", "Colour", "B"))
        Assert.Equal("B", Table.GetCompClassData(PEME("Spring", "Colour", "")).DC.DCRules)
        Assert.Null(Table.GetCompClassData(PEME("Spring", "Mono", "")))
        ' RemovePEME takes the key string itself, so it is built here the way the table builds it.
        Table.RemovePEME(PhotoEntry.MakePEKey("Spring", "Colour"))
        Assert.Null(Table.GetCompClassData(PEME("Spring", "Colour", "")))
    End Sub

    <Fact>
    Public Sub PEDCTableIsDCRuleUnique()
        Dim Table As New PEDCTable(Nothing)
        Table.UpdatePEME(PEME("Spring", "Colour", "PDI"))
        Table.UpdatePEME(PEME("Spring", "Mono", "PRT"))
        Dim WhereUsed As String = Nothing
        ' No key uses "SLD", so the test expects True and WhereUsed left as Nothing.
        Assert.True(Table.IsDCRuleUnique("Spring (Mono)", "SLD", WhereUsed))
        Assert.Null(WhereUsed)
        ' "PDI" belongs to "Spring (Colour)", so asking for it on "Spring (Mono)" gives False and
        ' names the key that holds it.
        Assert.False(Table.IsDCRuleUnique("Spring (Mono)", "PDI", WhereUsed))
        Assert.Equal("Spring (Colour)", WhereUsed)
        ' The only holder of "PDI" is the asking key itself, and the test expects that key to be
        ' left out of the check.
        Assert.True(Table.IsDCRuleUnique("Spring (Colour)", "PDI", WhereUsed))
    End Sub

    <Fact>
    Public Sub PEDCTableExtractsChosenCompsAndMergesThemIntoAnotherTable()
        Dim Table As New PEDCTable(Nothing)
        Table.UpdatePEME(PEME("Spring", "Colour", "PDI"))
        Table.UpdatePEME(PEME("Spring", "Mono", "PRT"))
        Table.UpdatePEME(PEME("Spring", "Slides", "SLD"))
        Dim Closed As PEMaximumEntries = PEME("Spring", "Closed", "OLD")
        ' A class with zero maximum entries. It is asked for by its rule "OLD" below, yet it must
        ' not reach the merged table.
        Closed.maximumEntries = 0
        Table.UpdatePEME(Closed)
        Dim Extract As String = TempFile()
        ' "none" matches no rule, so the test expects no file at all rather than an empty one.
        Table.ExtractToFile(New List(Of String) From {"none"}, Extract)
        Assert.False(File.Exists(Extract))
        ' The rules are given in mixed case ("pdi", "Sld"), so they match "PDI" and "SLD" without
        ' regard to case.
        Table.ExtractToFile(New List(Of String) From {"pdi", "Sld", "OLD"}, Extract)

        Dim Target As String = TempFile()
        Dim Other As New PEDCTable(Target)
        ' No Save follows, so the next line's fresh table can only see the merge if MergeFromFile
        ' saves to Target itself.
        Other.MergeFromFile(New List(Of String) From {"PDI", "SLD", "OLD"}, Extract)
        Dim Saved As New PEDCTable(Target)
        ' Only Colour and Slides survive: Mono's "PRT" was never extracted, and the zero-maximum
        ' "OLD" entry is dropped somewhere in the extract and merge.
        Assert.Equal(New String() {"Spring (Colour)", "Spring (Slides)"}, Saved.PEDCMapping().Keys.OrderBy(Function(K) K))
    End Sub

    <Fact>
    Public Sub DCRulesPropertyNeedsAnEntryAndCreatesItsDCData()
        ' With no entry, the getter gives Nothing and the setter on the next line is ignored
        ' without throwing.
        Assert.Null(PEDCTable.DCRules(Nothing))
        PEDCTable.DCRules(Nothing) = "PDI"
        ' An entry whose DC is Nothing reads as Nothing, and setting rules on it creates the DC
        ' object.
        Dim Entry As New PEMaximumEntries With {.DC = Nothing}
        Assert.Null(PEDCTable.DCRules(Entry))
        PEDCTable.DCRules(Entry) = "PDI"
        Assert.Equal("PDI", Entry.DC.DCRules)
    End Sub

    <Fact>
    Public Sub DCDataTableReadsItsOwnJSON()
        Dim Table As New DCDataTable("")
        Assert.Null(Table.GetCompClassData(7))
        Table.UpdateDCDataDict(7, New DCData With {.CompOID = 12, .DCRules = "PDI", .MappingState = MappingStates.OK})
        ' The constructor argument is JSON text. ToJSON writes enums as numbers and no "$type"
        ' names, which is the form the constructor reads back.
        Assert.Contains("""MappingState"":3,", Table.ToJSON())
        Assert.DoesNotContain("$type", Table.ToJSON())
        Dim Copy As New DCDataTable(Table.ToJSON())
        Assert.Equal(12, Copy.GetCompClassData(7).CompOID)
        Assert.Equal("PDI", Copy.GetCompClassData(7).DCRules)
        Assert.Equal(MappingStates.OK, Copy.GetCompClassData(7).MappingState)
        Assert.Null(Copy.GetCompClassData(8))
    End Sub

    <Fact>
    Public Sub DCDataTableHarmonisesHeldClasses()
        Dim Table As New DCDataTable(Nothing)
        Dim Held As New DCData With {.DCRules = "<Select a competition>", .MappingState = MappingStates.HasWarnings, .LoadStatus = LoadStates.DownloadAborted}
        ' The first update for a key adds the object that was passed in. The assert on Held below
        ' shows that the table keeps that same instance.
        Assert.Equal(DCDataTable.UpdateAction.Added, Table.UpdateDCDataDict(1, Held))
        ' The held placeholder rules give way to "PDI". The update's default MappingState does not
        ' overwrite HasWarnings.
        Assert.Equal(DCDataTable.UpdateAction.Harmonised, Table.UpdateDCDataDict(1, New DCData With {.DCRules = "PDI"}))
        Assert.Equal("PDI", Held.DCRules)
        Assert.Equal(MappingStates.HasWarnings, Held.MappingState)

        Dim Older As New DCData With {.DCRules = "PRT", .MappingState = MappingStates.HasErrors, .LoadStatus = LoadStates.ResultsCleared}
        ' With a ResultsCleared or Unknown LoadStatus, the test expects the update to be refused
        ' as UpToDate, with nothing copied, not even its rules or HasErrors.
        Assert.Equal(DCDataTable.UpdateAction.UpToDate, Table.UpdateDCDataDict(1, Older))
        Older.LoadStatus = LoadStates.Unknown
        Assert.Equal(DCDataTable.UpdateAction.UpToDate, Table.UpdateDCDataDict(1, Older))
        Assert.Equal("PDI", Held.DCRules)
        Assert.Equal(LoadStates.DownloadAborted, Held.LoadStatus)

        Dim Newer As New DCData With {.MappingState = MappingStates.OK, .LoadStatus = LoadStates.ScoresDownloadAttempted, .ResultsDownloaded = True, .DownloadHost = "host"}
        ' ScoresDownloadAttempted is taken over DownloadAborted, and MappingState and DownloadHost
        ' come across with it.
        Assert.Equal(DCDataTable.UpdateAction.Harmonised, Table.UpdateDCDataDict(1, Newer))
        Assert.Equal(MappingStates.OK, Held.MappingState)
        Assert.Equal(LoadStates.ScoresDownloadAttempted, Held.LoadStatus)
        Assert.True(Held.ResultsUploaded)
        Assert.Equal("host", Held.DownloadHost)
    End Sub

    <Fact>
    Public Sub DCDataTableExtractsChosenCompsAndMergesThemIntoAnotherTable()
        Dim Table As New DCDataTable(Nothing)
        Table.UpdateDCDataDict(1, New DCData With {.DCRules = "PDI", .ResultsUploaded = True, .UploadHost = "host"})
        Table.UpdateDCDataDict(2, New DCData With {.DCRules = "PRT"})
        Table.UpdateDCDataDict(3, New DCData With {.DCRules = "SLD"})
        ' Rule "OLD" is asked for below, but because Ignore is set this entry is not expected in
        ' the other table.
        Table.UpdateDCDataDict(4, New DCData With {.DCRules = "OLD", .Ignore = True})
        Dim Extract As String = TempFile()
        Table.ExtractToFile(New List(Of String) From {"none"}, Extract)
        Assert.False(File.Exists(Extract))
        Table.ExtractToFile(New List(Of String) From {"pdi", "Sld", "OLD"}, Extract)

        Dim Other As New DCDataTable(Nothing)
        Other.UpdateDCDataDict(1, New DCData With {.DCRules = "PDI"})
        Other.MergeFromFile(New List(Of String) From {"PDI", "SLD", "OLD"}, Extract)
        ' Key 1 already exists in Other without uploaded results. The merge brings in the
        ' extracted entry's ResultsUploaded.
        Assert.True(Other.GetCompClassData(1).ResultsUploaded)
        Assert.Equal("SLD", Other.GetCompClassData(3).DCRules)
        ' Key 2's "PRT" was not extracted and key 4 is ignored, which leaves 1 and 3.
        Assert.Equal(New Integer() {1, 3}, Other.ClassDCMapping().Keys.OrderBy(Function(K) K))
    End Sub

    <Fact>
    Public Sub MakePEKeyFormsAndUnknowns()
        Assert.Equal("Spring (Colour)", PhotoEntry.MakePEKey(PEME("Spring", "Colour", "")))
        Assert.Equal("Spring (Colour)", PhotoEntry.MakePEKey("Spring", "Colour"))
        Assert.Equal("Colour", PhotoEntry.MakePEKey2(PEME("Spring", "Colour", "")))
        Dim NoEntry As PEMaximumEntries = Nothing
        Assert.Equal("Unknown (???)", PhotoEntry.MakePEKey(NoEntry))
        Assert.Equal("Unknown (???)", PhotoEntry.MakePEKey2(NoEntry))
        ' An empty class or a missing competition name gives the same placeholder key as a missing
        ' entry.
        Assert.Equal("Unknown (???)", PhotoEntry.MakePEKey("Spring", ""))
        Assert.Equal("Unknown (???)", PhotoEntry.MakePEKey(Nothing, "Colour"))
    End Sub

    <Fact>
    Public Sub CertStateClearSetsTheDefaults()
        Dim State As New CertState
        ' Called on a new object, so the asserts check the values Clear itself sets.
        State.Clear()
        Assert.Equal(ImageHoriz.Centre, State.ImgH)
        Assert.Equal(ImageVert.Middle, State.ImgV)
        Assert.Equal(PlaceFormat.Numeric, State.Places)
        Assert.Empty(State.AwardMapping)
        Assert.Empty(State.ExtraFields)
    End Sub

End Class

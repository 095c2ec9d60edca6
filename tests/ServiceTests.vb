''' <summary>
''' The six API calls of PhotoEntry against the service stand-in, started afresh on loopback for each test
''' </summary>
Public Class ServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Shared across instances and raised with Interlocked, so each test's service gets its own
    ''' port, starting at 8761.
    ''' </summary>
    Private Shared NextPort As Integer = 8760
    Private ReadOnly Service As PhotoEntryService.PhotoEntryService
    Private ReadOnly PE As PhotoEntry

    Public Sub New()
        ' xUnit makes a new instance for each test, so every test gets a fresh service that
        ' reloads sample-data.json. Changes made by upload and update tests therefore never reach
        ' another test.
        Dim URL As String = String.Format("http://127.0.0.1:{0}/compent/ws/", Threading.Interlocked.Increment(NextPort))
        Service = New PhotoEntryService.PhotoEntryService(URL, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-data.json"))
        ' Serve blocks until Close, so it runs on a pool task. The constructor has already started
        ' the listener, so PE's first request cannot come before it listens.
        Threading.Tasks.Task.Run(AddressOf Service.Serve)
        PE = New PhotoEntry("K7Q2M9X4B1T8W3Z6", "1.0.0", "compsec", "shutter") With {.ServiceURL = URL}
    End Sub

    ''' <summary>
    ''' Closing the listener makes GetContext throw HttpListenerException, which ends Serve's loop
    ''' and lets its task finish.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Close()
    End Sub

    Private Function Competitions(ByVal GroupOID As Integer, ByVal IncludeInactive As Boolean) As List(Of PECompetition)
        Dim Comps As List(Of PECompetition) = Nothing
        ' On success CompetitionsList returns Nothing and fills Comps through its ByRef argument.
        Assert.Null(PE.CompetitionsList(Comps, GroupOID, IncludeInactive))
        Return Comps
    End Function

    <Fact>
    Public Sub GroupsList()
        Dim Groups As List(Of PECompetitionGroup) = Nothing
        Assert.Null(PE.CompetitionGroupsList(Groups))
        Assert.Equal(New String() {"Camera Club", "Federation"}, Groups.Select(Function(G) G.competitionGroupName))
    End Sub

    <Fact>
    Public Sub CompetitionsListWithAndWithoutInactive()
        ' The service treats group OID 0 and -1 as its first group. The test expects that group to
        ' be 10: 102 is inactive, so it appears only when includeInactive is True.
        Assert.Equal(New Integer() {101}, Competitions(0, False).Select(Function(C) C.competitionOID))
        Assert.Equal(New Integer() {101, 102}, Competitions(10, True).Select(Function(C) C.competitionOID))
        Assert.Equal(New Integer() {201}, Competitions(20, False).Select(Function(C) C.competitionOID))
        Assert.Equal("Mono", Competitions(-1, False)(0).competitionMaximumEntries(1).className)
    End Sub

    <Fact>
    Public Sub EntriesList()
        Dim Entries As List(Of PEEntry) = Nothing
        Assert.Null(PE.EntriesList(Entries, 101))
        Assert.Equal(New String() {"Ann Lee", "Raj Patel"}, Entries.Select(Function(E) E.entryAuthor))
        Assert.Equal(9002, Entries(1).entryImageList(0).imageOID)
        Assert.Equal(-1, Entries(1).entryScore)
    End Sub

    <Fact>
    Public Sub UploadResultsShowsInTheNextEntriesList()
        Dim Upload As New List(Of PEUploadEntryElement) From {
            New PEUploadEntryElement With {.entryOID = 5001, .entryScore = 17, .entryGrade = Grades.Commended},
            New PEUploadEntryElement With {.entryOID = 5002, .imageList = New List(Of PEUploadImageElement) From {
                New PEUploadImageElement With {.imageOID = 9002, .imageScore = 19, .imageAward = "Best Mono"}}},
            New PEUploadEntryElement With {.entryOID = 5101, .entryScore = 5}}
        Dim Counts As PEUploadResponse = Nothing
        ' The service searches only competition 101's entries. 5101 is not among them, so it
        ' counts as not processed and 5001 and 5002 count as processed.
        Assert.Null(PE.UploadResults(101, Upload, Counts))
        Assert.Equal(2, Counts.entriesProcessed)
        Assert.Equal(1, Counts.entriesNotProcessed)

        Dim Entries As List(Of PEEntry) = Nothing
        PE.EntriesList(Entries, 101)
        Assert.Equal(17, Entries(0).entryScore)
        Assert.Equal(Grades.Commended, Entries(0).entryGrade)
        ' Entry 5002 was sent no entryScore, and ApplyResults changes only values that were sent,
        ' so it keeps its score.
        Assert.Equal(-1, Entries(1).entryScore)
        Assert.Equal(19, Entries(1).entryImageList(0).imageScore)
        Assert.Equal("Best Mono", Entries(1).entryImageList(0).imageAward)
        ' Only score and award were sent for image 9002, so its grade stays as it was.
        Assert.Equal(Grades.None, Entries(1).entryImageList(0).imageGrade)
    End Sub

    <Fact>
    Public Sub UpdateCompStatusShowsInTheNextCompetitionsList()
        Assert.Null(PE.UpdateCompStatus(101, CompStatus.Closed))
        ' Still listed with includeInactive False after being closed, since the service filters on
        ' competitionActive, not on status.
        Dim Comp As PECompetition = Competitions(10, False)(0)
        Assert.Equal(CompStatus.Closed, Comp.competitionStatus)
        ' The service writes the description from CompStatusText at the same moment as the status.
        Assert.Equal("Closed", Comp.competitionStatusDesc)
    End Sub

    <Fact>
    Public Sub UpdateCompAPIShowsInTheNextCompetitionsList()
        Assert.Null(PE.UpdateCompAPI(201, "North", "2026"))
        Dim Comp As PECompetition = Competitions(20, False)(0)
        Assert.Equal("North", Comp.competitionAPI1)
        Assert.Equal("2026", Comp.competitionAPI2)
    End Sub

    <Fact>
    Public Sub InvalidHeaderComesBackAsTheServiceResponse()
        PE.Password = "wrong"
        Dim Groups As List(Of PECompetitionGroup) = Nothing
        ' The service rejects the header with HTTP 400 and a Response. The test expects PhotoEntry
        ' to hand that Response back with Groups left Nothing.
        Dim Res As Response = PE.CompetitionGroupsList(Groups)
        Assert.Equal(PhotoEntryService.PhotoEntryService.INVALIDREQUEST, Res.resultCode)
        Assert.Equal("Wrong password", Res.reason)
        Assert.Null(Groups)

        Dim ShortKey As New PhotoEntry("K7Q2M9X4B1T8W3Z", "1.0.0", "compsec", "shutter") With {.ServiceURL = PE.ServiceURL}
        Res = ShortKey.UpdateCompStatus(101, CompStatus.Judged)
        Assert.Equal(PhotoEntryService.PhotoEntryService.INVALIDREQUEST, Res.resultCode)
        ' The service reports "Missing apiKey" only for an empty key, so PhotoEntry is expected to
        ' send none for this shorter key rather than a wrong one.
        Assert.Equal("Missing apiKey", Res.reason)
        PE.Password = "shutter"
        ' The password is restored first. The check then shows that the rejected status update
        ' changed nothing.
        Assert.Equal(CompStatus.Open, Competitions(10, False)(0).competitionStatus)
    End Sub

    <Fact>
    Public Sub UnknownCompetitionComesBackAsResponse()
        Dim Entries As List(Of PEEntry) = Nothing
        ' No competition has OID 999. The service answers with NotFound, which leaves the HTTP
        ' status at 200.
        Dim Res As Response = PE.EntriesList(Entries, 999)
        Assert.Equal(PhotoEntryService.PhotoEntryService.UNKNOWNOID, Res.resultCode)
        Assert.Equal("Unknown competition", Res.resultDescription)
        Assert.Null(Entries)
    End Sub

    <Fact>
    Public Sub WrongPathOrNoServiceGivesAFailedResponse()
        Dim Groups As List(Of PECompetitionGroup) = Nothing
        Dim URL As String = PE.ServiceURL
        ' The listener answers a path it does not serve with 400 and a page that is not JSON
        PE.ServiceURL = URL.Replace("/ws/", "/none/")
        Assert.Equal("Bad Request", PE.CompetitionGroupsList(Groups).resultDescription)
        PE.ServiceURL = URL
        Service.Close()
        ' With the listener closed, nothing answers at the port, and the test expects result code
        ' 20.
        Assert.Equal(20, PE.CompetitionGroupsList(Groups).resultCode)
    End Sub

End Class

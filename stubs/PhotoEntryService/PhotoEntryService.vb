' Stands in for the PhotoEntry web service, which these machines can't reach: a small working replacement that
' answers the six actions of the PhotoEntry client from the data of a JSON file, and keeps changes in memory for the run.
' Start: mono PhotoEntryService.exe [data file] [loopback prefix, default http://127.0.0.1:8750/compent/ws/]

''' <summary>
''' The service's data: one user and the user's competition groups
''' </summary>
Public Class ServiceData
    Public userID As String
    Public password As String
    Public apiKey As String
    Public groups As List(Of HeldGroup)
End Class

Public Class HeldGroup
    Public group As PECompetitionGroup
    Public competitions As List(Of HeldCompetition)
End Class

Public Class HeldCompetition
    Public competition As PECompetition
    Public entries As List(Of PEEntry)
End Class

Public Class PhotoEntryService
    Public Const INVALIDREQUEST As Integer = 1
    Public Const UNKNOWNOID As Integer = 2

    Private Shared ReadOnly Actions As String() = {PEGETCGL, PEGETCL, PEGETEL, PEUPRESULTS, PEUPDTCOMPSTATUS, PEUPDTCOMPAPI}
    Private ReadOnly Data As ServiceData
    Private ReadOnly Listener As New HttpListener

    Public Sub New(ByVal Prefix As String, ByVal DataFile As String)
        Data = JSONFunctions.JSONLoadObjectFromFile(Of ServiceData)(DataFile)
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
    End Sub

    ''' <summary>
    ''' Answers requests until Close is called
    ''' </summary>
    Public Sub Serve()
        While Listener.IsListening
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As HttpListenerException
                Return
            End Try
            Dim Status As Integer = HttpStatusCode.OK
            Dim Reply As Object
            Try
                Reply = Answer(New StreamReader(Context.Request.InputStream).ReadToEnd(), Status)
            Catch ex As Exception
                Status = HttpStatusCode.InternalServerError
                Reply = New Response(Status, ex.Message, ex.Message, Nothing)
            End Try
            Dim Bytes As Byte() = Encoding.UTF8.GetBytes(JSONFunctions.JSONObjectToText(Reply, False))
            Context.Response.StatusCode = Status
            Context.Response.ContentType = "application/json"
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        End While
    End Sub

    Public Sub Close()
        Listener.Close()
    End Sub

    ''' <summary>
    ''' The reply to a request; Status becomes 400 when the header part of the request is invalid
    ''' </summary>
    Private Function Answer(ByVal Body As String, ByRef Status As Integer) As Object
        Dim Header As PEgetCompetitionGroup = JSON.ToObject(Of PEgetCompetitionGroup)(Body)
        Dim Reason As String = Nothing
        If Header.userID <> Data.userID Then
            Reason = "Unknown user " & Header.userID
        ElseIf Header.password <> Data.password Then
            Reason = "Wrong password"
        ElseIf String.IsNullOrEmpty(Header.apiKey) Then
            Reason = "Missing apiKey"
        ElseIf Header.apiKey <> Data.apiKey Then
            Reason = "The apiKey does not match"
        End If

        If Reason Is Nothing AndAlso Array.IndexOf(Actions, Header.action) < 0 Then Reason = "Unknown action " & Header.action
        If Reason IsNot Nothing Then
            Status = HttpStatusCode.BadRequest
            Return New Response(INVALIDREQUEST, "Invalid request", "The request was not processed", Reason)
        End If

        If Header.action = PEGETCGL Then
            Return New PECompetitionGroups With {.competitionGroupList = Data.groups.ConvertAll(Function(G) G.group)}
        ElseIf Header.action = PEGETCL Then
            Dim Req As PEgetCompetitionList = JSON.ToObject(Of PEgetCompetitionList)(Body)
            Dim Group As HeldGroup = Data.groups.Find(Function(G) G.group.competitionGroupOID = Req.competitionGroupOID)
            If Req.competitionGroupOID = 0 OrElse Req.competitionGroupOID = -1 Then Group = Data.groups(0)
            If Group Is Nothing Then Return NotFound("competition group", Req.competitionGroupOID)
            Return New PECompetitions With {.competitionList = Group.competitions.
                Where(Function(C) Req.includeInactive OrElse C.competition.competitionActive).Select(Function(C) C.competition).ToList()}
        End If

        ' The other actions name a competition
        Dim OID As Integer = JSON.ToObject(Of PEgetEntryList)(Body).competitionOID
        Dim Comp As HeldCompetition = Data.groups.SelectMany(Function(G) G.competitions).FirstOrDefault(Function(C) C.competition.competitionOID = OID)
        If Comp Is Nothing Then Return NotFound("competition", OID)
        Select Case Header.action
            Case PEGETEL
                Return New PEEntries With {.entryList = Comp.entries}
            Case PEUPRESULTS
                Dim Reply As New PEUploadResponse
                For Each Element As PEUploadEntryElement In JSON.ToObject(Of PEuploadResults)(Body).entryList
                    Dim Entry As PEEntry = Comp.entries.Find(Function(E) E.entryOID = Element.entryOID)
                    If Entry Is Nothing Then
                        Reply.entriesNotProcessed += 1
                    Else
                        Reply.entriesProcessed += 1
                        ApplyResults(Entry, Element)
                    End If
                Next
                Return Reply
            Case PEUPDTCOMPSTATUS
                Dim NewStatus As CompStatus = JSON.ToObject(Of PEupdateCompStatus)(Body).competitionStatus
                Comp.competition.competitionStatusDesc = PhotoEntry.CompStatusText(NewStatus)
                Comp.competition.competitionStatus = NewStatus
                Return New PEUpdateCompStatusResponse
            Case Else
                Dim Req As PEupdateCompAPI = JSON.ToObject(Of PEupdateCompAPI)(Body)
                Comp.competition.competitionAPI1 = Req.competitionAPI1
                Comp.competition.competitionAPI2 = Req.competitionAPI2
                Return New PEUpdateCompAPIResponse
        End Select
    End Function

    Private Shared Function NotFound(ByVal What As String, ByVal OID As Integer) As Response
        Return New Response(UNKNOWNOID, "Unknown " & What, String.Format("There is no {0} {1} for this user", What, OID), Nothing)
    End Function

    ''' <summary>
    ''' Sets the scores, grades and awards that the element sets on the entry and on its images
    ''' </summary>
    Private Shared Sub ApplyResults(ByVal Entry As PEEntry, ByVal Element As PEUploadEntryElement)
        If Element.entryScore.HasValue Then Entry.entryScore = Element.entryScore.Value
        If Element.entryGrade.HasValue Then
            Entry.entryGrade = Element.entryGrade.Value
            Entry.entryGradeDesc = Entry.entryGrade.ToString()
        End If
        If Not String.IsNullOrEmpty(Element.entryAward) Then Entry.entryAward = Element.entryAward
        If Element.imageList Is Nothing Then Return
        For Each ImageElement As PEUploadImageElement In Element.imageList
            Dim Image As PEEntryImage = Entry.entryImageList.Find(Function(I) I.imageOID = ImageElement.imageOID)
            If Image Is Nothing Then Continue For
            If ImageElement.imageScore.HasValue Then Image.imageScore = ImageElement.imageScore.Value
            If ImageElement.imageGrade.HasValue Then
                Image.imageGrade = ImageElement.imageGrade.Value
                Image.imageGradeDesc = Image.imageGrade.ToString()
            End If
            If Not String.IsNullOrEmpty(ImageElement.imageAward) Then Image.imageAward = ImageElement.imageAward
        Next
    End Sub

End Class

Module Program
    Sub Main(ByVal Args As String())
        Dim DataFile As String = If(Args.Length > 0, Args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-data.json"))
        Dim Prefix As String = If(Args.Length > 1, Args(1), "http://127.0.0.1:8750/compent/ws/")
        Dim Service As New PhotoEntryService(Prefix, DataFile)
        Console.WriteLine("PhotoEntry service stand-in listening on " & Prefix)
        Service.Serve()
    End Sub
End Module

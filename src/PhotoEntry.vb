Imports fastJSON

' --------------------------------------------------------------------------------------------------------------------------------
' DOCUMENTATION OF PhotoEntry API
'
' The API uses JSON through as a Post request to a single URL which indicates version 3 of the API. Connection is via HTTPS only.
'
'      URL - compent.photoentry.uk/compent/ws/
'
' Note that the terms 'process' and 'hungarian' as used in the descriptions of the API are taken to mean the same thing in this API.
'
' All requests return a JSON response with a common format of elements at the 
' start of a response - the resultCode that states whether the request was successful or resulted in an error. The resultCode can
' (often) be quoted in any interaction with the the API team for diagnostic purposes
'
'
' Resultcode 0 indicates the response is successful.
'
' If the part of the request (i.e. everything up to the start of the content) was considered to be invalid an extra element reason 
' will be prsent which shows one or more reasons why the request was not processed.
'
' Each request contains an indicator that describes the API request that is being made. The part of the request will determine what 
' parameters are required and/or can be present in the content of the response. Note that the format of the response data may evolve 
' to ensure that the API provides the required functionality.  
'
' Currently there is only one API version, so a new version number may imply significant changes in the API. Note that the version field in 
' the request should always be a whole integer, for this version it should be set to "3". The current version does not check the version
' number but the requests are based in format on the published data for this extension to the API.
'
' --------------------------------------------------------------------------------------------------------------------------------
' Change notes
'
' Version 3 of the API has been augmented to handle two new requests to handle the comp status and the API keys of
' a photo comp. 
'
' 1) Competition status: Set indicates the state of comp - future, open for entries, entry closed, results finalised.
' Most PEComps should be set only one this state when created. After the form is printed by the PEComp app the status
' changed to open. If the photocomp is online, PE.sys will change the state when the closing date is reach to closed.
' When the photo comp is imported into standard photocomp, the state will again be set to closed. When the results are
' uploaded to PE.sys, the systme will update the comp state as finnalised (the comp will be automatically set to this
' state without user ineteraction of the last part of the manual autfinalisation).
' This information is used by PEComp app that change interaction of the PEComp with the online system and state to the
' online entrant the state of the photo comp and the dates that are valid for entry. Th information is also used by
' the systme to handle the closing date and the autfinalisation proceedure.
' If required action: Notify the users that this feature is in use.
'
' 2) API Keys: If the photo comp groups group photo comps with both the same comp name and comp class then it possible to 
' use this to differentiate. Otherwise the competition approved name is required to match the name you use.
' If required action: Notify the users that by adding the same value to both API keys the group qualifier disappears.
' The API keys can be given different values and currently have no interpretation by the system but will be shown to the 
' entrant as part of the competitions as additional information.
'
' --------------------------------------------------------------------------------------------------------------------------------
' The request object in JSON are given below - note

' GET COMPETITION GROUP LIST

' --------------------------------------------------------------------------------------------------------------------------------


Partial Public Class PhotoEntry

    ''' <summary>
    ''' Returns a list of competition groups of the user
    ''' </summary>
    ''' <param name="GroupsList">A list of competition groups of the user</param>
    ''' <returns>The Response object from the site, the standard resultCodes normally appply
    ''' and in some cases the reason</returns>
    Public Function CompetitionGroupsList(ByRef GroupsList As List(Of PECompetitionGroup)) As Response
        Dim Res As Response = Nothing
        Dim Req As New PEgetCompetitionGroup
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        If Res Is Nothing Then
            GroupsList = JSON.ToObject(Of PECompetitionGroups)(JSONReply).competitionGroupList
        Else
            GroupsList = Nothing
        End If
        Return Res
    End Function

    ' --------------------------------------------------------------------------------------------------------------------------------

    ' GET COMPETITION LIST
    ''' <summary>
    ''' Returns a list of competitions of the user, the class finds competitions in the specifed group, it can include or
    ''' return only active comps
    ''' </summary>
    ''' <param name="CompsList">The lsit of competitions for the user in the specified group (and maybe active only)</param>
    ''' <param name="GroupOID">The OID of the group to search for</param>
    ''' <param name="IncludeInactive">True to include those marked by the PE user as inactive, default is only to return active comps</param>
    ''' <returns>The Response object from the site, Nothing if successful</returns>
    Public Function CompetitionsList(ByRef CompsList As List(Of PECompetition), ByVal GroupOID As Integer, Optional ByVal IncludeInactive As Boolean = False) As Response
        Dim Res As Response = Nothing
        Dim Req As New PEgetCompetitionList
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Req.competitionGroupOID = GroupOID
        Req.includeInactive = IncludeInactive
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        If Res Is Nothing Then
            CompsList = JSON.ToObject(Of PECompetitions)(JSONReply).competitionList
        Else
            CompsList = Nothing
        End If
        Return Res
    End Function


    ' --------------------------------------------------------------------------------------------------------------------------------
    ' GET ENTRY LIST
    ' --------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a list of entries with author author, upload image state and images in the comp.
    ''' </summary>
    ''' <param name="EntryList">The list of entries in the competition</param>
    ''' <param name="CompOID">The OID of the competiton required</param>
    ''' <returns>The Response object from the site, Nothing if successful</returns>
    ''' <remarks>The Response object from the site contains an array named 
    ''' entryList and contains an array of entries for the competion the user has access 
    ''' to see.</remarks>
    Public Function EntriesList(ByRef EntryList As List(Of PEEntry),
                                   ByVal CompOID As Integer) As Response
        Dim Res As Response = Nothing
        Dim Req As New PEgetEntryList
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Req.competitionOID = CompOID
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        If Res Is Nothing Then
            EntryList = JSON.ToObject(Of PEEntries)(JSONReply).entryList
        Else
            EntryList = Nothing
        End If
        Return Res
    End Function


    ' --------------------------------------------------------------------------------------------------------------------------------
    ' UPLOAD RESULTS
    ' --------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Upload a list of scores for a competition
    ''' </summary>
    ''' <param name="CompOID">The Competition OID being uploaded (must match all images in the list)</param>
    ''' <param name="EntryList">The list of entries with scores/grades on entry and image level to upload
    ''' Order is irrelevent but all the entry/image in the list MUST be valid and from the classlist in the comp and all images 
    ''' MUST be for the same comp</param>
    ''' <param name="ULResponse">(OUT) The upload response repoting how many entries have been processed. JSON format follows:
    '''     { 
    '''       “resultCode”:0,    
    '''       “entriesProcessed”:1234,
    '''       “entriesNotProcessed”:123,
    '''     }
    ''' </param>
    ''' <returns>The Response object from the site, the standard resultCodes normally appply</returns>
    Public Function UploadResults(ByVal CompOID As Integer,
                                  ByVal EntryList As List(Of PEUploadEntryElement),
                                  ByRef ULResponse As PEUploadResponse) As Response
        Dim Req As New PEuploadResults
        Dim Res As Response = Nothing
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Req.competitionOID = CompOID
        Req.lenient = True
        Req.entryList = EntryList
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        If Res Is Nothing Then
            ULResponse = JSON.ToObject(Of PEUploadResponse)(JSONReply)
        Else
            ULResponse = Nothing
        End If
        Return Res
    End Function

    ' --------------------------------------------------------------------------------------------------------------------------------
    ' UPDATE A COMPETITON STATUS
    ' --------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Update the status of a Competition from the user
    ''' </summary>
    ''' <param name="CompOID">The Competition OID being updated</param>
    ''' <param name="NewStatus">The new status of the comp from the user</param>
    ''' <returns>The Response object from the site, the standard resultCodes normally appply
    ''' and in some cases the reason</returns>
    ''' <remarks>This action should be made when: the comp is created to set it to Future:  after the comp form is printed the status can 
    ''' be changed to Closed (if the auto download is wanted) or Open if not automatic download is required; after import from the online 
    ''' systen the status should be changed to Closed; after AutFinalisation the status should be set to Judged.</remarks>
    Public Function UpdateCompStatus(ByVal CompOID As Integer, ByVal NewStatus As CompStatus) As Response
        Dim Req As New PEupdateCompStatus
        Dim Res As Response = Nothing
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Req.competitionOID = CompOID
        Req.competitionStatus = NewStatus
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        Return Res
    End Function

    ' --------------------------------------------------------------------------------------------------------------------------------
    ' UPDATE A COMPETITON API
    ' --------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Update the apiKeys of a Competition from the user, one or two, both may be set to Nothing to clear.
    ''' </summary>
    ''' <param name="CompOID">The Competition OID being updated</param>
    ''' <param name="API1">The new value of the first API key of the comp</param>
    ''' <param name="API2">The new value of the second API key of the comp</param>
    ''' <returns>The Response object from the site, the standard resultCodes normally appply
    ''' and in some cases the reason</returns>
    ''' <remarks>This action should only be triggered from PEEdit when the distinctionid functionality is in use as there is not
    ''' UI element currently available unless they are a administrator. The group typoe (based on the same value for both distinctionids 
    ''' can be set by a comps sec when creating the comps but thy cannot be updated by either tools. For the current call adminsitator functionatity 
    ''' will not be added.</remarks>
    Public Function UpdateCompAPI(ByVal CompOID As Integer, Optional ByVal API1 As String = Nothing, Optional ByVal API2 As String = Nothing) As Response
        Dim Req As New PEupdateCompAPI
        Dim Res As Response = Nothing
        Req.apiKey = MyApiKey
        Req.clientSoftwareVersion = MyClientVersion
        Req.userID = UserName
        Req.password = Password
        Req.competitionOID = CompOID
        Req.competitionAPI1 = API1
        Req.competitionAPI2 = API2
        Dim JSONReply As String = Nothing
        APIAction(Req, JSONReply, Res)
        Return Res
    End Function


End Class

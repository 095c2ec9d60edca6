Imports System.IO
Imports System.Net
Imports System.Text
Imports fastJSON

  ''' <summary>
  ''' The main class of the PhotoEntry API library, allows the user of the LIbrary to call requests to and process replies from the relevent
  ''' data on PhotoEntry sites in JSON. This is done by means of secure HTTP POST requests
  ''' </summary>
  ''' <remarks>All the data is passed back to the caller as CLR object of a type relevent to the
  ''' specific API response request</remarks>
<CLSCompliant(True)>
Partial Public Class PhotoEntry
  Private Const PELibVersion As String = "3.2.10"

  Public Const PEVERSION As Integer = 3
  Public Const PEGETCGL As String = "getCompetitionGroupList"
  Public Const PEGETCL As String = "getCompetitionList"
  Public Const PEGETEL As String = "getEntryList"
  Public Const PEUPRESULTS As String = "uploadResults"
  Public Const PEUPDTCOMPSTATUS As String = "updateCompetitionStatus"
  Public Const PEUPDTCOMPAPI As String = "updateCompetitionAPI"
  Public Const PEURL As String = "https://compent.photoentry.uk/compent/ws/"
  Public Const PEURLONLY As String = "compent.photoentry.uk"

  Private RESULTCODERQFAIL As Integer = 20
  Private MyApiKey As String = Nothing
  Private MyClientVersion(2) As Integer

  Public Shared CompStatusText() As String = {"Future", "Open", "Closed", "Judged"}

  Public Property UserName As String

  Public Property Password As String

  ''' <summary>
  ''' The address that requests are posted to, PEURL unless it is set
  ''' </summary>
  Public Property ServiceURL As String = PEURL

  ''' <summary>
  ''' The version of this library
  ''' </summary>
  Public Shared ReadOnly Property GetLibVersion As String
    Get
      Return PELibVersion
    End Get
  End Property

  ''' <summary>
  ''' Create the API object for a user
  ''' </summary>
  ''' <param name="APIKey">The API key, ignored if it is not 16 characters long</param>
  ''' <param name="ClientVersion">The version of the client software in V.M.R format</param>
  ''' <param name="User">The user name</param>
  ''' <param name="Pwd">The password</param>
  Public Sub New(ByVal APIKey As String, ByVal ClientVersion As String, ByVal User As String, ByVal Pwd As String)
    MyApiKey = APIKey.Trim()
    If MyApiKey.Length <> 16 Then
      MyApiKey = Nothing
    End If
    MyClientVersion = VersionFromString(ClientVersion)
    UserName = User
    Password = Pwd
    SetSecurityProtocols(SecurityProtocolType.Tls12)
  End Sub

  ''' <summary>
  ''' Removes the old SSL/TLS protocols from the allowed set and uses the new protocol if none remain
  ''' </summary>
  Public Shared Sub SetSecurityProtocols(Optional ByVal NewProtocol As SecurityProtocolType = SecurityProtocolType.Tls12)
    NewProtocol = NewProtocol And Not (SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11)
    If NewProtocol = 0 Then
      NewProtocol = SecurityProtocolType.Tls12
    End If
    Dim Current As SecurityProtocolType = ServicePointManager.SecurityProtocol
    Current = Current And Not (SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11)
    If Current = 0 Then
      Current = NewProtocol
    End If
    ServicePointManager.SecurityProtocol = Current
  End Sub

  ''' <summary>
  ''' Make a string key from a PEMaximumEntries object in the format COMPNAME (CLASSNAME)
  ''' </summary>
  Public Shared Function MakePEKey(ByVal PEME As PEMaximumEntries) As String
    If PEME Is Nothing Then
      Return "Unknown (???)"
    Else
      Return String.Format("{0} ({1})", PEME.DC.CompName, PEME.className)
    End If
  End Function

  ''' <summary>
  ''' Make a string key from a competition and class name in the format COMPNAME (CLASSNAME)
  ''' </summary>
  Public Shared Function MakePEKey(ByVal CompName As String, ByVal ClassName As String) As String
    If String.IsNullOrEmpty(CompName) OrElse String.IsNullOrEmpty(ClassName) Then
      Return "Unknown (???)"
    Else
      Return String.Format("{0} ({1})", CompName, ClassName)
    End If
  End Function

  ''' <summary>
  ''' Make a string key from the class name only
  ''' </summary>
  Public Shared Function MakePEKey2(ByVal PEME As PEMaximumEntries) As String
    If PEME Is Nothing Then
      Return "Unknown (???)"
    Else
      Return PEME.className
    End If
  End Function

  ''' <summary>
  ''' Posts a request to the API and returns the reply
  ''' </summary>
  ''' <param name="Req">The request object, converted to JSON</param>
  ''' <param name="JSONReply">(OUT) The JSON of the reply</param>
  ''' <param name="Res">(OUT) Nothing if successful, else the failed response</param>
  ''' <param name="JP">The JSON parameters, default parameters if Nothing</param>
  Private Sub APIAction(ByVal Req As Object, ByRef JSONReply As String, ByRef Res As Response, Optional ByVal JP As JSONParameters = Nothing)
    Try
      If JP Is Nothing Then
        JP = JSONFunctions.JSONDefaultParams()
      End If
      Dim ReqJSON As String = JSON.ToJSON(Req, JP)
      Dim WReq As WebRequest = WebRequest.Create(ServiceURL)
      Dim DataStream As Stream = Nothing
      WReq.Method = "POST"
      Dim Status As String
      Dim WResp As WebResponse
      Dim ByteArray As Byte() = Encoding.UTF8.GetBytes(ReqJSON)
      WReq.ContentType = "application/json"
      WReq.ContentLength = ByteArray.Length
      DataStream = WReq.GetRequestStream()
      DataStream.Write(ByteArray, 0, ByteArray.Length)
      DataStream.Close()
      Status = Nothing
      WResp = WReq.GetResponse()
      If WResp IsNot Nothing Then
        Status = CType(WResp, HttpWebResponse).StatusDescription
      End If
      If Status IsNot Nothing AndAlso Status = "OK" Then
        With WResp
          DataStream = .GetResponseStream()
          Dim Reader As New StreamReader(DataStream)
          JSONReply = Reader.ReadToEnd()
          Res = ToResult(JSON.ToObject(Of Response)(JSONReply))
          Reader.Close()
          DataStream.Close()
          .Close()
        End With
      Else
        If Status Is Nothing Then
          Status = "Network connection problem"
        End If
        Res = New Response(RESULTCODERQFAIL, Status, Status, "")
        JSONReply = ""
      End If
    Catch ex As WebException
      Dim Code As Integer = 0
      Dim ErrResp As WebResponse = ex.Response
      If ErrResp IsNot Nothing Then
        Code = CType(ErrResp, HttpWebResponse).StatusCode
      End If
      JSONReply = ""
      If Code = HttpStatusCode.BadRequest Then
        Dim ErrStream As Stream = ErrResp.GetResponseStream()
        Dim ErrReader As New StreamReader(ErrStream)
        JSONReply = ErrReader.ReadToEnd()
        ErrReader.Close()
        Try
          Res = ToResult(JSON.ToObject(Of Response)(JSONReply))
        Catch
          Dim Desc As String = CType(ErrResp, HttpWebResponse).StatusDescription
          Res = New Response(Code, Desc, Desc, "")
        End Try
      ElseIf ErrResp Is Nothing Then
        Res = New Response(RESULTCODERQFAIL, "Network connection problem", "Network connection problem", "")
      Else
        Dim Desc As String = CType(ErrResp, HttpWebResponse).StatusDescription
        Res = New Response(Code, Desc, Desc, "")
      End If
      If ErrResp IsNot Nothing Then
        ErrResp.Close()
      End If
    Catch ex As Exception
      Res = New Response(RESULTCODERQFAIL, ex.Message, ex.Message, "")
      JSONReply = ""
    End Try
  End Sub

  ''' <summary>
  ''' Returns Nothing if the result is successful, else the result
  ''' </summary>
  Private Function ToResult(ByVal Result As Response) As Response
    If Result.resultCode = 0 Then
      Return Nothing
    Else
      Return Result
    End If
  End Function

  ''' <summary>
  ''' Converts a V.M.R version string into a three element array, 999.0.0 if there is no version
  ''' </summary>
  Private Function VersionFromString(ByVal clientVersion As String) As Integer()
    If String.IsNullOrWhiteSpace(clientVersion) Then
      Return New Integer() {999, 0, 0}
    Else
      Dim Ver(2) As Integer
      Dim Parts() As String = clientVersion.Split("."c)
      For I As Integer = 0 To 2
        If I > Parts.GetUpperBound(0) OrElse Not IsNumeric(Parts(I)) Then
          Ver(I) = 0
        Else
          Ver(I) = Convert.ToInt16(Parts(I))
        End If
      Next
      Return Ver
    End If
  End Function

  ' --------------------------------------------------------------------------------------------------------------------------------
  ' THE RESPONSE OBJECT - this is the standard Response envelope
  ' --------------------------------------------------------------------------------------------------------------------------------

  ''' <summary>
  ''' Every response at teh start includes a standard set of three elements the result code, description and the explanation which
  ''' which are returned from every API reply. These are extended by an additional element reason in and only in the case of an invalid call.
  ''' This explains what item(s) in the call is/are invalid.
  ''' </summary>
  Public Class Response
    ''' <summary>
    ''' A numeric code (0 = everything OK)
    ''' </summary>
    Public resultCode As Integer

    ''' <summary>
    ''' A short description. This should correspond to the resultCode
    ''' </summary>
    Public resultDescription As String

    ''' <summary>
    ''' Additional information which may be displayed to the end user.
    ''' </summary>
    Public resultExplanation As String

    ''' <summary>
    ''' The reason for an invalid (non-zero resultCode) response
    ''' </summary>
    Public reason As String

    Public Sub New(ByVal C As Integer, ByVal D As String, ByVal E As String, ByVal R As String)
      resultCode = C
      resultDescription = D
      resultExplanation = E
      reason = R
    End Sub

    Public Sub New()

    End Sub

  End Class

#Region "REQUESTSTEMPLATES"

  ' --------------------------------------------------------------------------------------------------------------------------------

  ' REQUEST ELEMENT

  ''' <summary>
  ''' The format of the JSON for a PhotoEntry.uk request
  ''' </summary>
  ''' <remarks>The version is the whole number of the API version (PEVERSION)</remarks>
  Public Class PEgetCompetitionGroup
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEGETCGL
    Public nullIntAsMinusOne As Boolean = False 'what it says
  End Class

  ''' <summary>
  ''' The response to the request to get the user's competition groups
  ''' </summary>
  Public Class PECompetitionGroups
    Public resultCode As Integer
    Public competitionGroupList As List(Of PECompetitionGroup)
  End Class


  ''' <summary>
  ''' A list of groups that the user has
  ''' </summary>
  Public Class PECompetitionGroup
    Public competitionGroupOID As Integer
    Public competitionGroupName As String
    Public competitionGroupActive As Boolean
    Public competitionGroupSortOrder As Integer
    Public competitionGroupMaxEntries As Integer
    Public competitionGroupSameDateMaxEntries As Integer
  End Class

  ' --------------------------------------------------------------------------------------------------------------------------------

  ' GET COMPETITION LIST

  ''' <summary>
  ''' The format of the JSON for a PhotoEntry.uk request
  ''' </summary>
  ''' <remarks>The action PEGETCL also can specify a competition groupOID either the specific one referred to in thsi call or null (not zero)
  ''' Thus the groupOID of the comp that is requested can either be null, zero, minus one or the groupOID in the competiion group list object
  ''' The value zero and minus one mean the same thing - the default competition group for the user</remarks>
  Public Class PEgetCompetitionList
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEGETCL
    Public nullIntAsMinusOne As Boolean = False 'what it says
    Public includeInactive As Boolean = False 'if true include closed and non active comps with mark2delete set to false and comps with entries
    Public competitionGroupOID As Integer 'which group this list applies to - only set if the default for the user is NOT required
  End Class

  ''' <summary>
  ''' What comes back as a result of an COMPETITION_LIST request
  ''' </summary>
  Public Class PECompetitions
    Public resultCode As Integer
    Public competitionList As List(Of PECompetition)
  End Class

  ''' <summary>
  '''  Comeptiton properties
  ''' </summary>
  Public Class PECompetition
    Public competitionOID As Integer
    Public competitionName As String 'Name of comp
    Public categoryName As String 'Category of comp
    Public competitionActive As Boolean

    Public competitionResizeType As ResizeType
    Public competitionResizeTypeDesc As String
    Public competitionMaximumWidth As Integer
    Public competitionMaximumHeight As Integer
    Public competitionUsesGrades As Boolean
    Public competitionImagesPerEntryMin As Integer 'minimum number of images per entry
    Public competitionImagesPerEntryMax As Integer 'maximum number of images per entry
    Public competitionStatus As CompStatus 'the status - can be changed by user
    Public competitionStatusDesc As String
    Public competitionCloseDateEpoch As Integer '  "What date (epoch seconds) does this competition close. Only images uploaded before this time will be accepted.",
    Public competitionCloseDate As String '"Date as yyyy mmm dd"
    Public competitionMinimumEntries As Integer 'minimum number of entries from an author
    Public competitionScoresMin As Integer
    Public competitionScoresMax As Integer
    Public competitionHalfScores As Boolean 'scoces are in ,0.5 units and can have half scores
    Public competitionAuthorRequired As Boolean 'is author required when entering this competition
    Public competitionEnableAwards As Boolean
    Public competitionColourProfile As String
    Public competitionPresentationSeq As Boolean 'is the order of the presentation specified
    Public competitionComment As String 'any comment entered via the PEEDIT when creating the comp

    ' --------------------------------------------------------------------------------------------------------------------------------
    ' The Maximum Entries hash map object, important tags
    '
    ' Location of class, defined as the OID of the class and the name
    ' maximum limit (number of entries allowed), if max limit is 0 then there are no entries allowed
    '
    ' --------------------------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' An array maximumEntries of hash maps. Each map uses three tags
    ''' </summary>
    Public competitionMaximumEntries As PEMaximumEntries() 'list of all classes

    Public competitionJudges As List(Of PEJudge)
    Public competitionAPI1 As String
    Public competitionAPI2 As String
  End Class


  ''' <summary>
  ''' The class that contains a DC Mapping - contains enough information to map a local comp/class pair to an online comp class identifier
  ''' It is held by each PEMaximumEntries object.
  ''' </summary>
  ''' <remarks>
  ''' The value of DCRules is a text string made up of a comma delimited string of multiple short and/or longnames with the long names being 
  ''' preceded by an exclamation mark (!)
  ''' </remarks>
  Public Class DCData

    ''' <summary>
    ''' This is the key to the dictionary that indicates that OID of the competion this mapping belongs to
    ''' </summary>
    ''' <remarks>It was added, effectively deprecating the Name key field</remarks>
    Public CompOID As Integer

    ''' <summary>
    ''' The name of the competition, this is kept for user assist 
    ''' </summary>
    Public CompName As String = ""

    ''' <summary>
    ''' An alternative to mapping, this marks a classnames to be ignored (with no appearnace in the mapping table for comp 
    ''' This is used as set by setting the DCRules string, thus it has no allowances for different load settings, ignore applies to
    ''' any load conditions.
    ''' </summary>
    ''' <remarks>Compare with one of the possible settings of DCRules</remarks>
    Public Ignore As Boolean = False

    ''' <summary>
    ''' String entered into DC Rules field for the class to map a Major class to one or more online comp/class entries
    ''' This is used to map an MCMS class to one or more online PE comp/class
    ''' </summary>
    ''' <remarks>
    ''' This can be one of three situations, in declining order of priority. If the string starts with an exclamation mark (!) the string is the online CompClass name to 
    ''' the mapped to. If it starts with a Backslash (\) the PEKey (MakePEKey) data for the class to link to which is itself preceded by an exclamation mark. It can also
    ''' be set to MAPTOIGNORE which means that the class is mapped to nothing - effectively this is the same thing as setting the IGNORE field to true. If both are set 
    ''' then IGNORE takes precedence. Finally if there is no string beginning with an exclamation mark then it is assumed to be a shortname and looked up in the DC table for that 
    ''' comp, if found the MappedClass field for that record is used
    ''' </remarks>
    Public DCRules As String = ""

    ''' <summary>
    ''' The validation state of the mapping
    ''' </summary>
    Public MappingState As MappingStates = MappingStates.None

    ''' <summary>
    ''' This shows what state the load is in (if an any) and if it has an upload to PhotoEntry.uk and a download back
    ''' </summary>
    ''' <remarks>Results from earlier versions of the MaximumEntries object may return null, if so then it
    ''' converts to LoadStates.None</remarks>
    Public LoadStatus As LoadStates = LoadStates.None

    ''' <summary>
    ''' True if the results have been successfully uploaded to the PE server when the comp was AutFinalized
    ''' Thus no further updates to the results on the client are allowed
    ''' </summary>
    Public ResultsUploaded As Boolean = False

    ''' <summary>
    ''' Where the results were uploaded to 
    ''' </summary>
    Public UploadHost As String = Nothing

    ''' <summary>
    ''' True if the results were downloaded into the standard mangement system
    ''' </summary>
    Public ResultsDownloaded As Boolean = False

    ''' <summary>
    ''' Where the results were downoaded from
    ''' </summary>
    Public DownloadHost As String = Nothing

    ''' <summary>
    ''' If true try and combine results for a class (e.g. IAP and IAV). This is set on
    ''' file import from spreadsheet
    ''' </summary>
    ''' <remarks>Note that the option setting for this was only added later in 
    ''' Ver alpha 3, thus the option setting should not be used but the value in the 
    ''' options set by <see cref="fastJSON.JSON.ToObject(Of PeOptions)">JSON.ToObject(Of PeOptions)</see>
    ''' </remarks>
    Public CombineClasses As Boolean = False

    ''' <summary>
    ''' If true try and combine append the short group name to the end of the author name (if unique when added). This is a default
    ''' setting made (from JSON.ToObject(Of PeOptions)(JSON)) when a new comp is selected and is chageable on the comp results tab
    ''' </summary>
    ''' <remarks>Note that the option setting for this was only added later in 
    ''' Ver alpha 3, thus the option setting should not be used (as it may not exist in the record
    ''' made by  <see cref="fastJSON.JSON.ToObject(Of PeOptions)">JSON.ToObject(Of PeOptions)</see>;
    ''' the value of the same property in the currently selected DC record with the same CompOID should be used.
    ''' </remarks>
    Public AppendClassToAuthor As Boolean = False


    Public Sub New()
      'nothing to do in this case
    End Sub

  End Class


  ' --------------------------------------------------------------------------------------------------------------------------------

  ' GET ENTRY LIST

  ' --------------------------------------------------------------------------------------------------------------------------------

  ''' <summary>
  ''' The format of the JSON for a PhotoEntry.uk request
  ''' </summary>
  Public Class PEgetEntryList
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEGETEL
    Public nullIntAsMinusOne As Boolean = False 'what it says
    Public competitionOID As Integer 'OID of competition to get the entries list from
  End Class

  ''' <summary>
  ''' What comes back as a result of an ENTRIES_LIST request
  ''' </summary>
  Public Class PEEntries
    Public resultCode As Integer
    Public entryList As List(Of PEEntry)
  End Class

  ''' <summary>
  '''  Comeptiton properties
  ''' </summary>
  ''' <remarks>NOTE THAT NOT ALL VALUES will be returned ALL THE TIME - especially the userDistinctions, entryAward, entryTitle (not used by any PE fucntion and userMembership. MembershipNumber?)</remarks>
  Public Class PEEntry
    Public entryOID As Integer
    Public userOID As Integer 'author info
    Public userFirstName As String
    Public userLastName As String
    Public userDistinctions As String 'MIBPF etc
    Public userMembership As String 'membership number (or email)
    Public classOID As Integer 'competition class, use to map to clube name
    Public classname As String
    Public entryTitle As String
    Public entryScore As Integer = -1 'entry level score default is do not change
    Public entryGrade As Grades = Grades.None 'default - do not change
    Public entryGradeDesc As String = ""
    Public entryAuthor As String 'pre-formated author
    Public entryAward As String 'not currently used (may be in the future)
    Public entryReference As String 'Club ref or print no
    Public entryPresentationSeq As Integer = -1 'normally not set, uploadable and used on the comp reesults TABPAGE

    Public entryWarningList As List(Of String) 'list of warnings extra comps
    Public entryImageList As List(Of PEEntryImage)
  End Class

  ''' <summary>
  ''' A holder for the image information
  ''' </summary>
  Public Class PEEntryImage

    Public imageOID As Integer 'final image number - use as name 
    Public imageNumber As Integer
    Public imageWidth As Integer
    Public imageHeight As Integer
    Public imageSize As Integer
    Public imageOrigWidth As Integer
    Public imageOrigHeight As Integer 'actual file and internal size
    Public imageOrigSize As Integer 'actual file and internal size
    Public imageColourProfile As String
    Public imageAward As String 'at present not used, may be in the future
    Public imageReference As String 'A Print reference number - can be user option
    Public imageTitle As String 'not reqd so not used
    Public imageScore As Integer = -1 'may be downloaded, default is do not change
    Public imageGrade As Grades = Grades.None 'default - do not change
    Public imageGradeDesc As String 'given with the grade return if grade is used
    Public imageURL As String 'orig size only
    Public imageThumbURL As String 'as "small" from the service
    Public imageOrigURL As String 'original size if available (e.g. in EA)
    Public imageWarningList As List(Of String) 'list of warnings such as too small, too big etc

  End Class


  ' --------------------------------------------------------------------------------------------------------------------------------

  ' UPLOAD RESULTS

  ''' <summary>
  ''' THe UPLOAD RESULT request. Score/Award if uniform needs to be replicated to every image for the JSON version
  ''' </summary>
  Public Class PEuploadResults
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEUPRESULTS 'to update results
    Public competitionOID As Integer 'OID of competition
    Public lenient As Boolean 'match by imagenumber in case of dups
    'a list of entries into the competition that are to be updated
    Public entryList As List(Of PEUploadEntryElement) = Nothing
  End Class

  ''' <summary>
  ''' A list of entries and for each entry a list of images
  ''' </summary>
  ''' <remarks>NOTE that score, grade and award are list at both the entry and image level as some use one and some 
  ''' the other - this structure allows for both and PEComp may /will implement both on on form to allow for different functionality</remarks>
  Public Class PEUploadEntryElement
    Public entryOID As Integer 'points to the actual entry
    Public entryScore As System.Nullable(Of Integer) = Nothing  'can alter score of all images
    Public entryGrade As System.Nullable(Of Grades) = Nothing 'can  alter score of all images
    Public entryAward As String = "" 'can alter award of all images; will be useed in PhotoEntry but not in PEComp at present
    'a list of images in this entry to be updated if uniform (both score and grade values)
    Public imageList As List(Of PEUploadImageElement) = Nothing
  End Class

  ''' <summary>
  ''' A list of image level results 
  ''' </summary>
  ''' <remarks>NOTE at present entry level award is not used by PEComp but can be by PhotoEntry</remarks>
  Public Class PEUploadImageElement
    Public imageOID As Integer
    Public imageScore As System.Nullable(Of Integer) = Nothing
    Public imageGrade As System.Nullable(Of Grades) = Nothing
    Public imageAward As String = ""
  End Class

  ''' <summary>
  ''' That is reply to the results(!)
  ''' </summary>
  Public Class PEUploadResponse
    Public resultCode As Integer
    Public entriesProcessed As Integer
    Public entriesNotProcessed As Integer
  End Class


#End Region


#Region "REQUESTCODE"

  ' --------------------------------------------------------------------------------------------------------------------------------

  ' UPDATE COMP STATUS

  ''' <summary>
  ''' The request to update the status of a competition
  ''' </summary>
  Public Class PEupdateCompStatus
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEUPDTCOMPSTATUS
    Public competitionOID As Integer
    Public competitionStatus As CompStatus
  End Class

  ''' <summary>
  ''' The responce object
  ''' </summary>
  Public Class PEUpdateCompStatusResponse
    Public resultCode As Integer
  End Class


  Public Class PEupdateCompAPI
    Public version As Integer = PEVERSION
    Public apiKey As String = "" 'apiKey
    Public clientSoftwareVersion(2) As Integer
    Public userID As String = "" 'PUser.UserName
    Public password As String = "" 'Password
    Public action As String = PEUPDTCOMPAPI
    Public competitionOID As Integer
    Public competitionAPI1 As String
    Public competitionAPI2 As String
  End Class

  Public Class PEUpdateCompAPIResponse
    Public resultCode As Integer
  End Class

#End Region

  ' --------------------------------------------------------------------------------------------------------------------------------

  ' OTHER DATA


#Region "ODATA"

  ' --------------------------------------------------------------------------------------------------------------------------------

  ''' <summary>
  ''' Option codes for resizing current images. PhotoEntry limited versions RejectWrongSize only.
  ''' </summary>
  Public Enum ResizeType
    ResizeDown = 0 'can only resize (down) if required
    AcceptIfExactMatch = 1 'can only be accepted if they match else it is rejected
    AcceptAsIs = 2 'allow any size at all to be uploaded
    RejectWrongSize = 3 'work as ACCEPTIFEXACTMATCH but accept if the wrong dimension but right size in the other
  End Enum

  ''' <summary>
  ''' The current status of the Competition (can be updated from the API to match )
  ''' </summary>
  Public Enum CompStatus
    Future = 0 'comp is notfinalised so cannot be downloaded
    Open = 1 'comp is open for entries
    Closed = 2 'comp is closed to entries and no updates from the site can be made
    Judged = 3 'competition has been judged hence results would be final
  End Enum

  ''' <summary>
  ''' This holds the current structure that maps the LoC compclass into a form that can be read into the PeMun form (similar to an internal PEEntry object)
  ''' </summary>
  Public Class PEMaximumEntries
    Public classOID As Integer
    Public className As String
    Public maximumEntries As Integer
    Public DC As New DCData

    Public Function IgnoreClass() As Boolean
      'just return the ignore status and also if the max entries is 0
      Return DC.Ignore OrElse maximumEntries = 0
    End Function

  End Class


  ''' <summary>
  ''' The list of Judges on a comp
  ''' </summary>
  Public Class PEJudge
    Public competitionJudge As String
    Public competitionJudgeWebsite As String
  End Class


  ''' <summary>
  ''' Possible values for the ENTRY GRADE. Also (from v7) used if the 
  ''' Entry Marking scheme is using grades
  ''' </summary>
  Public Enum Grades
    None = -1
    Delete = -1
    Disqualified = 0
    NotSelected = 1
    Selected = 2
    Commended = 3
    HighlyCommended = 4
    Third = 5
    Second = 6
    First = 7
  End Enum

  ''' <summary>
  ''' The state of loading the PhotoEntry results.
  ''' The Loadabort instates are only given if there is no other state has been reached. Note none of these states are the end state in thsi version of the system
  ''' so they are just an indicator of the highest state reached (that will not be even considered closed)
  ''' </summary>
  Public Enum LoadStates
    None = 0 'no state set yet at all
    ImagesDownloaded = 1 'This is information
    DownloadAborted = 2 'This is information about the abort stage
    ScoresUploadAttempted = 3 'either upload of this has been in attempted
    ScoresDownloadAttempted = 4 'download of the scores has been attempted (and maybe cleared in the error case or not)
    ResultsCleared = 5 'results cleared (either because the comp was closed (above state) or it is no longer required
    Unknown = 6
  End Enum

  ''' <summary>
  ''' The validation state of the mapping table -
  ''' Errors means mapping has errors
  ''' Warnings means mapping table contain one or more warnings (even in multiple instance)
  ''' OK means mapping table is OK 
  ''' </summary>
  Public Enum MappingStates
    None = 0
    HasErrors = 1
    HasWarnings = 2
    OK = 3
  End Enum

#End Region


End Class

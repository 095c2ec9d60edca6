' Keeps a table of DCData records keyed by integer class ID, loaded from JSON text, and lets
' callers look up, add or merge records and write chosen ones out as JSON. Records from a file
' reach the table through UpdateDCDataDict, which adds unknown IDs and passes known ones to
' HarmoniseDCData, where a record's progress only moves forward. Errors are caught and shown
' through UXError, whose Quit forms also close the application.
Imports System.Collections.Generic
Imports PhotoEntry

Public Class DCDataTable
    ''' <summary>
    ''' Starts empty and is only replaced by a successful parse in New, so other members can rely on
    ''' it not being Nothing.
    ''' </summary>
    Private DCDataDict As New Dictionary(Of Integer, DCData)
    ''' <summary>
    ''' Holds the JSON given to New; stays Nothing when that text was blank.
    ''' </summary>
    Private TableJSON As String = Nothing

    Public Sub New( JSON as String )
        ' Blank, missing or null JSON leaves the table empty rather than Nothing, so lookups and adds
        ' still work.
        If String.IsNullOrWhiteSpace(JSON) Then Return
        TableJSON = JSON
        Try
            ' A parse that yields Nothing keeps the empty table; a parse that throws skips the
            ' assignment and is reported, also leaving the table empty.
            DCDataDict = If(JSONFunctions.JSONTextToObject(Of Dictionary(Of Integer, DCData))(TableJSON), DCDataDict)
        Catch ex As Exception
            UXError.UXE( "DCDT:New", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the classes whose DCRules match one of DCComps (in any case) to the file, leaving out ignored ones.
    ''' Nothing is written for a blank name, a missing folder or no match; the file's old content goes.
    ''' </summary>
    Public Sub ExtractToFile(ByVal DCComps as List (Of String), ByVal FileName As String)
        Try
            If String.IsNullOrWhiteSpace(FileName) OrElse Not Directory.Exists(Path.GetDirectoryName(FileName)) Then Return
            ' Lowercasing both sides makes the match case-insensitive; a Nothing DCComps throws
            ' here and is reported by the catch.
            Dim Wanted As List(Of String) = DCComps.ConvertAll(Function(Comp) Comp.ToLower())
            Dim Selected As New Dictionary(Of Integer, DCData)
            For Each KVP As KeyValuePair(Of Integer, DCData) In DCDataDict
                ' Remove both tests and consumes one requested name, so each name selects at most
                ' one class, the first in dictionary order: with DCComps {"A"} and two classes
                ' ruled "a", only the first is written, while listing "A" twice writes both.
                If Not KVP.Value.Ignore AndAlso Wanted.Remove(KVP.Value.DCRules.ToLower()) Then Selected.Add(KVP.Key, KVP.Value)
            Next
            If Selected.Count <> 0 Then JSONFunctions.JSONSaveObjectToFile(Selected, FileName)
        Catch ex As Exception
            UXError.UXE("DCDT:ETF", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing rather than throwing for an ID not in the table.
    ''' </summary>
    Public Function GetCompClassData( ClassOID as Integer ) As DCData
        If DCDataDict Is Nothing Then Return Nothing
        If Not DCDataDict.ContainsKey( ClassOID ) Then Return Nothing
        Return DCDataDict(ClassOID)
    End Function

    ''' <summary>
    ''' Adds or harmonises each class of the file whose DCRules is one of DCComps (in any case).
    ''' </summary>
    Public Sub MergeFromFile(ByVal DCComps as List (Of String), ByVal FileName As String)
        If DCComps Is Nothing OrElse String.IsNullOrWhiteSpace(FileName) OrElse Not File.Exists(FileName) Then Return
        Try
            ' The file must hold the same dictionary shape that ExtractToFile writes.
            Dim FileDict As Dictionary(Of Integer, DCData) = JSONFunctions.JSONLoadObjectFromFile(Of Dictionary(Of Integer, DCData))(FileName)
            For Each KVP As KeyValuePair(Of Integer, DCData) In FileDict
                ' A known class is harmonised in place; a new one is added as the very object read
                ' from the file.
                If DCComps.Contains(KVP.Value.DCRules, StringComparer.OrdinalIgnoreCase) Then UpdateDCDataDict(KVP.Key, KVP.Value)
            Next
        Catch ex As Exception
            UXError.UXE("DCDT:MFF", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, not a copy, so a caller's changes alter this table.
    ''' </summary>
    Public Function ClassDCMapping() As Dictionary(Of Integer, DCData)
        Return DCDataDict
    End Function

    Public Function ToJSON() As String
        ' Serialises the whole table, ignored classes included, unlike ExtractToFile.
        Return JSONFunctions.JSONObjectToText(DCDataDict, False)
    End Function

    ''' <summary>
    ''' Starts at 1, so an unset UpdateAction (0) matches no member.
    ''' </summary>
    Public Enum UpdateAction
        Added=1
        Harmonised
        UpToDate
    End Enum
    ''' <summary>
    ''' A known ID keeps its stored object and is merged into; only a new ID stores the given
    ''' object.
    ''' </summary>
    Public Function UpdateDCDataDict( ClassOID as Integer, Data as DCData ) As UpdateAction
        If DCDataDict IsNot Nothing AndAlso DCDataDict.ContainsKey( ClassOID ) Then
            Return HarmoniseDCData(ClassOID, Data)
        End If

        DCDataDict.Add( ClassOID, Data )
        Return UpdateAction.Added

    End Function

    ''' <summary>
    ''' Result turns Harmonised if any field changes, otherwise stays UpToDate.
    ''' </summary>
    Private Function HarmoniseDCData( classOID As Integer, FileDCData As DCData ) As UpdateAction
        Dim DCData As DCData = DCDataDict(classOID)
        Dim Result As UpdateAction = UpdateAction.UpToDate

        With DCData
            ' The file's DCRules only fills a blank or placeholder value; a competition already
            ' chosen here is kept even if the file differs.
            If String.IsNullOrWhiteSpace(.DCRules) OrElse .DCRules = "<Select a competition>" Then
                If .DCRules <> FileDCData.DCRules Then
                    .DCRules = FileDCData.DCRules
                    Result = UpdateAction.Harmonised
                End If
            End If

            ' Only a higher state is taken, so merging an older file cannot lower MappingState.
            If FileDCData.MappingState > .MappingState Then
                .MappingState = FileDCData.MappingState
                Result = UpdateAction.Harmonised
            End If
            ' ResultsCleared and Unknown from the file are never copied, even when they rank
            ' higher.
            If FileDCData.LoadStatus <> LoadStates.ResultsCleared AndAlso _
                FileDCData.LoadStatus <> LoadStates.Unknown AndAlso _
                FileDCData.LoadStatus > .LoadStatus Then
                .LoadStatus = FileDCData.LoadStatus
                Result = UpdateAction.Harmonised
            End If

            ' Upload and download flags only go from False to True, bringing the file's host with
            ' them.
            If FileDCData.ResultsUploaded AndAlso Not(.ResultsUploaded) Then
                .ResultsUploaded = True
                .UploadHost = FileDCData.UploadHost
                Result = UpdateAction.Harmonised
            End If
            If FileDCData.ResultsDownloaded AndAlso Not (.ResultsDownloaded) Then
                .ResultsDownloaded = True
                .DownloadHost = FileDCData.DownloadHost
                ' A download implies an upload, so that flag is set too, but UploadHost is not
                ' copied here.
                .ResultsUploaded = True
                Result = UpdateAction.Harmonised
            End If

        End With

        Return Result
    End Function
    ''' <summary>
    ''' Reading gives Nothing when PEME or its DC is missing; writing creates a DCData when DC is
    ''' Nothing but does nothing for a Nothing PEME.
    ''' </summary>
    Public Shared Property DCRules( PEME as PEMaximumEntries ) As String
        Get
            If PEME Is Nothing OrElse PEME.DC Is Nothing Then Return Nothing
            Return PEME.DC.DCRules
        End Get
        Set ( Value As String )
            If PEME Is Nothing Then Return
            If PEME.DC Is Nothing Then PEME.DC = New DCData
            PEME.DC.DCRules = Value
        End Set
    End Property
End Class

Module UXError
    ''' <summary>
    ''' Shows a critical message box with the caller tag, error text and a request to report it,
    ''' then returns so the program goes on.
    ''' </summary>
    Public Sub UXE( ByVal pCaller as String, ex as Exception)
        MsgBox(String.Format("{1}: {2}{0}{0}{3}{0}{0}{4}{0}{0}{5}",vbCrLf, pCaller, ex.Message,"Please email the details in the line above and information about what you did just now to:","software@vendor.example","Thank you."),MsgBoxStyle.Critical,"Unexpected Error")
    End Sub
    ''' <summary>
    ''' Adds Details in brackets on the line after the error text.
    ''' </summary>
    Public Sub UXE( ByVal pCaller as String, ex as exception, ByVal Details as String)
        MsgBox(String.Format("{1}: {2}{0}({3}){0}{0}{4}{0}{0}{5}{0}{0}{6}",vbCrLf, pCaller, ex.Message,Details,"Please email the details in the line above and information about what you did just now to:","software@vendor.example","Thank you."),MsgBoxStyle.Critical,"Unexpected Error")
    End Sub
    Public Sub UXE( ByVal pCaller as String, ByVal Msg as String)
        MsgBox(String.Format("{1}: {2}{0}{0}{3}{0}{0}{4}{0}{0}{5}",vbCrLf, pCaller, Msg,"Please email the details in the line above and information about what you did just now to:","software@vendor.example","Thank you."),MsgBoxStyle.Critical,"Unexpected Error")
    End Sub
    ''' <summary>
    ''' Shows the same message, then calls Application.Exit, so callers should expect the
    ''' application to close.
    ''' </summary>
    Public Sub UXEQuit( ByVal pCaller as String, ex as Exception)
        MsgBox(String.Format("{1}: {2}{0}{0}{3}{0}{0}{4}{0}{0}{5}",vbCrLf, pCaller, ex.Message,"Please email the details in the line above and information about what you did just now to:","software@vendor.example","Thank you."),MsgBoxStyle.Critical,"Unexpected Error")
        Application.Exit()
    End Sub
    Public Sub UXEQuit( ByVal pCaller as String, ByVal Msg as String)
        MsgBox(String.Format("{1}: {2}{0}{0}{3}{0}{0}{4}{0}{0}{5}",vbCrLf, pCaller, Msg,"Please email the details in the line above and information about what you did just now to:","software@vendor.example","Thank you."),MsgBoxStyle.Critical,"Unexpected Error")
        Application.Exit()
    End Sub

End Module

Imports System.IO
Imports fastJSON

''' <summary>
''' Maintains the mapping and loading/saving of the mapping table
''' </summary>
Public Class PEDCTable

    Private DCMap As New Dictionary(Of String, PhotoEntry.PEMaximumEntries)
    Private TableFilename As String = Nothing

    ''' <summary>
    ''' Constructor that loads the mapping table from the DC mapping file
    ''' </summary>
    ''' <param name="Filename">Full path of the datafile</param>
    Public Sub New(ByVal Filename As String)
        TableFilename = Filename
        If Not String.IsNullOrWhiteSpace(Filename) AndAlso File.Exists(Filename) Then
            Try
                DCMap = JSONFunctions.JSONLoadObjectFromFile(Of Dictionary(Of String, PhotoEntry.PEMaximumEntries))(TableFilename)
            Catch ex As Exception
                UXError.UXE("PEDCT:New", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Write out the current DCData structures of the DCComps list into a file
    ''' </summary>
    ''' <param name="DCComps">The list of DC comps to write out</param>
    ''' <param name="FileName">Full or empty path of file to save</param>
    ''' <remarks>Ignored if no entries writen or the filename is empty, blank or the folder does 
    ''' not exist. The previous content of the file is deleted</remarks>
    Public Sub ExtractToFile(ByVal DCComps As List(Of String), ByVal FileName As String)
        Try
            If String.IsNullOrWhiteSpace(FileName) Then
                Return
            End If
            Dim Folder As String = Path.GetDirectoryName(FileName)
            If Not Directory.Exists(Folder) Then
                Return
            End If
            Dim Selected As New Dictionary(Of String, PhotoEntry.PEMaximumEntries)
            Dim Wanted As New List(Of String)
            For Each Comp As String In DCComps
                Wanted.Add(Comp.ToLower())
            Next
            If DCMap IsNot Nothing Then
                For Each KVP As KeyValuePair(Of String, PhotoEntry.PEMaximumEntries) In DCMap
                    If Wanted.Count = 0 Then
                        Exit For
                    End If
                    If Not KVP.Value.IgnoreClass() Then
                        With KVP.Value.DC
                            For I As Integer = 0 To Wanted.Count - 1
                                If .DCRules.ToLower() = Wanted(I) Then
                                    Selected.Add(KVP.Key, KVP.Value)
                                    Wanted.RemoveAt(I)
                                    Exit For
                                End If
                            Next
                        End With
                    End If
                Next
            End If
            If Selected.Count <> 0 Then
                Dim Writer As StreamWriter = File.CreateText(FileName)
                Writer.Write(JSON.ToJSON(Selected, JSONFunctions.JSONDefaultParams()))
                Writer.Close()
                Writer.Dispose()
            End If
        Catch ex As Exception
            UXError.UXE("PEDCT:ETF", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the data for the specified comp/class or Nothing output if it is not existing
    ''' </summary>
    ''' <param name="PEME">The PhotoEntry maximumentries object (used to extract the CompName and className)</param>
    ''' <returns>The object from the table that holds the DC mapping state info for the competition or Nothing if its not existing</returns>
    Public Function GetCompClassData(ByVal PEME As PhotoEntry.PEMaximumEntries) As PhotoEntry.PEMaximumEntries
        If PEME Is Nothing OrElse DCMap Is Nothing Then
            Return Nothing
        Else
            Dim Key As String = PhotoEntry.MakePEKey(PEME)
            If Not DCMap.ContainsKey(Key) Then
                Return Nothing
            Else
                Return DCMap(Key)
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks whether a specified DCrule is not currently in use 
    ''' </summary>
    ''' <param name="MyPEKey">The key of the object that is using this DCRule to exclude in the check</param>
    ''' <param name="DCRules">The proposed DC rules of the object with MyPEKey</param>
    ''' <param name="WhereUsed">If the rule is already in use, this is the key of object that is already using it</param>
    ''' <returns>True if unique, false if the rule has already been used by another object other than MyPEKey or the table is empty</returns>
    Public Function IsDCRuleUnique(ByVal MyPEKey As String, ByVal DCRules As String, ByRef WhereUsed As String) As Boolean
        If DCMap IsNot Nothing Then
            For Each KVP As KeyValuePair(Of String, PhotoEntry.PEMaximumEntries) In DCMap
                If KVP.Value.DC.DCRules = DCRules AndAlso KVP.Key <> MyPEKey Then
                    WhereUsed = KVP.Key
                    Return False
                End If
            Next
            Return True
        Else
            UXError.UXE("PEDCT:CheckDC", "Mapping table is empty")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Merge the DC mapping for the selected comps from a file into the current mapping
    ''' if a there is class matching by DCRules the exisiting data for that class is overwritten
    ''' </summary>
    ''' <param name="DCComps">The comp that this mapping is to be made of</param>
    ''' <param name="FileName">Full or empty path to the datafile that contains the data</param>
    ''' <remarks>Only comps with a DCrules that matches one of the DCComps entries (in any case) are read in.
    ''' Existing entries with the same key will be replaced with the new mapped version. The table is saved after the merge</remarks>
    Public Sub MergeFromFile(ByVal DCComps As List(Of String), ByVal FileName As String)
        Dim JSONText As String
        Dim NewMap As Dictionary(Of String, PhotoEntry.PEMaximumEntries)
        If DCComps IsNot Nothing AndAlso DCComps.Count <> 0 AndAlso Not String.IsNullOrWhiteSpace(FileName) AndAlso File.Exists(FileName) Then
            Try
                Dim Reader As StreamReader = File.OpenText(FileName)
                JSONText = Reader.ReadToEnd()
                Reader.Close()
                Reader.Dispose()
                NewMap = JSON.ToObject(Of Dictionary(Of String, PhotoEntry.PEMaximumEntries))(JSONText)
                If NewMap.Count = 0 Then
                    Return
                End If
                If DCMap Is Nothing Then
                    DCMap = New Dictionary(Of String, PhotoEntry.PEMaximumEntries)
                End If
                For Each KVP As KeyValuePair(Of String, PhotoEntry.PEMaximumEntries) In NewMap
                    If DCComps.Contains(KVP.Value.DC.DCRules, StringComparer.OrdinalIgnoreCase) Then
                        If DCMap.ContainsKey(KVP.Key) Then
                            DCMap(KVP.Key) = KVP.Value
                        Else
                            DCMap.Add(KVP.Key, KVP.Value)
                        End If
                    End If
                Next
                Save()
            Catch ex As Exception
                UXError.UXE("PEDCT:MFF", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Return the current mapping tale dictionary object
    ''' </summary>
    ''' <returns>The current mapping table dictionary object</returns>
    Public Function PEDCMapping() As Dictionary(Of String, PhotoEntry.PEMaximumEntries)
        Return DCMap
    End Function

    ''' <summary>
    ''' Remove the specified entry from the mapping table
    ''' </summary>
    ''' <param name="Key">The key of the object to remove from the table</param>
    ''' <remarks>Ignored if the mapping table is empty or the key is not in the collection</remarks>
    Public Sub RemovePEME(ByVal Key As String)
        If DCMap IsNot Nothing AndAlso DCMap.ContainsKey(Key) Then
            DCMap.Remove(Key)
        End If
    End Sub

    ''' <summary>
    ''' Save the current mapping table
    ''' </summary>
    Public Sub Save()
        JSONFunctions.JSONSaveObjectToFile(DCMap, TableFilename)
    End Sub

    ''' <summary>
    ''' Adds a new (or updates an existing) entry in the map table. Make sure that there is currently 
    ''' a table before calling this. 
    ''' </summary>
    ''' <param name="PEME">The object to use to create or update an entry in the map table for this comp/class pair</param>
    ''' <remarks>If there is no existing entry for this comp/class pair, create a new entry and add it to the collection. 
    ''' Otherwise the existing map entry is overwritten with the new data</remarks>
    Public Sub UpdatePEME(ByVal PEME As PhotoEntry.PEMaximumEntries)
        Dim Key As String = PhotoEntry.MakePEKey(PEME)
        If DCMap IsNot Nothing AndAlso DCMap.ContainsKey(Key) Then
            DCMap(Key) = PEME
            Return
        End If
        DCMap.Add(Key, PEME)
    End Sub

    ''' <summary>
    ''' Get or set the DCRules string for this class
    ''' </summary>
    ''' <param name="PEME">The class to get the DCRules string from</param>
    ''' <returns>The DCRules if this is set or Nothing if PEME is Nothing or the DC record property is not set</returns>
    ''' <remarks>This is used so that the information can be got without having to expose the DC record</remarks>
    Public Shared Property DCRules(ByVal PEME As PhotoEntry.PEMaximumEntries) As String
        Get
            If PEME Is Nothing OrElse PEME.DC Is Nothing Then
                Return Nothing
            Else
                Return PEME.DC.DCRules
            End If
        End Get
        Set(ByVal value As String)
            If PEME IsNot Nothing Then
                If PEME.DC Is Nothing Then
                    PEME.DC = New PhotoEntry.DCData
                End If
                PEME.DC.DCRules = value
            End If
        End Set
    End Property

End Class

''' <summary>
''' Converts the library's objects to and from the JSON of the PhotoEntry service and of the mapping files
''' </summary>
Public Module JSONFunctions

    ''' <summary>
    ''' The parameters for the service and the files: no type names, enums as their numbers
    ''' </summary>
    Public Function JSONDefaultParams() As JSONParameters
        Dim JP As New JSONParameters
        JP.UseExtensions = False
        JP.UseValuesOfEnums = True
        Return JP
    End Function

    Public Function JSONLoadObjectFromFile(Of T)(ByVal FileName As String) As T
        Return JSON.ToObject(Of T)(File.ReadAllText(FileName))
    End Function

    ''' <summary>
    ''' Writes the object to the file, replacing what the file held
    ''' </summary>
    Public Sub JSONSaveObjectToFile(ByVal Obj As Object, ByVal FileName As String)
        File.WriteAllText(FileName, JSONObjectToText(Obj, False))
    End Sub

    Public Function JSONTextToObject(Of T)(ByVal Text As String) As T
        Return JSON.ToObject(Of T)(Text)
    End Function

    ''' <summary>
    ''' The object as JSON text
    ''' </summary>
    ''' <param name="UseExtensions">True to write each object's type name beside its members</param>
    Public Function JSONObjectToText(ByVal Obj As Object, ByVal UseExtensions As Boolean) As String
        Dim JP As JSONParameters = JSONDefaultParams()
        JP.UseExtensions = UseExtensions
        Return JSON.ToJSON(Obj, JP)
    End Function

End Module

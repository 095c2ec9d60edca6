' Stands in for the fastJSON library, which no package registry reachable here serves. It holds only
' the members that PhotoEntryLib calls and hands the work on to Newtonsoft.Json.

''' <summary>
''' How ToJSON writes an object.
''' </summary>
Public Class JSONParameters
    ''' <summary>
    ''' True writes each object's type name ("$type") beside its members.
    ''' </summary>
    Public UseExtensions As Boolean = True
    ''' <summary>
    ''' True writes enums as their numbers, False as their names.
    ''' </summary>
    Public UseValuesOfEnums As Boolean = False
End Class

Public NotInheritable Class JSON
    Public Shared Function ToJSON(ByVal Obj As Object, ByVal Param As JSONParameters) As String
        Dim Settings As New JsonSerializerSettings()
        If Param.UseExtensions Then Settings.TypeNameHandling = TypeNameHandling.Objects
        If Not Param.UseValuesOfEnums Then Settings.Converters.Add(New StringEnumConverter())
        Return JsonConvert.SerializeObject(Obj, Settings)
    End Function

    ''' <summary>
    ''' Members that T lacks are ignored.
    ''' </summary>
    Public Shared Function ToObject(Of T)(ByVal Json As String) As T
        Return JsonConvert.DeserializeObject(Of T)(Json)
    End Function
End Class

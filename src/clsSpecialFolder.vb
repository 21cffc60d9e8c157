Public Class clsSpecialFolder
    ''' <summary>
    ''' The path of the shell folder with this CSIDL number, for example 28 for local application
    ''' data. The CSIDL numbers are the values of Environment.SpecialFolder.
    ''' </summary>
    Public Function GetSpecialFolderLocation(ByVal CSIDL As Integer) As String
        Return Environment.GetFolderPath(CType(CSIDL, Environment.SpecialFolder))
    End Function
End Class

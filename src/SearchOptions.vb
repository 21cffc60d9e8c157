''' <summary>
''' Where the measuring program searches for recalled alignments, probe files and subroutines, as
''' decoded by PCDInfo.GetSearchOptions from the SearchOrder registry value.
''' </summary>
Public Class SearchOptions
    Public Property RecallAlignment_SearchesInCurrentDirectory As Boolean
    Public Property RecallAlignment_SearchesInUserDirectory As Boolean
    Public Property RecallAlignment_SearchesInCurrentDirectoryFirst As Boolean

    Public Property LoadProbe_SearchesInCurrentDirectory As Boolean
    Public Property LoadProbe_SearchesInUserDirectory As Boolean
    Public Property LoadProbe_SearchesInCurrentDirectoryFirst As Boolean

    Public Property Subroutine_SearchesInCurrentDirectory As Boolean
    Public Property Subroutine_SearchesInUserDirectory As Boolean
    Public Property Subroutine_SearchesInCurrentDirectoryFirst As Boolean
End Class

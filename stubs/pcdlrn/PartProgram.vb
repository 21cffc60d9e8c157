' Stand-in for the measuring program's automation type library: not the real program.
''' <summary>A part program, with only the members that PCDInfo calls.</summary>
Public Class PartProgram
    ''' <summary>The folder that holds the part program.</summary>
    Public Property Path As String
End Class

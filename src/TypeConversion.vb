Public Class TypeConversion
    ''' <summary>
    ''' The binary digits of a number, most significant first, without padding: 146 gives
    ''' "10010010".
    ''' </summary>
    Public Shared Function Dec2Bin(ByVal Value As Long) As String
        Return Convert.ToString(Value, 2)
    End Function
End Class

''' <summary>
''' Small helpers shared by the program's classes.
''' </summary>
Public Module UsefulFuncs
    ''' <summary>
    ''' Pauses the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Sub Sleep(ByVal ms As Integer)
        Threading.Thread.Sleep(ms)
    End Sub

    Public Function LPad(ByVal Text As String, ByVal Width As Integer, ByVal PadChar As Char) As String
        Return Text.PadLeft(Width, PadChar)
    End Function

    ''' <summary>
    ''' The 8-digit upper-case hex of a 32-bit value, e.g. &amp;H1D000000 gives "1D000000".
    ''' </summary>
    Public Function HexWord(ByVal Value As Long) As String
        Return LPad(Hex(Value And &HFFFFFFFFL), 8, "0"c)
    End Function

    ''' <summary>
    ''' The 4-digit upper-case hex of the low 16 bits of a value.
    ''' </summary>
    Public Function HexInt16(ByVal Value As Integer) As String
        Return LPad(Hex(Value And &HFFFF), 4, "0"c)
    End Function
End Module

''' <summary>
''' Shows the control characters in a device's reply by name.
''' </summary>
Module Print_String

    Private ReadOnly Control_Names As String() = {"NUL", "SOH", "STX", "ETX", "EOT", "ENQ", "ACK", "BEL", "BS", "HT", "LF",
        "VT", "FF", "CR", "SO", "SI", "DLE", "DC1", "DC2", "DC3", "DC4", "NAK", "SYN", "ETB", "CAN", "EM", "SUB", "ESC",
        "FS", "GS", "RS", "US"}

    ''' <summary>
    ''' Returns the text with each ASCII control character written as its name in angle brackets,
    ''' so CR LF becomes "&lt;CR&gt;&lt;LF&gt;".
    ''' </summary>
    Public Function GetPrintString(ByVal Text As String) As String
        Dim Result As New Text.StringBuilder
        For Each c As Char In Text
            If AscW(c) < 32 Then
                Result.Append("<" & Control_Names(AscW(c)) & ">")
            ElseIf AscW(c) = 127 Then
                Result.Append("<DEL>")
            Else
                Result.Append(c)
            End If
        Next
        Return Result.ToString
    End Function
End Module

''' <summary>
''' Pairs a message text with its number, both kept as unvalidated strings.
''' </summary>
Public Class Canned_Msg
    Property Number As String
    Property Message As String
End Class

''' <summary>
''' Stand-in for the program's hidden string table. The real texts are not part of these sources
''' and are not rebuilt: every id gives the id itself as text, so a key written and read through
''' the same id still matches.
''' </summary>
Public Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString
    End Function
End Class

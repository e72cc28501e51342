''' <summary>
''' Stand-in for the program's hidden string table. The real texts are not part of these sources
''' and are not rebuilt: every id gives an empty text, what the code gets from a table that holds
''' nothing.
''' </summary>
Public Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class

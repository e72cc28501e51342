''' <summary>
''' The program's hidden string table. Its texts are not part of these sources: every id gives an
''' empty text, what the code gets from a table that holds nothing.
''' </summary>
Public Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class

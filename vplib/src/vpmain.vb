''' <summary>
''' Registry names read by Propellent.getlibdir. Their text is not in the sources: each holds its
''' own name as a placeholder.
''' </summary>
Public Class vpmain
    Public Const regsubkey As String = "regsubkey"
    Public Const regskey As String = "regskey"
End Class

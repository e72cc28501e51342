' Holds five strings for one control entry, set by the constructor in order.
Imports System.Windows.Forms
Public Class ctrlList
    Public type, name, def, idx, ext As String
    Public Sub New(t As String, n As String, d As String, i As String, e As String)
        type = t
        name = n
        def = d
        idx = i
        ext = e
    End Sub
End Class

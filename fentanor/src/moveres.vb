' Bundles a cursor, a target wc object and an integer code, all set together by the constructor.
Imports System.Windows.Forms
Public Class moveres
    Public pointer As Cursor
    Public target As wc
    Public code As Integer
    Sub New(ByVal cur As Cursor, ByVal obj As wc, ByVal n As Integer)
        pointer = cur : target = obj : code = n
    End Sub
End Class

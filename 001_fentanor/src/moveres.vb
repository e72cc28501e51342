Imports System.Windows.Forms
''' <summary>
''' Bundles a cursor, a wc object and a number into one value.
''' </summary>
Public Class moveres
    Public c As Cursor
    Public o As wc
    Public nn As Integer
    Sub New(ByVal cur As Cursor, ByVal obj As wc, ByVal n As Integer)
        c = cur : o = obj : nn = n
    End Sub
End Class

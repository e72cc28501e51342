''' <summary>
''' Shows a text or RTF file read only.
''' </summary>
Public Class rtfview
    Inherits Form

    Private rt As New RichTextBox

    Public Sub New()
        ClientSize = New Size(600, 450)
        rt.ReadOnly = True
        rt.Dock = DockStyle.Fill
        Controls.Add(rt)
    End Sub

    Public Sub loadrtf(ByVal fname As String)
        ' The window title shows only the file name, without its folder.
        Text = IO.Path.GetFileName(fname)
        ' The whole file is read once just to test whether it begins with the RTF header; anything
        ' else, including an empty file, loads as plain text.
        If IO.File.ReadAllText(fname).StartsWith("{\rtf") Then
            rt.LoadFile(fname, RichTextBoxStreamType.RichText)
        Else
            rt.LoadFile(fname, RichTextBoxStreamType.PlainText)
        End If
    End Sub
End Class

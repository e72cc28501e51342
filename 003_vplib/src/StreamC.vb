Imports System.Threading

''' <summary>
''' Stream mode dialog. StreamThread is the thread that runs a stream while one is active; the
''' main forms stop it on closing.
''' </summary>
Public Class StreamC
    Inherits Form

    Public StreamThread As Thread

    Public Sub New()
        Text = "Stream"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 120)
    End Sub
End Class

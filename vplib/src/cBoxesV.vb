''' <summary>
''' A group of switch2V children that act as radio buttons: a click selects one switch and sets
''' value to the number in its name (switch2V._doclick).
''' </summary>
Public Class cBoxesV
    Inherits fentanor.wc
    Public Sub New()
        MyBase.New("cboxes", String.Empty, String.Empty, True, False)
    End Sub
End Class

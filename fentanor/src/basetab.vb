''' <summary>
''' Base for tab pages: each method is an empty overridable body, so a subclass replaces only what
''' it needs and the others return False, Nothing or do nothing.
''' </summary>
Public Class basetab
    Public switchonconfig As Boolean
    Public Overridable Function doMenu(ByVal x As String) As Boolean
    End Function

    Public Overridable Sub dooperation(ByVal op As Integer)
    End Sub

    Public Overridable Sub regButtons(ByVal b() As ToolStripItem)
    End Sub

    Public Overridable Function getMenu() As Dictionary(Of String, List(Of ToolStripMenuItem))
    End Function
    Public Overridable Sub enterTab()
    End Sub
    Public Overridable Sub closeTab()
    End Sub
    Public Overridable Function licensed() As Boolean
    End Function
End Class

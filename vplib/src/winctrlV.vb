Imports fentanor.globals
''' <summary>
''' Base of the widgets that host a WinForms control. addControl puts the control on the view
''' surface (gr) over scrR; _ToScreen keeps it there, with the margins it was added with, and _del
''' removes it. doEdit, hooked to Button.Click, ComboBox.SelectedIndexChanged or TextBox.Leave,
''' writes the control's text through setFunc unless noreact is set.
''' </summary>
Public Class winctrlV
    Inherits fentanor.wc
    ''' <summary>
    ''' A hidden name; declared here so that it hides the WinForms TextBox only in these widgets.
    ''' </summary>
    Protected Const textbox As String = "textbox"
    Public ctrl As Control
    Public noreact As Boolean
    Private ctrlR As Rectangle
    Public Sub New(ByVal _type As String, ByVal _group As String, ByVal act As String)
        MyBase.New(_type, _group, act, False, False)
        textboxfmt = "{0}"
    End Sub
    Public Sub addControl(ByVal c As Control)
        ctrl = c
        ctrlR = scrR
        c.Bounds = scrR
        c.Font = fontP
        If gr IsNot Nothing Then gr.Controls.Add(c)
    End Sub
    Public Overrides Sub _ToScreen(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True)
        Dim o As Rectangle = scrR
        MyBase._ToScreen(clip, recurse)
        If ctrl Is Nothing Then Exit Sub
        ctrlR = New Rectangle(ctrlR.X - o.X + scrR.X, ctrlR.Y - o.Y + scrR.Y, ctrlR.Width - o.Width + scrR.Width, ctrlR.Height - o.Height + scrR.Height)
        ctrl.Bounds = ctrlR
        ctrl.Font = fontP
    End Sub
    Public Overrides Sub _del()
        If ctrl IsNot Nothing Then
            If ctrl.Parent IsNot Nothing Then ctrl.Parent.Controls.Remove(ctrl)
            ctrl.Dispose()
            ctrl = Nothing
        End If
        MyBase._del()
    End Sub
    Public Sub doEdit(ByVal sender As Object, ByVal e As EventArgs)
        If noreact Then Exit Sub
        Dim c As Control = TryCast(sender, Control)
        If c Is Nothing Then Exit Sub
        setFunc(varp, c.Text)
        extd.bigr = True
    End Sub
End Class

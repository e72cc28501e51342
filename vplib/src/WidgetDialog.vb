Imports fentanor.globals

''' <summary>
''' Lets the user pick a widget type from the registered types (widgetl); type holds the choice.
''' </summary>
Public Class WidgetDialog
    Inherits Form

    ''' <summary>
    ''' Set this before ShowDialog to preselect a type. okB_Click replaces it only when an item is
    ''' selected, so Cancel or an empty selection leaves it unchanged.
    ''' </summary>
    Public type As String
    Private cb As New ComboBox
    Private WithEvents okB As New Button
    Private cancelB As New Button

    Public Sub New()
        Text = "Widget type"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(260, 80)
        cb.DropDownStyle = ComboBoxStyle.DropDownList
        cb.SetBounds(10, 10, 240, 21)
        okB.Text = "OK"
        okB.SetBounds(94, 45, 75, 23)
        ' Clicking OK closes the dialog with DialogResult.OK once okB_Click has stored the choice.
        okB.DialogResult = DialogResult.OK
        cancelB.Text = "Cancel"
        cancelB.SetBounds(175, 45, 75, 23)
        cancelB.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {cb, okB, cancelB})
        AcceptButton = okB
        CancelButton = cancelB
    End Sub

    Private Sub WidgetDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The names are copied and sorted so the list is alphabetical. A preset type that is not
        ' in the list leaves nothing selected.
        Dim l As New List(Of String)(widgetl.Keys)
        l.Sort()
        cb.Items.AddRange(l.ToArray)
        cb.SelectedItem = type
    End Sub

    Private Sub okB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okB.Click
        If cb.SelectedItem IsNot Nothing Then type = CStr(cb.SelectedItem)
    End Sub
End Class

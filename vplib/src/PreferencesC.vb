' A preferences dialog that loads values from My.Settings into its controls and writes them back
' when OK is pressed. dataset_Controls fills the controls on load and again after the defaults
' button resets the settings. The OK handler copies each control back, saves, calls
' extd.makefirmware and re-resolves extd.selfile. Folder removals made with delB stay only in the
' list box until OK stores them.
Imports fentanor.globals
Public Class PreferencesC

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            My.Settings.disconnectInactiveC = connectInactiveC.Checked
            ' With no selection SelectedIndex is -1 and Items(-1) throws, so control jumps to the
            ' catch and every later setting, including the Save, is skipped.
            My.Settings.bufferL = CStr(bufferL.Items(bufferL.SelectedIndex))
            My.Settings.autoL = CStr(AutoL.Items(AutoL.SelectedIndex))
            My.Settings.showHints = showHintsC.Checked
            My.Settings.redrawIdle = 20
            My.Settings.brightness = brightT.Text
            My.Settings.contrast = ContrastT.Text
            My.Settings.gamma = GammaT.Text
            My.Settings.sampleI = vali(sampleT.Text)
            My.Settings.baud = CInt(extd.unsci(baudB.Text))
            My.Settings.csinglecompile = cSingleCompile.Text
            My.Settings.ccompiler = cCompiler.Text
            My.Settings.cdebugger = debuggerT.Text
            My.Settings.cprjcompile = cPrjCompile.Text
            My.Settings.cprjlink = cPrjLink.Text
            My.Settings.showconsole = showconsole.Checked
            Dim temp As New List(Of String)
            For Each s As String In folderL.Items
                temp.Add(s)
            Next
            ' Folders are stored as one "|"-joined string, so items "a" and "b" become "a|b"; an
            ' empty list stores an empty string.
            My.Settings.otherfirmware = String.Join("|", temp.ToArray)
            ' firmwaren never drops here: it keeps the larger of its old value and the current
            ' folder count.
            My.Settings.firmwaren = Math.Max(My.Settings.firmwaren, temp.Count)
            My.Settings.Save()
            extd.makefirmware()
            extd.selfile = extd.fullfn(My.Settings.spinFname)
            ' If spinFname does not resolve to an existing file, selfile is cleared.
            If Not IO.File.Exists(extd.selfile) Then extd.selfile = ""
        Catch ex As Exception
            errTrace(ex)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PreferencesC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Tracer("pref c load", 0)
        dataset_Controls()
        Tracer("pref c loaded", 0)
    End Sub

    Private Sub dataset_Controls()

        ' bufferL gets "Off" at index 0, so buffer(k) sits at index k+1; that is why i starts at
        ' 1. A stored "100" selects index 3, while "Off" has Val 0, matches nothing and stays at
        ' index 0.
        Dim buffer() As Integer = {1, 10, 100, 1000}
        Dim auto() As Integer = {1, 2, 10, 30}
        Dim item As Integer
        Try
            pio.doStopIO()
            Dim i As Integer = 1
            bufferL.Items.Clear()
            bufferL.Items.Add("Off")
            bufferL.SelectedIndex = 0
            For Each item In buffer
                bufferL.Items.Add(item)
                If Val(My.Settings.bufferL) = item Then bufferL.SelectedIndex = i
                i += 1
            Next

            ' AutoL has no "Off" entry, so indexes start at 0, and a stored value outside 1, 2, 10
            ' and 30 leaves AutoL without a selection.
            i = 0
            AutoL.Items.Clear()
            For Each item In auto
                AutoL.Items.Add(item)
                If Val(My.Settings.autoL) = item Then AutoL.SelectedIndex = i
                i += 1
            Next
            showconsole.Checked = My.Settings.showconsole
            connectInactiveC.Checked = My.Settings.disconnectInactiveC
            showHintsC.Checked = My.Settings.showHints
            brightT.Text = My.Settings.brightness
            ContrastT.Text = My.Settings.contrast
            GammaT.Text = My.Settings.gamma
            cSingleCompile.Text = My.Settings.csinglecompile
            cCompiler.Text = My.Settings.ccompiler
            cPrjCompile.Text = My.Settings.cprjcompile
            cPrjLink.Text = My.Settings.cprjlink
            debuggerT.Text = My.Settings.cdebugger
            ' Only 2000000, 1000000 and 115000 map to indexes 0, 1 and 2; any other rate leaves
            ' baudB's selection unchanged.
            Select Case My.Settings.baud
                Case Is = 115000
                    baudB.SelectedIndex = 2
                Case Is = 2000000
                    baudB.SelectedIndex = 0
                Case Is = 1000000
                    baudB.SelectedIndex = 1
            End Select
            With folderL
                .Items.Clear()
                ' Splitting an empty string yields one empty element, so the list then shows a
                ' single blank entry.
                For Each s As String In My.Settings.otherfirmware.Split("|"c)
                    .Items.Add(s)
                Next
            End With
        Catch ex As Exception
            errTrace(ex)
        End Try
    End Sub

    Private Sub defaultB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles defaultB.Click
        My.Settings.Reset()
        dataset_Controls()
    End Sub

    Private Sub delB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delB.Click
        Dim lb As ListBox = folderL
        Dim items As New List(Of String)
        ' Selected items are copied first because removing them while enumerating SelectedItems
        ' would change that collection mid-loop.
        For Each item As String In lb.SelectedItems
            items.Add(item)
        Next
        For Each Item As String In items
            lb.Items.Remove(Item)
        Next
    End Sub
End Class

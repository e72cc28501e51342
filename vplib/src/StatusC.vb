''' <summary>
''' Modal progress dialog. While it is shown it runs work(arg) on the UI thread; the work reports
''' through sadd (ProgressBar1, Label4) and stops when quit is set: 11 when timeoutMs (if above 0)
''' has passed, 10 when the user closes the dialog. The dialog closes when the work returns.
''' </summary>
Public Class StatusC
    Inherits Form

    Public Delegate Function workD(ByVal arg As Dictionary(Of String, Object)) As Object

    Public arg As New Dictionary(Of String, Object)
    Public quit As Integer
    Public result As Object
    Public ProgressBar1 As New ProgressBar
    Public Label4 As New Label
    Private work As workD
    Private running As Boolean
    Private timeoutMs As Integer
    Private WithEvents timer1 As New Timer

    Public Sub New(ByVal title As String, ByVal timeoutMs As Integer, ByVal work As workD)
        Me.work = work
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(360, 70)
        Label4.SetBounds(10, 10, 340, 20)
        ProgressBar1.SetBounds(10, 38, 340, 20)
        Controls.Add(Label4)
        Controls.Add(ProgressBar1)
        Me.timeoutMs = timeoutMs
        If timeoutMs > 0 Then timer1.Interval = timeoutMs
    End Sub

    Private Sub StatusC_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        running = True
        timer1.Enabled = timeoutMs > 0
        Try
            result = work(arg)
        Catch ex As Exception
            errTrace(ex)
        Finally
            timer1.Enabled = False
            running = False
        End Try
        Close()
    End Sub

    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        timer1.Enabled = False
        If quit = 0 Then quit = 11
    End Sub

    Private Sub StatusC_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' A close asked for while the work runs only sets quit; the work then ends and closes.
        If running Then
            If quit = 0 Then quit = 10
            e.Cancel = True
        End If
    End Sub
End Class

Imports System.Threading
Imports fentanor.globals

''' <summary>
''' Stream mode dialog. Start writes a new data file through fileio.doSave, and then appends the
''' data that came in since the last write every half second while the board is connected.
''' StreamThread is the thread that runs a stream while one is active; Stop and the main forms'
''' closing stop it with Abort. The stream goes on after the dialog is closed.
''' </summary>
Public Class StreamC
    Inherits Form

    Public StreamThread As Thread
    Private streaming As Boolean
    Private fileT As New TextBox
    Private browseB As New Button
    Private startB As New Button
    Private statusL As New Label

    Public Sub New()
        Text = "Stream"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 120)
        fileT.SetBounds(10, 12, 200, 20)
        browseB.SetBounds(215, 10, 75, 23) : browseB.Text = "Browse..."
        startB.SetBounds(10, 45, 75, 23)
        statusL.SetBounds(10, 80, 280, 30)
        Controls.AddRange(New Control() {fileT, browseB, startB, statusL})
        AddHandler browseB.Click, AddressOf dobrowse
        AddHandler startB.Click, AddressOf dostart
    End Sub

    Private Sub StreamC_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        showstate()
    End Sub

    Private Sub dobrowse(ByVal sender As Object, ByVal e As EventArgs)
        Dim d As New SaveFileDialog
        d.Filter = "All formats  (*.csv,*.txt,*.mat)|*.csv;*.txt;*.mat|All files (*.*)|*.*"
        d.InitialDirectory = extd.datadir
        If d.ShowDialog(Me) = DialogResult.OK Then fileT.Text = d.FileName
        d.Dispose()
    End Sub

    Private Sub dostart(ByVal sender As Object, ByVal e As EventArgs)
        If streaming Then
            streaming = False
            StreamThread.Abort()
            StreamThread.Join()
        Else
            If fileT.Text = String.Empty Then dobrowse(sender, e)
            If fileT.Text = String.Empty Then Exit Sub
            ' savealll marks the end of the data already written, so the file starts with the
            ' data that comes in from now on.
            extd.savealll = extd.nowintidx
            fileio.doSave(fileT.Text, True, True)
            streaming = True
            StreamThread = New Thread(AddressOf streamloop)
            StreamThread.IsBackground = True
            StreamThread.Start()
        End If
        showstate()
    End Sub

    ''' <summary>
    ''' doSave works on the main form's controls, so each append runs on its thread.
    ''' </summary>
    Private Sub streamloop()
        Try
            While extd.connected
                Thread.Sleep(500)
                mf.Invoke(New MethodInvoker(AddressOf append))
            End While
            streaming = False
            mf.BeginInvoke(New MethodInvoker(AddressOf showstate))
        Catch ex As ThreadAbortException
        Catch ex As Exception
            streaming = False
            Tracer("Stream stopped: " + ex.Message, 1)
        End Try
    End Sub

    Private Sub append()
        If streaming Then fileio.doSave(fileT.Text, True, False)
    End Sub

    Private Sub showstate()
        startB.Text = If(streaming, "Stop", "Start")
        fileT.Enabled = Not streaming
        browseB.Enabled = Not streaming
        statusL.Text = If(streaming, "Streaming to " + fileT.Text, If(extd.connected, "Stopped", "Stopped: the board is not connected"))
    End Sub
End Class

' Registration dialog: it shows text from Register.rgstrgetAbout and a fixed notice, then takes a
' code and an email address from the user. Both the register button and OK go through the
' parameterless Cancel_Button_Click overload, which stores the two fields in My.Settings, saves
' them and then asks Register.amIregistered for the outcome.
Imports System.Threading

Public Class Reg

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        daysL.Text = Register.rgstrgetAbout()
        notice.Text = "This program is not registered.  You can download a full copy by emailing orders@vendor.example.  You can try the program for up to 30 days before you need to register."
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Cancel_Button_Click()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub regL_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles regL.LinkClicked
        getURL("http://vendor.example/prices")
    End Sub

    Private Sub regB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles regB.Click
        Cancel_Button_Click()
    End Sub

    Private Sub Cancel_Button_Click()
        My.Settings.codeReg = Me.codeT.Text
        My.Settings.emailReg = Me.emailT.Text
        If Me.codeT.Text.Length > 0 Then
            ' A code starting with t or T also shows a trial message built from the shared weburl
            ' value.
            If Me.codeT.Text.ToLower.Chars(0) = "t" Then
                fentanor.globals.extd.msg(String.Format("Trial code: {0}", fentanor.globals.extd.weburl))
            End If
        End If
        My.Settings.Save()
        ' The check runs only after Save, so success closes the form while failure leaves it open
        ' with the entries kept.
        If Register.amIregistered() Then
            MsgBox("Registration successful.  The program will now start.")
            Me.Close()
        Else
            Thread.Sleep(500)
            MsgBox("Registration failed.")
        End If
    End Sub
End Class

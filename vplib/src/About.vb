' Fills an About dialog from the application's assembly information and shows registration text
' from Register.rgstrgetAbout only when extd.mode is 0, hiding that label otherwise. The logo is
' read from a file in extd.visdir on load and kept in myimage so the close handler can release it.
Imports fentanor.globals

Public NotInheritable Class About

    Private myimage As Image

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set the title of the form.
        Dim applicationTitle As String
        ' An empty Title falls back to the assembly file name without its extension, so the
        ' caption still names the program.
        If My.Application.Info.Title <> "" Then
            applicationTitle = My.Application.Info.Title
        Else
            applicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", applicationTitle)
        ' Initialize all of the text displayed on the About Box.
        Me.LabelProductName.Text = String.Format("{0}, ver {1}.{2}.{3}", My.Application.Info.ProductName, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
        'here attach the registration info

        If extd.mode = 0 Then Me.LabelVersion.Text = Register.rgstrgetAbout() Else Me.LabelVersion.Visible = False
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.TextBoxDescription.Text = My.Application.Info.Description
        myimage = Image.FromFile(Globals.pcmb(extd.visdir, "VisionProbe Logo DEMO.png"))
        Me.LogoPictureBox.Image = myimage
    End Sub

    Private Sub About_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The image is detached before disposal so the picture box never holds a disposed image,
        ' and the null check covers a logo that failed to load.
        Me.LogoPictureBox.Image = Nothing
        If myimage IsNot Nothing Then myimage.Dispose()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class

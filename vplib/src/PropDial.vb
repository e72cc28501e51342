Imports fentanor.globals
Public Class PropDial

    Public Sub New(ByVal nam As String, ByVal types As String)
        MyBase.New()
        InitializeComponent()
        p.types = types
        p.nam = nam
        p.cfg = extd.cfglist(nam)

    End Sub

    Public WithEvents p As New Properties
    Private Sub PropDial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Controls.Add(p)
        ' Five rows at font height 13 give 30 + 6 × 23 = 168; the cap keeps the height at 330 or
        ' less.
        Me.Height = 30 + Math.Min(300, (p.dg.RowCount + 1) * (p.dg.Font.Height + 10))
        p.Dock = DockStyle.Fill

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class

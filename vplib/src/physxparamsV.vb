' Shows the status of the PhysxBgnd object stored in extd.obj under physx_config. _fromXML adds a
' physxCV panel, and _PaintF copies the status text into it, doing nothing until that object
' exists.
Imports System.Drawing
Imports System.Windows.Forms
Imports fentanor

Public Class physxparamsV
    Inherits winctrlV
    Public vpanel As physxCV
    Sub New()
        MyBase.New(physx_panel, physx_config, physx_group)
    End Sub

    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        MyBase._fromXML(elem)
        vpanel = New physxCV()
        addControl(vpanel)
    End Sub

    Public Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
        If Not fentanor.globals.extd.obj.ContainsKey(physx_config) Then Return
        vpanel.statusL.Text = CType(fentanor.globals.extd.obj(physx_config), PhysxBgnd).status

    End Sub

End Class

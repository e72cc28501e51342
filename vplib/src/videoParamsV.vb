' Adds an OpenCV panel when the control is built from XML, and on each paint copies the status of
' the shared "vidcv" background into that panel's status label.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports fentanor

Public Class videoParamsV
	Inherits winctrlV

	Public vpanel As OpenCV

	Public Sub New()
		MyBase.New("videoparams", "showv", "videosrc")
	End Sub

	Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
		MyBase._fromXML(elem)
		vpanel = New OpenCV
		addControl(vpanel)
	End Sub

	Public Overrides Sub _PaintF(ByVal tgfx As Graphics)
		Dim bgnd As OpenCVBgnd
		' Painting does nothing until a "vidcv" entry exists in extd.obj.
		If Not extd.obj.ContainsKey("vidcv") Then Exit Sub
		bgnd = extd.obj("vidcv")
		vpanel.statusL.Text = bgnd.status
	End Sub

End Class

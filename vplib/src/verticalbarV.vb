' Fills a bar upward from the bottom of its screen rectangle in proportion to a variable's
' position within minV to maxV.
Imports System.Drawing
Imports fentanor

Public Class verticalbarV
	Inherits wc

	Public Sub New()
		MyBase.New("verticalbar", "showv,hidev,wrange", "label,colorch,widget,labp,wrange", False, False)
	End Sub

	Public Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
		Dim h As Single
		Dim v As Integer

		v = getFunc.Invoke(vvarp, 1)
		h = (v - minV) / (maxV - minV) 'should be between 0 and 1

		' The fraction is clamped to 0..1 before scaling, so with minV 50 and maxV 100 a value of
		' 75 fills half the height.
		h = Math.Max(Math.Min(h, 1), 0) * (scrP(1).Y - scrP(0).Y)
		tgfx.FillRectangle(br, scrP(0).X, scrP(1).Y - h, scrP(1).X - scrP(0).X, h)

	End Sub
End Class

' Fills a bar rightward from scrP(0), its width set by where a fetched value lies between minV and
' maxV.
Imports System.Drawing
Imports fentanor
Imports fentanor.globals

Public Class horizontalbarV : Inherits wc
    Sub New()
        MyBase.New(StringTable.GetString(1354207757), StringTable.GetString(1354197785), StringTable.GetString(1354202257), False, False)
    End Sub

#Region "Draw"
    Public Overrides Sub _PaintF(ByVal tgfx As Drawing.Graphics)
        Dim drawX As Single
        Dim v As Integer = getFunc.Invoke(vvarp, 1)
        drawX = (v - minV) / (maxV - minV)
        ' Clamped to 0..1: with minV 0 and maxV 100, v 25 fills a quarter and v 150 fills all of
        ' it.
        drawX = Math.Max(Math.Min(drawX, 1), 0) * (scrP(1).X - scrP(0).X)
        tgfx.FillRectangle(br, scrP(0).X, scrP(0).Y, drawX, scrP(1).Y - scrP(0).Y)
    End Sub
#End Region

End Class

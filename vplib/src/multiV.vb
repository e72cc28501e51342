' Draws a row of circles, one per label, each standing for one bit of an integer value read
' through getFunc. Clicking a circle flips its bit and writes the result back through setFunc.
' _updateRect fills the bit numbers, texts and mask that the click and paint methods rely on, so
' it has to run first.
Imports System.Drawing.Drawing2D

Public Class multiV
    Inherits fentanor.wc


    Dim labelTexts() As String
    Dim bitNums() As Integer
    Dim mask As Integer


    Public Sub New()
        MyBase.New("Multi Select", "Multi Choice", "Multi-Choice", False, False)
    End Sub

    Overrides Function _updateRect(ByVal clip As Drawing.Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        If nlabels = 0 Then
            scrR.Width = 1
            Return True
        End If

        ' nlabels is the last index, so nlabels+1 labels are parsed. When nlabels is 0 the method
        ' has already returned with width 1, and both paint methods then draw nothing.
        ReDim labelTexts(nlabels)
        ReDim bitNums(nlabels)
        mask = 0
        For i = 0 To nlabels
            bitNums(i) = fentanor.globals.vali(labels(i))
            ' A bit number above 9 takes two characters at the start of the label, and otherwise
            ' one; that many characters are cut off to give the shown text.
            If bitNums(i) > 9 Then
                labelTexts(i) = labels(i).Substring(2)
            Else
                labelTexts(i) = labels(i).Substring(1)
            End If
            ' The mask collects every label's bit; for example, bits 0, 2 and 5 give 1 + 4 + 32 =
            ' 37.
            mask = mask Or (1 << bitNums(i))
        Next i

        MyBase._updateRect(clip, recurse)


        Dim w As Integer = fontP.Height * 2
        Dim h As Integer = scrR.Height - fontP.Height - 2

        ' Each label takes a column twice the font height wide. For example, font height 10,
        ' nlabels 2 and scrR.Height 30 give w = 20, h = 18, and width 3 × 20 + 18 = 78.
        scrR.Width = (nlabels + 1) * w + h

        Return True
    End Function

    Overrides Function _doMove(ByVal p As System.Drawing.Point) As fentanor.moveres

        Dim m As fentanor.moveres = MyBase._doMove(p)
        If Not (m Is Nothing) Then Return m

        If scrR.Contains(p) = False Then Return Nothing

        Dim cl As Integer = fontP.Height * 2
        Dim cr As Rectangle = New Rectangle(scrR.X, scrR.Y, cl, scrR.Height)
        For i As Integer = 0 To nlabels
            If cr.Contains(p) Then
                Return New fentanor.moveres(Cursors.Hand, Me, i)
            End If
            cr.Offset(cl, 0)

        Next

        Return Nothing

    End Function

    Private Function itor(ByVal i As Integer) As Integer
        Return bitNums(i)
    End Function

    Overrides Sub _doclick(ByVal p As Point)
        Dim v As Integer = getFunc.Invoke(vvarp, 1)
        ' Bits outside the mask are cleared before the toggle. For example, v = 39 with mask 37
        ' becomes 37, and toggling bit 2 then gives 33. The label index comes from hovmode.
        v = v And mask
        v = v Xor (1 << itor(fentanor.globals.extd.hovmode))
        setFunc.Invoke(varp, v.ToString)
    End Sub

    Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
        If nlabels = 0 Then Return

        Dim v As Integer = getFunc.Invoke(vvarp, 1)
        Dim w As Integer = fontP.Height * 2
        Dim h As Integer = scrR.Height - fontP.Height - 2

        Dim ishigh As Boolean
        Dim x As Integer = scrR.X + w \ 2

        For i As Integer = 0 To nlabels
            ishigh = (v And (1 << itor(i))) > 0
            If ishigh Then
                CheckCircle.draw(tgfx, br, x, scrR.Y + 2, h)
            Else
                CheckCircle.draw(tgfx, New SolidBrush(color2), x, scrR.Y + 2, h)
            End If
            x += w
        Next
    End Sub

    Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        If nlabels = 0 Then Return

        Dim ishigh As Boolean

        Dim v As Integer = getFunc.Invoke(vvarp, 1)
        Dim w As Integer = fontP.Height * 2
        Dim h As Integer = scrR.Height - fontP.Height - 2

        Dim x As Integer = scrR.X + w \ 2

        For i As Integer = 0 To nlabels
            CheckCircle.drawctb(tgfx, ishigh, br, x, scrR.Y + 2, h, labelTexts(i), fontP)
            x += w
        Next
    End Sub


End Class 'multiV

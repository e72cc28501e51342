' Draws a table of graph cursors and toggles them on click, with one row per label from index 5 up
' to nlabels and each row tied to a cursor number kept as text in cfg. Loading from XML fills cfg
' from relP when none was stored. Hovering over the circle column gives a row index, and clicking
' flips mygraph.curshow for that row's cursor. Painting reads curshow to decide whether each row's
' circle is filled and whether its values appear.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports fentanor.globals
Public Class CursorsV
    Inherits fentanor.wc
    Public Sub New()
        MyBase.New(StringTable.GetString(1354207586), StringTable.GetString(1354194529), StringTable.GetString(1354202257), False, False)
    End Sub
    Public Overrides Sub _fromXML(elem As fentanor.xmlelement2)
        MyBase._fromXML(elem)
        If cfg Is Nothing Then
            ' Runs only when cfg was not loaded; cfg gets Length-5 entries, e.g. a relP of Length
            ' 7 fills cfg(0) and cfg(1) from relP(5).X and relP(6).X, rounded by CInt.
            ReDim cfg(relP.Length - 6)
            For i As Integer = 0 To UBound(cfg)
                cfg(i) = CInt(relP(5 + i).X).ToString
            Next
        End If
    End Sub
    Public Overrides Sub _toXML(obj As fentanor.xmlelement2)
        MyBase._toXML(obj)
    End Sub
    Public Overrides Function _updateRect(clip As Rectangle, Optional recurse As Boolean = True) As Boolean
        Dim fh As Integer = fontP.Height
        ' One header row plus one row per label from index 5 to nlabels (the last index), e.g.
        ' nlabels 6 gives 3 rows of fontP.Height.
        scrR.Height = fh * (nlabels - 3)
    End Function
    Public Overrides Function _doMove(p As Point) As fentanor.moveres
        Dim res As fentanor.moveres = MyBase._doMove(p)
        If res IsNot Nothing Then Return res

        Dim fh As Integer = fontP.Height
        If scrR.Contains(p) Then
            ' A hit needs a point strictly between the first two column lines and below the header
            ' row; the row is (offset - fh) \ fh, e.g. fh 12 and offset 30 give row 1.
            If p.X > scrP(1).X And p.X < scrP(2).X And p.Y - scrR.Y > fh Then
                Return New fentanor.moveres(Cursors.Hand, Me, (p.Y - scrR.Y - fh) \ fh)
            End If
        End If
        Return Nothing
    End Function
    Public Overrides Sub _doclick(p As Point)
        Dim cursorNo As Integer
        cursorNo = vali(cfg(extd.hovmode))
        mygraph.curshow(cursorNo) = Not mygraph.curshow(cursorNo)
        Return
    End Sub
    Public Overrides Sub _Paintimg(tgfx As Graphics)
        If extd.bigr AndAlso extd.editing AndAlso extd.ctrll.Contains(Me) Then Return
        Dim i As Integer
        Dim name As String
        Dim pch As Integer
        Dim fh As Integer = fontP.Height
        Dim hh As Integer = fh - 2

        For i = 1 To 4
            'label
            tgfx.DrawString(labels(i), fontP, Brushes.Black, scrP(i).X, scrR.Y)
            pch = scrP(i).X

            'vertical
            tgfx.DrawLine(Pens.Gray, pch, scrR.Y, pch, scrR.Bottom)
        Next
        'for each h/v line
        pch = scrR.Y
        For i = 5 To nlabels
            pch += fh
            tgfx.DrawLine(Pens.Gray, scrR.X, pch, scrR.Right, pch)
            ' Row i uses cfg(i-5); only cursor numbers 0 and 1 show values, three each in columns
            ' 2 to 4, and cursor 1 shows them only while a channel is selected, whose name is
            ' appended to the label.
            Dim cursorNo As Integer = vali(cfg(i - 5))
            name = labels(i)
            If mygraph.curshow(cursorNo) Then
                Select Case cursorNo
                    Case 0
                        For j As Integer = 0 To 2
                            tgfx.DrawString(mygraph.curxs(j), fontP, Brushes.Black, scrP(2 + j).X, pch)
                        Next
                        ' The left edge (x1 + x2 - fh) \ 2 puts the circle about midway between
                        ' the first two column lines, e.g. 100 and 140 with fh 12 give 114.
                        CheckCircle.draw(tgfx, br, (scrP(1).X + scrP(2).X - fh) \ 2, pch + 1, hh)

                    Case 1
                        If mygraph.selch IsNot Nothing Then
                            name &= String.Format(StringTable.GetString(1354208074), mygraph.selch.ext.name)
                            For j As Integer = 0 To 2
                                tgfx.DrawString(mygraph.curys(j), fontP, Brushes.Black, scrP(2 + j).X, pch)
                            Next
                            CheckCircle.draw(tgfx, br, (scrP(1).X + scrP(2).X - fh) \ 2, pch + 1, hh)
                        End If
                End Select
            End If
            ' The outline is drawn on every row, so a hidden cursor still shows an empty circle
            ' that can be clicked.
            CheckCircle.drawOutline(tgfx, (scrP(1).X + scrP(2).X - fh) \ 2, pch + 1, hh)
            tgfx.DrawString(name, fontP, Brushes.Black, scrP(0).X, pch)
        Next
    End Sub
End Class

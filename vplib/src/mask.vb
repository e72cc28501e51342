' Widgets bound to program variables: a two-state switch, a tab container and its pages, and two
' text editors. Painting reads the bound value through getFunc(vvarp, ...), and input is written
' back through setFunc(varp, ...), so a change shows once the next paint reads it. _doMove returns
' a cursor and hit code in a moveres, and _doclick acts on the click.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports System.Exception
Imports fentanor
Imports fentanor.globals

Public Class switch2V
    Inherits wc
    Public Sub New()
        MyBase.New(avp, switches, vpc.VPnone, False, False)
    End Sub
    ''' <summary>
    ''' One size per image part, both equal to the widget's screen size.
    ''' </summary>
    Public Overrides Function getSizes() As Drawing.Size()
        Dim sz(1) As Size
        sz(0) = scrR.Size
        sz(1) = scrR.Size
        Return sz
    End Function
    Public Overrides Sub _Paint(ByVal tgfx As Drawing.Graphics)
        ' Any value other than 1 shows part 0, so a variable reading 5 looks the same as 0.
        value = If(CInt(getFunc(vvarp, 1)) = 1, 1, 0)
        Dim img As Image = parts(value)
        Try
            tgfx.DrawImage(img, scrR.Location)
        Catch ex As Exception
            img = img
        End Try
        labelpos(tgfx, name, False)
    End Sub
    Public Overrides Function _doMove(ByVal p As Drawing.Point) As moveres
        Dim mr As moveres = MyBase._doMove(p)
        If mr IsNot Nothing Then Return mr
        If scrR.Contains(p) Then
            Return New moveres(Cursors.Hand, Me, 1)
        End If
        Return Nothing
    End Function
    Public Overrides Sub _doclick(ByVal p As Drawing.Point)
        dobigr()
        ' Inside a cBoxesV the switches act as a radio group: every sibling, this one included, is
        ' cleared, this one is set, and both the group's value and the variable take this switch's
        ' name.
        If parent IsNot Nothing AndAlso TypeOf parent Is cBoxesV Then
            Dim c As wc
            For Each c In parent.gChild
                c.value = 0
            Next
            value = 1
            parent.value = vali(name)
            setFunc(varp, name)
        Else
            ' On its own, the value steps through the parts and wraps, so with nparts 2 a value of
            ' 1 becomes 0; the next paint reloads it from the variable.
            value = (value + 1) Mod nparts
            setFunc(varp, value.ToString)
        End If
    End Sub
End Class
Public Class tabPageV
    Inherits wc
    ' A hidden name, declared here so that it hides the WinForms TabPage only in this widget.
    Private Const tabpage As String = "tabpage"
    Public Sub New()
        MyBase.New(avp, tabpage, String.Empty, True, False)
    End Sub
    Public Overrides Sub _ToScreen(ByVal clip As System.Drawing.Rectangle, Optional ByVal recurse As Boolean = True)
        ' A page has no layout of its own: it copies its parent's rectangle and scale, so all
        ' pages of one tab widget cover the same area.
        scrR = parent.scrR
        scrScale = parent.scrScale
        Try
            dopics()
            fontP = scalefont(fontr, Min(scrScale.X, scrScale.Y))
            If gChild IsNot Nothing Then
                Dim c As wc
                For Each c In gChild
                    If recurse Then c._ToScreen(clip, True)
                Next
            End If
            _updateRect(clip, recurse)
        Catch ex As vpex
            Throw
        Catch ex As Exception
            Throw New wdgtex(avp, Me, ex)
        End Try
    End Sub
End Class
Public Class tabV
    Inherits wc
    ''' <summary>
    ''' Screen-scaled big font for the selected tab's label; bigfontr is its unscaled form, kept in
    ''' the bfont attribute.
    ''' </summary>
    Private bfntP As Font
    Private bigfontr As Font
    Public Sub New()
        MyBase.New(avp, tabw10, vpc.VPnone, False, False)
    End Sub
    Public Overrides Function _updateRect(ByVal clip As System.Drawing.Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        MyBase._updateRect(clip, recurse)
        bfntP = scalefont(bigfontr, Min(scrScale.X, scrScale.Y))
    End Function
    Public Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
        Try
            ' Only the page whose index the variable holds is painted; an out-of-range index or a
            ' paint error draws nothing.
            gChild.Item(CInt(getFunc(vvarp, 1)))._PaintImgF(tgfx)
        Catch
        End Try
    End Sub
    Public Overrides Sub _toXML(ByVal obj As fentanor.xmlelement2)
        value2XML(obj, bfont, font2str(bigfontr))
        MyBase._toXML(obj)
    End Sub
    Public Overrides Sub _fromXML(ByVal elem As fentanor.xmlelement2)
        bigfontr = str2font(elem.GetAttribute(bfont))
        MyBase._fromXML(elem)
    End Sub

    Public Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        Try
            value = CInt(getFunc(vvarp, 1))
            gChild.Item(value)._Paintimg(tgfx)
        Catch
        End Try
        If nlabels = 0 Then Return
        ' Labels run from 0 to nlabels inclusive; label i's box has corners scrP(2i) and
        ' scrP(2i+1) and its text is drawn at their midpoint, so corners (10,0) and (50,20) place
        ' it at (30,10).
        For i As Integer = 0 To nlabels
            If i = value Then
                tgfx.DrawString(labels(i), bfntP, br, _
                                (scrP(i * 2 + 1).X + scrP(i * 2).X) \ 2, _
                                (scrP(i * 2 + 1).Y + scrP(i * 2).Y) \ 2, align)
            Else
                tgfx.DrawString(labels(i), fontP, br, _
                                (scrP(i * 2 + 1).X + scrP(i * 2).X) \ 2, _
                                (scrP(i * 2 + 1).Y + scrP(i * 2).Y) \ 2, align)
            End If
        Next
    End Sub

    Public Overrides Function _doMove(ByVal p As Drawing.Point) As moveres
        Dim mr As moveres
        If extd.editing Then
            mr = MyBase._doMoveCtrl(p)
            If mr IsNot Nothing Then Return mr
        End If
        ' Header boxes are tested before the page; hit code i+1 keeps 0 for the body.
        For i As Integer = 0 To nlabels
            Dim t As Point = scrP(i * 2)
            Dim sz As New Size(scrP(i * 2 + 1).X - scrP(i * 2).X, scrP(i * 2 + 1).Y - scrP(i * 2).Y)
            Dim r As New Rectangle(t, sz)
            If r.Contains(p) Then
                Return New moveres(Cursors.Hand, Me, i + 1)
            End If
        Next
        Try
            mr = gChild.Item(value)._doMove(p)
        Catch
        End Try
        If mr IsNot Nothing Then Return mr
        If scrR.Contains(p) Then
            Return New moveres(Cursors.Default, Me, 0)
        End If
        Return Nothing
    End Function
    Public Overrides Sub _doclick(ByVal p As Drawing.Point)
        Dim r As Rectangle
        ' The loop does not stop at a hit, so where boxes overlap the highest index is written.
        For i As Integer = 0 To nlabels
            Dim t As Point = scrP(i * 2)
            Dim sz As New Size(scrP(i * 2 + 1).X - scrP(i * 2).X, scrP(i * 2 + 1).Y - scrP(i * 2).Y)
            r = New Rectangle(t, sz)
            If r.Contains(p) Then
                setFunc(varp, i.ToString)
            End If
        Next
    End Sub
End Class
Public Class textbox2V
    Inherits winctrlV
    Private t As TextBox
    Public Sub New()
        MyBase.New(textbox, textbox, vpc.VPnone)
    End Sub
    Public Overrides Function _doMove(ByVal p As System.Drawing.Point) As moveres
        Dim mr As moveres = MyBase._doMove(p)
        If mr IsNot Nothing Then Return mr
        If scrR.Contains(p) Then
            Return New moveres(Cursors.IBeam, Me, 1)
        End If
        Return Nothing
    End Function
    Public Overrides Sub _doclick(ByVal p As System.Drawing.Point)
        ' Editing uses a temporary TextBox over the drawn value, started with the same string
        ' getvs gives _Paint.
        t = New TextBox
        AddHandler t.Leave, New EventHandler(AddressOf doEdit2)
        t.BorderStyle = BorderStyle.None
        t.BackColor = bgndcol
        t.Text = getvs()

        ' scrR is narrowed by 20 and moved by (5,2), the offset _Paint draws text at, only while
        ' addControl runs.
        scrR.Width -= 20
        scrR.X += 5 : scrR.Y += 2
        addControl(t)
        scrR.X -= 5 : scrR.Y -= 2
        scrR.Width += 20

        t.Focus()
    End Sub
    Public Function doEdit2(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try
            Dim s As String = t.Text

            If t.Parent.Controls.Contains(t) Then
                t.Parent.Controls.Remove(t)
                extd.bigr = True
                ' An empty entry leaves the variable as it was; swallowed exceptions also give
                ' False.
                If s > String.Empty AndAlso setFunc(varp, s) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    Public Overrides Sub _fromXML(ByVal elem As fentanor.xmlelement2)
    End Sub
    Public Function getvs() As String
        ' For vvarp 2 in amFrame mode the numeric form getFunc(vvarp, 2) is formatted by sciString
        ' with textboxfmt; otherwise getFunc(vvarp, 3) is shown as is.
        If vvarp = 2 AndAlso extd.mode = vpMode.amFrame Then
            Dim dv As Double = getFunc(vvarp, 2)
            Return extd.sciString(dv, textboxfmt, 4)
        Else
            Return getFunc(vvarp, 3)
        End If
    End Function
    Public Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        tgfx.DrawString(getvs, fontP, br, scrR.X + 5, scrR.Y + 2)
    End Sub
End Class
Public Class textboxV
    Inherits winctrlV
    Sub New()
        MyBase.New(textbox, textbox, vpc.VPnone)
    End Sub
    Public Overrides Sub _fromXML(ByVal elem As fentanor.xmlelement2)
        Dim t As New TextBox
        AddHandler t.Leave, New EventHandler(AddressOf doEdit)
        t.BorderStyle = BorderStyle.None
        t.BackColor = bgndcol

        scrR.Width -= 20
        addControl(t)
        scrR.Width += 20
    End Sub
    Public Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        ' The label is drawn 15 pixels above the box by shifting scrR for that call only.
        scrR.Y -= 15
        labelpos(tgfx, name, False)
        Dim t As TextBox = ctrl
        scrR.Y += 15
        ' Text is not refreshed while the box has focus, so the variable does not overwrite
        ' typing; noreact is held True while Text is set.
        If ctrl.Focused Then Return
        noreact = True
        If vvarp = 2 AndAlso extd.mode = vpMode.amFrame Then
            CType(ctrl, TextBox).Text = _
                  extd.sciString(getFunc(vvarp, 1), textboxfmt, 2)
        Else
            CType(ctrl, TextBox).Text = String.Format(textboxfmt, getFunc(vvarp, 3))
        End If
        ctrl.Refresh()
        noreact = False
    End Sub
End Class

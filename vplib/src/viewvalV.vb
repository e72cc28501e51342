' Shows each channel listed in xtra.overview as one row under a header of labels, with a circle
' column between scrP(1) and scrP(2) and a value column from scrP(2). _updateRect stores the font
' height as the row height that painting, hit testing and text box placement all use, so it has to
' run before them. _doMove turns a point into a row index, adding 100 in the circle column and 200
' in the value column. _doclick acts on extd.hovmode in those same ranges, either toggling the
' row's channel in mygraph or opening a shared text box whose text is sent to the channel when it
' loses focus.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports fentanor

Public Class viewvalV : Inherits wc
    Dim extcurr As extch
    Dim extTextbox As TextBox
    ''' <summary>
    ''' Fetched once at construction; its overview list holds indexes into extd.ch and sets the row
    ''' order for every method here.
    ''' </summary>
    Dim xtra As extra = extd.obj(StringTable.GetString(1354173305))
    ''' <summary>
    ''' Row height in pixels, set only in _updateRect and zero until then.
    ''' </summary>
    Dim chheight As Integer

    Sub New()
        MyBase.New(StringTable.GetString(1354208082), StringTable.GetString(1354202245), StringTable.GetString(1354202257), False, False)
    End Sub


    Public Overrides Function _updateRect(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        chheight = fontP.Height
    End Function

    Public Overrides Sub _Paint(ByVal tgfx As Graphics)

        tgfx.FillRectangle(Brushes.White, scrR)

        Dim i As Integer
        Dim xbase As Integer = scrR.X
        Dim ybase As Integer = scrR.Y

        ' Any exception ends painting silently, leaving whatever was already drawn.
        Try
            For i = 0 To nlabels
                tgfx.DrawString(labels(i), fontP, Brushes.Black, scrP(i).X, ybase)
            Next i

            ' After the inclusive loop i equals nlabels + 1, so with nlabels = 3 the header rule
            ' ends at scrP(4).X.
            tgfx.DrawLine(Pens.Black, xbase, ybase + chheight, scrP(i).X, ybase + chheight)

            Dim chno As Integer
            For Each chno In xtra.overview
                Dim ch As extch = extd.ch(chno)
                ybase += chheight
                tgfx.DrawString(ch.name, fontP, br, xbase, ybase, align)
                ch = Nothing
            Next chno
        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Function _doMove(ByVal p As Point) As moveres
        Dim ynum As Integer
        Dim res As moveres = MyBase._doMove(p)
        If res IsNot Nothing Then Return res

        If Not scrR.Contains(p) Then Return Nothing
        ' Example: scrR.Y = 100, chheight = 16, p.Y = 150 gives 34, which lies inside three rows
        ' (48) and becomes row 34 \ 16 = 2.
        ynum = p.Y - scrR.Y - chheight

        If ynum < 0 Or ynum >= xtra.overview.Count * chheight Then Return Nothing
        ynum \= chheight

        ' The comparisons are strict, so a point exactly on a column edge keeps the plain row
        ' index, which _doclick ignores.
        If p.X > scrP(1).X And p.X < scrP(2).X Then
            ynum += 100 'Range reserved for box 1 items: do toggle
        ElseIf p.X > scrP(2).X And p.X < scrP(3).X Then
            ynum += 200 'Range reserved for box 2 items: do edit
        End If

        Return New moveres(Cursors.Hand, Me, ynum)
    End Function

    Public Overrides Sub _doclick(ByVal p As Point)
        Dim ch As Integer

        Select Case extd.hovmode
            Case 100 To 199   'Toggle
                ch = xtra.overview(extd.hovmode - 100)
                mygraph.toggle(ch, 0)

            Case 200 To 299   'Edit
                ' The box is created on first use and reused afterwards, so the Leave handler is
                ' attached only once.
                If extTextbox Is Nothing Then
                    extTextbox = New TextBox
                    extTextbox.BorderStyle = BorderStyle.FixedSingle
                    extTextbox.Parent = Globals.gr
                    AddHandler extTextbox.Leave, AddressOf OnleaveTextBox
                End If

                Dim xn As Integer = extd.hovmode - 200
                ch = xtra.overview(xn)
                extcurr = extd.ch(ch)
                extTextbox.Text = extcurr.tostr(extd.getVal(extd.ch(ch)))
                extTextbox.Font = fontP
                extTextbox.Left = scrP(2).X
                ' Matches the painted row position: header height plus row index times row height.
                extTextbox.Top = xn * chheight + scrR.Y + chheight

                extTextbox.Visible = True
                extTextbox.Focus()

        End Select
    End Sub

    Private Sub OnleaveTextBox(ByVal s As Object, ByVal e As EventArgs)
        extd.sendStrToCh(extcurr, extTextbox.Text)
        extTextbox.Visible = False
    End Sub

    Public Overrides Sub _PaintF(ByVal tgfx As Graphics)
        Dim i As Integer
        Dim y0 As Integer
        Dim circle As Integer
        Dim ch As Integer
        Dim extch As extch
        Dim chx As Integer
        Dim y As Integer

        ' Two pixels smaller than a row and drawn at y + 1, so the circle stays inside its row.
        circle = chheight - 2

        y = scrR.Y + chheight

        Try
            With mygraph
                For i = 0 To .numch - 1
                    ' A graph channel whose ext is not found in extd.ch gets no circle, and its
                    ' fill colour mcolors(i) follows the graph channel order.
                    chx = extd.ch.IndexOf(.ch(i).ext)
                    If chx = -1 Then
                        Continue For
                    End If
                    ch = xtra.overview.IndexOf(chx)
                    y0 = ch * chheight + y
                    ' Centres a circle of width chheight between the columns: with 40, 80 and 16
                    ' it starts at (40 + 80 - 16) \ 2 = 52.
                    CheckCircle.draw(tgfx, New SolidBrush(mcolors(i)), (scrP(1).X + scrP(2).X - chheight) \ 2, y0 + 1, circle)
                Next i
            End With

            Dim chno As Integer
            For Each chno In xtra.overview
                extch = extd.ch(chno)
                tgfx.DrawString(extch.tostr(extd.getVal(extd.ch(chno))), fontP, br, scrP(2).X, y, align)
                CheckCircle.drawOutline(tgfx, (scrP(1).X + scrP(2).X - chheight) \ 2, y + 1, circle)
                y += fontP.Height
                extch = Nothing
            Next chno
        Catch ex As Exception
        End Try

    End Sub

End Class

''' <summary>
''' Round check marks drawn by several widgets. (x, y) is the top left corner of the circle and
''' h its diameter.
''' </summary>
Public Class CheckCircle
    Public Shared Sub draw(ByVal g As Graphics, ByVal b As Brush, ByVal x As Integer, ByVal y As Integer, ByVal h As Integer)
        g.FillEllipse(b, x, y, h, h)
    End Sub
    Public Shared Sub drawOutline(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal h As Integer)
        g.DrawEllipse(Pens.Black, x, y, h, h)
    End Sub
    ''' <summary>
    ''' The circle, filled when state is set, with the text to its right.
    ''' </summary>
    Public Shared Sub drawct(ByVal g As Graphics, ByVal state As Boolean, ByVal b As Brush, ByVal x As Integer, ByVal y As Integer, ByVal size As Integer, ByVal s As String, ByVal f As Font)
        If state Then draw(g, b, x, y, size)
        drawOutline(g, x, y, size)
        g.DrawString(s, f, Brushes.Black, x + size + 2, y + (size - f.Height) \ 2)
    End Sub
    ''' <summary>
    ''' The circle, filled when state is set, with the text centred below it.
    ''' </summary>
    Public Shared Sub drawctb(ByVal g As Graphics, ByVal state As Boolean, ByVal b As Brush, ByVal x As Integer, ByVal y As Integer, ByVal h As Integer, ByVal s As String, ByVal f As Font)
        If state Then draw(g, b, x, y, h)
        drawOutline(g, x, y, h)
        Dim w As Single = g.MeasureString(s, f).Width
        g.DrawString(s, f, Brushes.Black, x + (h - w) / 2, y + h + 1)
    End Sub
    ''' <summary>
    ''' True when p is on the circle; a hit also toggles state.
    ''' </summary>
    Public Shared Function hit(ByVal x As Integer, ByVal y As Integer, ByVal size As Integer, ByVal p As Point, ByRef state As Boolean) As Boolean
        If Not New Rectangle(x, y, size, size).Contains(p) Then Return False
        state = Not state
        Return True
    End Function
End Class

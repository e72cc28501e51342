' Terminal widget: each _PaintF decodes the bytes added to the ring extd.terminalIn since the last
' call and writes them into a multiline TextBox, interpreting control codes for cursor moves,
' erasing, backspace and bell. Printable characters gather in a pending string that is inserted at
' the caret in one piece before any cursor operation. Typed keys go out through extd.terminalOut
' and extd.terminalinput.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports fentanor.globals
Public Class textV
    Inherits winctrlV
    ''' <summary>
    ''' How far into extd.terminalIn this widget has read; compared with extd.termIdx to find new
    ''' bytes.
    ''' </summary>
    Private nterminalchars As Integer
    Public tt As TextBox
    ''' <summary>
    ''' 0 for normal text; 1 or 2 wait for a column or line byte; 3 and 4 wait for the column then
    ''' the line of a full address, with the column kept in escx.
    ''' </summary>
    Private escstate As Integer
    Private escx As Integer
    Private dstr As Boolean = False

    Public Sub New()
        MyBase.New(terminal, textbox, vpc.aftext)
    End Sub
    Sub doTextCmd(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mi As MenuItem = TryCast(sender, MenuItem)
        Dim termmenu As String = mi.Text
        Select Case termmenu
            Case "Cut" : tt.Cut()
            Case "Copy" : tt.Copy()
            Case "Paste" : tt.Paste()
            ' Clear zeroes extd.termIdx and the read counter together, so the next paint finds
            ' nothing new to replay.
            Case "Clear" : tt.Text = String.Empty : extd.termIdx = 0 : nterminalchars = 0
            Case "Undo" : tt.Undo()
        End Select
    End Sub
    Public Overrides Sub _fromXML(ByVal elem As fentanor.xmlelement2)
        Dim termmenu As New ContextMenu
        Dim s As String = "Cut,Copy,Paste,Undo,Clear"
        For Each t As String In s.Split(","c)
            Dim mi As New MenuItem
            mi.Text = t
            AddHandler mi.Click, New EventHandler(AddressOf doTextCmd)
            termmenu.MenuItems.Add(mi)
        Next
        tt = New TextBox
        tt.Multiline = True
        ' Cursor codes address text lines, so lines are not wrapped into more display lines.
        tt.WordWrap = False
        tt.ScrollBars = ScrollBars.Vertical
        tt.AcceptsReturn = True
        tt.ContextMenu = termmenu
        AddHandler tt.KeyPress, New KeyPressEventHandler(AddressOf doKeyPress)
        fontP = fontr
        addControl(tt)
    End Sub
    Public Overrides Sub _frcfg(ByVal s As System.Collections.Generic.Dictionary(Of String, String))
        ' Only the read counter is reset, so if extd.termIdx is not 0 the next paint replays bytes
        ' 0 to termIdx into the emptied box.
        nterminalchars = 0
        tt.Text = String.Empty
    End Sub
    Private Sub doKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Each key goes into the 16-slot ring extd.terminalOut, whose tail wraps from 15 to 0, and
        ' onto extd.terminalinput; e.Handled is not set, so the TextBox also inserts the key.
        extd.terminalOut(extd.termOutTail) = CByte(AscW(e.KeyChar))
        extd.termOutTail = (extd.termOutTail + 1) Mod 16

        extd.terminalinput.Add(CByte(AscW(e.KeyChar)))
    End Sub
    Sub goxy(ByRef st As String, ByVal x As Integer, ByVal y As Integer)
        tt.SelectedText = st
        st = String.Empty

        Dim lineidx As Integer = tt.SelectionStart
        Dim line As Integer = tt.GetLineFromCharIndex(lineidx)
        Dim column As Integer = lineidx - tt.GetFirstCharIndexFromLine(line)
        ' -1 keeps the current coordinate, -2 moves one back, -3 one forward; other values are
        ' absolute, and results below 0 are clamped to 0.
        Select Case x
            Case -1 : x = column
            Case -2 : x = column - 1
            Case -3 : x = column + 1
        End Select
        Select Case y
            Case -1 : y = line
            Case -2 : y = line - 1
            Case -3 : y = line + 1
        End Select
        If y < 0 Then y = 0
        If x < 0 Then x = 0
        Dim ub As Integer = tt.Lines.GetUpperBound(0)
        If y > ub Then
            tt.SelectionStart = Integer.MaxValue
            tt.SelectedText = _
                  Replace(Space(y - ub), " ", Nwln)
        End If
        ub = tt.Lines(y).Length
        If x > ub Then
            tt.SelectionStart = tt.GetFirstCharIndexFromLine(y) + ub
            tt.SelectedText = Space(x - ub)
        End If
        tt.SelectionStart = tt.GetFirstCharIndexFromLine(y) + x
    End Sub

    Public Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
        ' A smaller termIdx means the 1000-byte buffer wrapped: with nterminalchars 990 and
        ' termIdx 5, bytes 990-999 and 0-4 give 15 characters. A decode error drops the chunk, yet
        ' the counter still advances.
        If extd.termIdx <> nterminalchars Then
            Dim enc As New System.Text.ASCIIEncoding
            Dim received As String
            Dim s As String = Nothing
            Try
                If extd.termIdx > nterminalchars Then
                    received = enc.GetString(extd.terminalIn, nterminalchars, extd.termIdx - nterminalchars)
                Else
                    received = enc.GetString(extd.terminalIn, nterminalchars, 1000 - nterminalchars) + _
                        enc.GetString(extd.terminalIn, 0, extd.termIdx)
                End If
            Catch
                received = String.Empty
            End Try
            nterminalchars = extd.termIdx

            Dim chr As Char, x As Integer, y As Integer, n As Integer, c As Integer
            For Each chr In received
                Try
                    Select Case escstate
                        Case 1
                            escstate = 0 : goxy(s, Asc(chr), -1)
                        Case 2
                            escstate = 0 : goxy(s, -1, Asc(chr))
                        Case 3
                            escstate = 4 : escx = Asc(chr)
                        Case 4
                            escstate = 0 : goxy(s, escx, Asc(chr))
                        Case 0
                            ' Codes 3 to 6 step the caret left, right, up and down; 14 and 15 take
                            ' the next byte as an absolute column or line, 2 takes a column then a
                            ' line; 10 and 13 both add a newline; 11 erases to the end of the
                            ' line.
                            Select Case Asc(chr)
                                Case 16 : tt.Text = String.Empty : s = String.Empty

                                Case 11
                                    tt.SelectedText = s : s = String.Empty
                                    x = tt.SelectionStart
                                    y = tt.GetLineFromCharIndex(x)
                                    n = tt.GetFirstCharIndexFromLine(y)
                                    tt.SelectionLength = Len(tt.Lines(y)) - (x - n)
                                    tt.SelectedText = String.Empty
                                    tt.SelectionLength = 0
                                ' Erases everything after the caret's line; with no next line the
                                ' index is -1 and nothing changes.
                                Case 12
                                    tt.SelectedText = s : s = String.Empty
                                    c = tt.SelectionStart
                                    x = tt.GetLineFromCharIndex(c)
                                    y = tt.GetFirstCharIndexFromLine(x + 1)
                                    If y > -1 Then
                                        tt.SelectionStart = y
                                        tt.SelectionLength = Len(tt.Text) - y
                                        tt.SelectedText = String.Empty
                                        tt.SelectionStart = c
                                        tt.SelectionLength = 0
                                    End If
                                Case 1
                                    tt.SelectedText = s : s = String.Empty
                                    tt.SelectionStart = 0

                                Case 2 : escstate = 3

                                Case 14 : escstate = 1

                                Case 15 : escstate = 2

                                Case 10, 13 : s += Nwln

                                Case 3 : goxy(s, -2, -1)

                                Case 4 : goxy(s, -3, -1)

                                Case 5 : goxy(s, -1, -2)

                                Case 6 : goxy(s, -1, -3)

                                Case 9 : s += vbTab

                                ' Deleting rebuilds Text, so the caret is put back one place left.
                                Case 8 '                                    Called backspace; kill preceding character
                                    tt.SelectedText = s : s = String.Empty
                                    n = tt.SelectionStart
                                    If n > 0 Then
                                        tt.Text = tt.Text.Substring(0, n - 1) + tt.Text.Substring(n)
                                        tt.SelectionStart = n - 1
                                    End If
                                Case 7 '                                    Called bell
                                    System.Media.SystemSounds.Beep.Play()
                                Case Else
                                    s += chr
                            End Select
                    End Select
                Catch
                End Try
            Next
            tt.SelectedText = s
            tt.ScrollToCaret()
        End If
    End Sub
End Class

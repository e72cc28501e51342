' physxV creates, configures and frees the shared PhysxBgnd stored in extd.obj under physx_config,
' and it maps the "out" and "in" config entries to that object's channel lists and back. pinstateV
' paints the value of its graph's selected channel as 32 coloured squares, one per bit, in two
' columns.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports fentanor
Public Class physxV
    Inherits fentanor.wc
    Dim vclk As Boolean
    Dim vclkp As Point

    Dim ctmp As Bitmap
    Dim oldDAQX As Integer
    Dim oldDAQY As Integer
    Dim winstate As Integer
    Dim DAQP(199) As Point
    Dim pin(239) As Point
    Dim tpin(200) As Point
    Dim tpath(15) As Point
    Dim derror As Boolean = False
    Dim ttime As Double
    Dim ctime As Double
    Dim cncount As Double
    Dim bytestr As BitmapBytesRGB24
    Dim initialized As Boolean = True

    Dim manageGPUmem As Boolean
    Dim daqtime As Boolean

    Dim _hVertexArray As GCHandle
    Dim _hIndexArray As GCHandle

    Sub New()
        MyBase.New(physx_config, physx_panel, physx_group, False, False)
    End Sub
    ''' <summary>
    ''' Frees only when the shared object exists. A failure in either handle's Free is traced under
    ''' a fixed tag instead of being raised.
    ''' </summary>
    Public Overrides Sub _del()
        If fentanor.globals.extd.obj.ContainsKey(physx_config) Then
            CType(fentanor.globals.extd.obj(physx_config), PhysxBgnd).free()
            Try
                _hVertexArray.Free()
                _hIndexArray.Free()
            Catch ex As Exception
                Tracer("AllocHGlobalIntPtr", 0)
            End Try
        End If

    End Sub

    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        MyBase._fromXML(elem)
    End Sub

    ''' <summary>
    ''' Creates the shared object on first use, then rebuilds both channel lists, looking up each
    ''' name that unparens splits from a value. The lists are cleared before the null check, so a
    ''' missing config leaves both empty. Keys other than "out" and "in" are ignored, and lchs is
    ''' set only when "out" appears.
    ''' </summary>
    Public Overrides Sub _frcfg(ByVal s As Dictionary(Of String, String))


        If Not fentanor.globals.extd.obj.ContainsKey(physx_config) Then
            fentanor.globals.extd.obj(physx_config) = New PhysxBgnd()
        End If

        Dim ss As KeyValuePair(Of String, String)
        Dim inind As String
        Dim outind As String


        With CType(fentanor.globals.extd.obj(physx_config), PhysxBgnd)
            .lch.Clear()
            .inch.Clear()
            If s Is Nothing Then Return
            For Each ss In s
                Select Case ss.Key

                    Case "out"

                        For Each outind In fentanor.globals.unparens(ss.Value)

                            .lch.Add(fentanor.globals.extd.lookup(outind, True))

                        Next
                        .lchs = True
                    Case "in"

                        For Each inind In fentanor.globals.unparens(ss.Value)
                            .inch.Add(fentanor.globals.extd.lookup(inind, True))
                        Next

                End Select
            Next
        End With

    End Sub
    ''' <summary>
    ''' Writes the channel names back to extd.cfg(name) under the same keys _frcfg reads. An empty
    ''' list writes nothing, so an existing entry for that key stays. The function always returns
    ''' Nothing.
    ''' </summary>
    Public Overrides Function _tocfg(ByVal name As String) As String
        Dim slist As New List(Of String)

        Dim ch As extch
        If Not fentanor.globals.extd.obj.ContainsKey(physx_config) Then Return Nothing
        With CType(fentanor.globals.extd.obj(physx_config), PhysxBgnd)


            slist.Clear()
            For Each ch In .lch
                slist.Add(ch.name)
            Next
            If slist.Count > 0 Then
                fentanor.globals.extd.cfg(name)("out") = fentanor.globals.extd.list2str(slist)
            End If
            slist.Clear()
            For Each ch In .inch
                slist.Add(ch.name)
            Next
            If slist.Count > 0 Then
                fentanor.globals.extd.cfg(name)("in") = fentanor.globals.extd.list2str(slist)
            End If
        End With
        Return Nothing
    End Function

End Class

Public Class pinstateV
    Inherits fentanor.wc
    Sub New()
        MyBase.New(pinstate, pinstate_panel, physx_group, False, False)
    End Sub
    ''' <summary>
    ''' Fills bb red when bit n of st is set and blue otherwise. For example, n=3 gives p=8, and
    ''' st=10 (binary 1010) makes st And p equal 8, so the square is red.
    ''' </summary>
    Private Sub drawpinstate(ByVal tgfx As Graphics, ByVal st As Integer, ByVal n As Integer, ByVal bb As Rectangle)
        Dim p As Integer ' power 2
        p = 1 << n
        If st And p Then
            tgfx.FillRectangle(Brushes.Red, bb)
        Else
            tgfx.FillRectangle(Brushes.Blue, bb)
        End If
    End Sub
    Public Overrides Sub _PaintF(ByVal tgfx As System.Drawing.Graphics)
        _Paint(tgfx)
    End Sub
    Public Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        Dim st As Integer
        Dim rowStep As Double
        Dim side As Integer
        Dim llx As Integer
        Dim lrx As Integer
        Dim n As Integer
        Dim bb As Rectangle
        side = scrP(1).X - scrP(0).X
        ' Twenty rows share the height minus one square, which makes 19 steps. For example, a
        ' height of 200 with side=10 gives rowStep=10.
        rowStep = (scrP(1).Y - scrP(0).Y - side) / 19.0
        Dim y As Double = scrP(0).Y
        llx = scrP(0).X
        lrx = scrP(2).X
        Dim nleft As Integer = 0
        Dim nright As Integer = 31
        If Not mygraph Is Nothing Then
            ' With no channels nothing is painted. Otherwise the selected channel's value is read
            ' once for all 32 squares.
            If mygraph.numch < 1 Then Return
            st = extd.getVal(mygraph.selch.ext)
            ' Twenty row positions are stepped, but rows 8 to 11 stay empty, so 16 rows each draw
            ' a pair. The left column takes bits 0 to 15 top-down and the right column bits 31
            ' down to 16; for example, row 12 holds bits 8 and 23.
            For i As Integer = 0 To 19
                If Not (i >= 8 And i <= 11) Then

                    drawpinstate(tgfx, st, nleft, New Rectangle(llx, y, side, side))
                    drawpinstate(tgfx, st, nright, New Rectangle(lrx, y, side, side))
                    nleft += 1
                    nright -= 1

                End If
                y = y + rowStep
            Next
        End If

    End Sub

End Class

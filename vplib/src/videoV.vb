' Shows video from a shared OpenCVBgnd kept under "vidcv" in extd.obj, and carries its settings to
' and from the configuration. _frcfg pushes brightness, contrast, gamma, mode, source and channel
' lists into that object, and _tocfg writes only non-default values back into extd.cfg under
' "video". Each paint copies a 240-pixel-wide frame into cimg and decodes a box from outV(0). The
' box is drawn as a red rectangle and a yellow trail of its centre. While the control is hovered,
' or after a click toggles hov, brightness profiles along the row and column under the cursor are
' plotted.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports fentanor
Imports System.Runtime.InteropServices

Public Class videoV
	Inherits wc

	''' <summary>
	''' Flipped by clicks that miss both check circles; while set, the sampled pixel stops following
	''' the cursor.
	''' </summary>
	Private hov As Boolean
	Private curPos As Point
	''' <summary>
	''' This is a 240x200 frame buffer; cimgBytes exposes its bytes with a 720-byte row stride (240
	''' pixels times 3).
	''' </summary>
	Private cimg As Bitmap
	''' <summary>
	''' lastht and lastvt are the sampled image column (0..239) and row (0..199); lastst counts
	''' trail points stored in stpnt.
	''' </summary>
	Private lastht As Integer
	Private lastvt As Integer
	Private lastst As Integer
	''' <summary>
	''' Plotted profile points; both are resized to the profile area's width when it changes.
	''' </summary>
	Private vypnt(199) As Point
	Private hxpnt(239) As Point
	Private stpnt(200) As Point
	Private circ(15) As Point
	Private inEllipse As Boolean = False
	Private cBr As Double
	Private cContrast As Double
	Private cGamma As Double
	Private cimgBytes As BitmapBytesRGB24
	Private showr As Boolean = True
	Private showct As Boolean
	Private bckF As Boolean
	Private hvpnt As Runtime.InteropServices.GCHandle
	Private hst As GCHandle

	Enum videoe
		source = 0
		edge = 1
		face = 2
		color = 3
		circle = 4
	End Enum

	Public Sub New()
		MyBase.New("video", "open", "configvideo", False, False)
		cimg = New Bitmap(240, 200)
		cimgBytes = New BitmapBytesRGB24(cimg)
		cBr = Val(My.Settings.brightness)
		cContrast = Val(My.Settings.contrast)
		cGamma = Val(My.Settings.gamma)
		' dogamma reads extd.obj("vidcv") without a ContainsKey check, unlike _del and _tocfg.
		dogamma()
	End Sub

	Public Overrides Sub _del()
		Dim bgnd As OpenCVBgnd

		If Not extd.obj.ContainsKey("vidcv") Then Exit Sub
		bgnd = extd.obj("vidcv")
		bgnd.nodisplay()
		' A failed Free is caught and only traced.
		Try
			hvpnt.Free()
			hst.Free()
		Catch
			Tracer("bad handle in del", 0)
		End Try
	End Sub

	Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
		MyBase._fromXML(elem)
	End Sub


	''' <summary>
	''' Both channel lists are cleared first, so they end up holding only what s names; samecfg and
	''' samesrc are only ever set to False here, when the mode or source changes.
	''' </summary>
	Public Overrides Sub _frcfg(ByVal s As Dictionary(Of String, String))
		Dim kvp As KeyValuePair(Of String, String)
		Dim mode As Integer
		Dim src As String
		Dim colorch, inch As String
		Dim bgnd As OpenCVBgnd

		bgnd = extd.obj("vidcv")
		bgnd.lch.Clear()
		bgnd.inch.Clear()
		For Each kvp In s
			Select Case kvp.Key
				Case "br"
					cBr = Val(kvp.Value)
				Case "contrast"
					cContrast = Val(kvp.Value)
				Case "gamma"
					cGamma = Val(kvp.Value)
				Case "mode"
					' Matching works on lowercase enum names, so "Face" gives 2. Enum.Parse throws
					' on an unknown name, and numbers beyond cvmax fall back to 0.
					mode = [Enum].Parse(GetType(videoe), kvp.Value.ToLower())
					If mode < 0 Or mode > bgnd.cvmax Then mode = 0
					If mode <> bgnd.cvmode Then bgnd.samecfg = False
					bgnd.cvmode = mode
				Case "source"
					src = kvp.Value
					If src <> bgnd.source Then
						bgnd.samesrc = False
					End If
					bgnd.source = src
				Case "colorch"
					For Each colorch In unparens(kvp.Value)
						bgnd.lch.Add(extd.lookup(colorch, True))
					Next
				Case "inch"
					For Each inch In unparens(kvp.Value)
						bgnd.inch.Add(extd.lookup(inch, True))
					Next
			End Select
		Next
		bgnd = Nothing
	End Sub

	''' <summary>
	''' Builds a 16-entry table running from cContrast at i=0 to cBr at i=15 along a power curve.
	''' With contrast 0, brightness 255 and gamma 2, i=5 gives 255*(1/3)^2 = 28.3, stored as 28.
	''' </summary>
	Public Sub dogamma()
		Dim i, c As Integer
		For i = 0 To 15
			c = cContrast + (cBr - cContrast) * ((i / 15) ^ cGamma)
			CType(extd.obj("vidcv"), OpenCVBgnd).picv(i) = c
		Next
	End Sub

	''' <summary>
	''' The name argument is overwritten, and the result always returns Nothing. If nothing differs
	''' and no "video" entry exists, an empty dictionary is still stored.
	''' </summary>
	Public Overrides Function _tocfg(ByVal name As String) As String
		Dim dd As Dictionary(Of String, String)
		Dim bgnd As OpenCVBgnd
		Dim sl As List(Of String)
		Dim ent, en1 As extch

		If Not extd.obj.ContainsKey("vidcv") Then Return Nothing
		bgnd = extd.obj("vidcv")

		name = "video"
		'return content to store in XML
		dd = New Dictionary(Of String, String)
		' Only values that differ from the My.Settings defaults are stored.
		If cBr <> Val(My.Settings.brightness) Then
			dd("br") = cBr.ToString
		End If
		If cContrast <> Val(My.Settings.contrast) Then
			dd("contrast") = cContrast.ToString
		End If
		If cGamma <> Val(My.Settings.gamma) Then
			dd("gamma") = cGamma.ToString
		End If

		' Mode 0 (source) is the default and is omitted; other modes are saved by enum name, which
		' _frcfg lowercases back.
		If bgnd.cvmode <> 0 Then dd("mode") = CType(bgnd.cvmode, videoe).ToString
		If Not bgnd.source Is Nothing AndAlso bgnd.source <> String.Empty AndAlso bgnd.source <> "None" Then
			dd("source") = bgnd.source
		End If
		sl = New List(Of String)
		sl.Clear()
		For Each ent In bgnd.lch
			sl.Add(ent.name)
		Next
		If sl.Count > 0 Then dd("colorch") = extd.list2str(sl)
		sl.Clear()
		For Each en1 In bgnd.inch
			sl.Add(en1.name)
		Next
		If sl.Count > 0 Then dd("inch") = extd.list2str(sl)
		If dd.Count = 0 And extd.cfg.ContainsKey(name) Then
			extd.cfg.Remove(name)
		Else
			extd.cfg(name) = dd
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Scales a screen point into image pixels, clamping only the upper end. In a 480-wide view
	''' starting at x=100, a mouse x of 340 gives 240*240\480 = 120.
	''' </summary>
	Private Sub reg2ab(ByVal mx As Integer, ByVal my As Integer, _
	 ByRef nx As Integer, ByRef ny As Integer, ByRef na As Integer)
		nx = Math.Min(239, (mx - scrP(0).X) * 240 \ (scrP(1).X - scrP(0).X))
		ny = Math.Min(199, (my - scrP(0).Y) * 200 \ (scrP(1).Y - scrP(0).Y))
	End Sub

	Public Overrides Function _doMove(ByVal p As System.Drawing.Point) As fentanor.moveres
		_doMove = MyBase._doMove(p)
		If Not _doMove Is Nothing Then Exit Function

		If Not Me.scrR.Contains(p) Then Return Nothing
		Return New moveres(Windows.Forms.Cursors.Default, Me, 1)
	End Function

	''' <summary>
	''' A click inside either 12-pixel circle returns before hov can change.
	''' </summary>
	Public Overrides Sub _doclick(ByVal p As System.Drawing.Point)
		If Me.npts <= 3 Then Exit Sub
		If CheckCircle.hit(scrP(10).X, scrP(10).Y, 12, p, showct) Then Return
		If CheckCircle.hit(scrP(11).X, scrP(11).Y, 12, p, showr) Then Return

		hov = Not hov
	End Sub


	''' <summary>
	''' Reports the first byte of the pixel, found at column*3 plus row*720, with coordinates
	''' rescaled to 0..1024. Column 120 shows as 512.
	''' </summary>
	Public Overrides Function gettooltip(ByVal x As Integer, ByVal y As Integer) As String
		Dim bx, by As Integer
		Dim bytc As Integer
		If npts > 2 Then Return String.Empty
		reg2ab(x, y, bx, by, bytc)
		If bx < 0 Or bx > 240 Or by > 200 Or by < 0 Then
			Return String.Empty
		End If
		bytc = cimgBytes.ImageBytes(bx * 3 + 720 * Int(by))
		Return String.Format("{0},{1}: {2}", _
		 bx * 1024 \ 240, by * 1024 \ 200, bytc)

	End Function


	Public Overrides Sub _Paintimg(ByVal gfx As System.Drawing.Graphics)
		' Painting is skipped while this control is selected during editing with bigr set.
		If extd.bigr AndAlso extd.editing AndAlso extd.ctrll.Contains(Me) Then Return
		If npts > 2 Then
			gfx.DrawLine(Pens.Black, scrP(2).X, scrP(3).Y + 1, scrP(3).X, scrP(3).Y + 1)
			gfx.DrawLine(Pens.Black, scrP(2).X, scrP(5).Y + 1, scrP(3).X, scrP(5).Y + 1)

			CheckCircle.drawct(gfx, showct, Brushes.Yellow, scrP(10).X, scrP(10).Y, 12, "in ∈", fontP)
			CheckCircle.drawct(gfx, showr, Brushes.Red, scrP(11).X, scrP(11).Y, 12, "show", fontP)
		End If
		Return

	End Sub

	Public Overrides Sub _PaintImgF(ByVal gfx As System.Drawing.Graphics)
		Dim bytc As Integer
		Dim i As Integer
		Dim boxX, packed, boxH, boxY, boxW As Integer
		Dim fch As Integer
		Dim dx1, j As Integer
		Dim p As Pen
		Dim bgnd As OpenCVBgnd

		Try
			Try 'if pic is 240x200 use fast routine
				If Not extd.obj.ContainsKey("vidcv") Then Exit Sub
				' Only 240-wide frames are copied; otherwise cimg keeps its previous contents. The
				' copy is 240*200*3 = 144000 bytes.
				If CType(extd.obj("vidcv"), OpenCVBgnd).dp.width = 240 Then
					Try
						Me.cimgBytes.LockBitmap()
						Marshal.Copy(CType(extd.obj("vidcv"), OpenCVBgnd).dp.imagedata, cimgBytes.ImageBytes, 0, 240 * 200 * 3)
					Catch
					Finally
						cimgBytes.UnlockBitmap()
					End Try
					gfx.DrawImage(cimg, scrP(0).X, scrP(0).Y, scrP(1).X - scrP(0).X, scrP(1).Y - scrP(0).Y)
				End If
			Catch e As Exception
				Throw New vpex("Problem with video: is the filename correct?", e)
			End Try

			If extd.tvlen = 0 Then
			End If

			packed = 0
			i = 0
			gfx.DrawImage(cimg, scrP(0).X, scrP(0).Y, scrP(1).X - scrP(0).X, scrP(1).Y - scrP(0).Y)
			bgnd = extd.obj("vidcv")
			' outV(0) packs x in bits 0-9, y in bits 10-19, w in bits 20-25 and h in bits 26-31.
			' For example, 277086720 decodes to x 512, y 256, w 8, h 4.
			boxX = bgnd.outV(0)
			packed = boxX
			boxX = boxX And &H3FF
			packed = packed >> 10
			boxY = packed And &H3FF
			packed = packed >> 10
			boxW = packed And &H3F
			packed = packed >> 6
			boxH = packed And &H3F
			packed = packed >> 6
			If npts > 2 Then
				gfx.DrawString(String.Format("({0},{1}) f:{2}x{3}", boxX, boxY, boxW, boxH), fontP, br, scrP(9))
			End If
			fch = boxW
			' Converted to screen pixels. boxW and boxH are half-extents, since the rectangle spans boxX-boxW
			' to boxX+boxW. An x of 512 in a 480-wide view lands 240 px from the left edge.
			boxX = scrP(0).X + (scrP(1).X - scrP(0).X) * boxX \ 1024
			boxY = scrP(0).Y + (scrP(1).Y - scrP(0).Y) * boxY \ 1024
			' Half-extents are in 64ths of the view, so w 8 in a 480-wide view becomes 60 px.
			boxW = (scrP(1).X - scrP(0).X) * boxW \ 64
			boxH = (scrP(1).Y - scrP(0).Y) * boxH \ 64
			If showct Then
				' The trail restarts once more than 200 points are stored. A new point is added
				' only when the centre moves over 5 px, measured as x plus y distance, from the
				' last one.
				If Me.lastst > 200 Then
					lastst = 0
				ElseIf lastst = 0 OrElse (Math.Abs(stpnt(lastst - 1).X - boxX) + Math.Abs(stpnt(lastst - 1).Y - boxY) > 5) Then
					stpnt(lastst).X = boxX
					stpnt(lastst).Y = boxY
					lastst += 1
				End If
				For i = 0 To lastst - 2
					gfx.DrawLine(Pens.Yellow, stpnt(i), stpnt(i + 1))
				Next
			Else
				' Hiding the trail discards it, so it starts fresh when shown again.
				lastst = 0
			End If
			If showr Then
				gfx.DrawRectangle(Pens.Red, boxX - boxW, boxY - boxH, boxW * 2, boxH * 2)
			End If

			'put horizontal line at mouse
			If npts > 2 Then

				' fch is reused here as the 720-byte row stride.
				fch = 720
				bgnd = extd.obj("vidcv")
				If extd.hovctrl Is Me Or Me.hov Then
					' With hov set, curPos and the sampled pixel keep their last values, freezing
					' the profiles.
					If extd.hovctrl Is Me And Not hov Then
						curPos = extd.curpos
						reg2ab(curPos.X, curPos.Y, lastht, lastvt, bytc)
					End If
					Try
						dx1 = scrP(3).X - scrP(2).X
						' Each array gets dx1+1 points, one per screen column of the profile area.
						If dx1 <> UBound(hxpnt) Then
							ReDim hxpnt(dx1), vypnt(dx1)
						End If

						For i = 0 To dx1
							' Plot column i maps to image column j. Bytes are divided by 8, so 255
							' rises 31 px above the baseline. Out-of-range indexes fall into the
							' empty Catch, leaving the earlier points in place.
							j = i * 239 \ dx1
							hxpnt(i).Y = scrP(5).Y - cimgBytes.ImageBytes(j * 3 + fch * lastvt) \ 8
							hxpnt(i).X = scrP(2).X + i
						Next
						For i = 0 To dx1
							j = i * 199 \ dx1
							vypnt(i).Y = scrP(3).Y - cimgBytes.ImageBytes(lastht * 3 + j * fch) \ 8
							vypnt(i).X = scrP(2).X + i
						Next
					Catch
					End Try

					gfx.DrawString("y: " & lastvt * 1024 \ 200, fontP, br, scrP(4))
					gfx.DrawString("x: " & lastht * 1024 \ 240, fontP, br, scrP(2))
					gfx.DrawLines(Pens.Blue, hxpnt)
					gfx.DrawLines(Pens.Blue, vypnt)

					' A dotted white crosshair marks curPos across the whole view.
					p = New Pen(Color.White)
					p.DashStyle = Drawing2D.DashStyle.Dot
					gfx.DrawLine(p, curPos.X, scrP(0).Y, curPos.X, scrP(1).Y)
					gfx.DrawLine(p, scrP(0).X, curPos.Y, scrP(1).X, curPos.Y)
					bytc = cimgBytes.ImageBytes(lastht * 3 + lastvt * fch)
					gfx.DrawString(String.Format("{0}", bytc), fontP, Brushes.White, CType(curPos, PointF))
					gfx.DrawString(String.Format("{0},{1}: {2}", lastht * 1024 \ 240, lastvt * 1024 \ 200, bytc), fontP, br, scrP(8))
				End If

			End If

		Catch vx1 As vpex
			' vpex passes through unchanged; any other exception is wrapped with the "doImgP
			' video" message.
			Throw vx1
		Catch ve1 As Exception
			Throw New vpex("doImgP video", ve1)
		End Try

	End Sub

End Class

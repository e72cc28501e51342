' Runs OpenCV-style processing in a native library on a background thread and displays channel
' overviews. OpenCVBgnd's constructor starts worker, which reads layout strings from the library,
' parses each into a parameter list, and then loops: it opens a source, initialises the selected
' mode, then feeds frames and input-channel values to cv4vpProcess and writes the results to
' output channels. samesrc and samecfg are the loop conditions shared with other threads; reset
' clears samesrc, which makes the worker reopen its source. OverviewV draws one row per channel in
' ov.overview, with marker circles for graph and editor membership, and turns mouse positions into
' hover codes that _doclick acts on.
Imports System.Windows.Forms
Imports System.Drawing
Imports fentanor
Imports fentanor.globals
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class OpenCVBgnd
 Implements ExtData.doer
 Public mxbx, mxby As Integer
 ''' <summary>
 ''' Grey-level lookup for the frame renderers, indexed by a 4-bit pixel value from 0 to 15.
 ''' </summary>
 Public picv(16) As Byte
 ''' <summary>
 ''' Pinned by worker for the thread's whole life, so the native side always gets the same
 ''' addresses; slots follow the order of inch and lch.
 ''' </summary>
 Public inV(5), outV(5) As Integer
 Public status As String
 ''' <summary>
 ''' parseLayout appends one list per layout, so entry n describes the controls of mode n.
 ''' </summary>
 Public ctrll As New List(Of List(Of ctrlList))
 Public cfgLayout As String()
 Public cfg As String()()
 ''' <summary>
 ''' cvmode selects the row of cfg passed to cv4vpInit; initMode sets cvmax to the highest valid
 ''' mode.
 ''' </summary>
 Public cvmode, cvmax As Integer
 ''' <summary>
 ''' Output channels are written only while this is True; pause clears it and reset sets it.
 ''' </summary>
 Public lchs As Boolean
 Public samesrc, samecfg As Boolean
 Dim frameImage As New propImage
 Public source As String
 ''' <summary>
 ''' Native capture handle; worker also treats the values 1 and 2 as special cases.
 ''' </summary>
 Public capture As IntPtr
 Public dp As IplImage
 Public licensed As Boolean
 ''' <summary>
 ''' Filled by cv4vpInit; worker reads it as an IplImage into dp and treats zero as an init failure.
 ''' </summary>
 Dim cvOutput As IntPtr = IntPtr.Zero
 Public lch As New List(Of extch)
 Public inch As New List(Of extch)
 Public t As Thread

#Region "Dlls"
 Declare Function cv4vpInit Lib "vpopencv.dll" (ByVal mode As Integer, ByVal cfg As IntPtr, ByRef cvD As IntPtr, ByRef output As IntPtr, ByVal frame As IntPtr) As Integer
 Declare Function cv4vpProcess Lib "vpopencv.dll" (ByVal cvD As IntPtr, ByVal frame As IntPtr, ByVal inPtr As IntPtr, ByVal outptr As IntPtr) As Integer
 Declare Function cv4vpNext Lib "vpopencv.dll" (ByRef frame As IntPtr, ByVal capture As IntPtr) As Integer
 Declare Function cv4vpDispose Lib "vpopencv.dll" (ByVal cvD As IntPtr) As Integer
 Declare Function cv4vpCaptureCamera Lib "vpopencv.dll" (ByRef capture As IntPtr, ByRef frame As IntPtr, ByVal cam As Integer) As Integer
 Declare Function cv4vpCaptureFile Lib "vpopencv.dll" (ByRef capture As IntPtr, ByRef frame As IntPtr, ByVal file As IntPtr) As Integer
 Declare Function cv4vpCaptureRelease Lib "vpopencv.dll" (ByVal capture As IntPtr) As IntPtr
 Declare Function cv4vpGetCfg Lib "vpopencv.dll" () As IntPtr
#End Region

 ''' <summary>
 ''' reset runs before the thread starts, so worker begins with the default source, mode 0 and empty
 ''' channel lists.
 ''' </summary>
 Public Sub New(ByVal lic As Boolean)
  MyBase.New()
  reset()
  t = New Thread(AddressOf worker)
  t.Priority = ThreadPriority.BelowNormal
  t.IsBackground = True
  t.Start()
  licensed = lic
 End Sub

 ''' <summary>
 ''' 0 aborts the worker and waits up to 500 ms for it, 1 pauses output, and 2 resets; other codes
 ''' are ignored and the result is always 0.
 ''' </summary>
 Function dothis(ByVal x As Integer, Optional ByVal y As Object = Nothing) As Integer Implements ExtData.doer.dothis
  Select Case x
   Case 0 'close
    t.Abort()
    t.Join(500)
   Case 1 'pause
    pause()
   Case 2 'reset
    reset()
  End Select
  Return 0
 End Function
 Public Sub nodisplay()
 End Sub
 ''' <summary>
 ''' A zero result stores the success text and returns at once; otherwise a is read as a pointer to
 ''' ANSI error text and prefixed with label b. Failures then sleep 2 seconds, which paces the
 ''' worker's retry loops.
 ''' </summary>
 Private Sub checkstat(ByVal a As Integer, ByVal b As String)
  Try
   If a = 0 Then
    status = StringTable.GetString(1354195082)
    Return
   Else
    status = StringTable.GetString(1354195075) & b & StringTable.GetString(1354192029) & Marshal.PtrToStringAnsi(a)
   End If
  Catch ex As Exception
   status = StringTable.GetString(1354195116) & ex.Message
  End Try
  Thread.Sleep(2000)
 End Sub
 Private Function parseLayout(ByVal a As String) As String()
  ' Drops everything up to and including the first separator, then splits the rest into ';'
  ' entries whose first ',' field gives the kind.
  a = a.Substring(a.IndexOf(StringTable.GetString(1354192029)) + 1)
  ' Keyed by item number, so the values come back in ascending item order; a repeated item number
  ' makes Add throw.
  Dim chN As New SortedList(Of Integer, String) 'items, labels
  Dim tda, skip, fields As String()
  Dim controls As New List(Of ctrlList)
  For Each st As String In a.Split(";")
   fields = st.Split(",")
   Select Case fields(0)
    Case StringTable.GetString(1354174932)
     Dim z As Integer = 0
     ' fields(2) and fields(3) are space-separated lists paired by position. Items "2 0 1" with
     ' labels "a b c" give keys 2:a, 0:b, 1:c and the result {b, c, a}.
     skip = fields(2).Split()
     tda = fields(3).Split()
     For Each k As String In tda
      chN.Add(vali(k), skip(z))
      z += 1
     Next
    Case StringTable.GetString(1354195443)
     If fields(2)(0) = StringTable.GetString(1354185950) Then
      chN.Add(vali(fields(3)), StringTable.GetString(1354192117) & extd.plugindir & fields(2))
     Else
      chN.Add(vali(fields(3)), StringTable.GetString(1354192117) & fields(2))
     End If
    Case StringTable.GetString(1354195334)
     chN.Add(vali(fields(3)), fields(2).Split()(0))
    Case StringTable.GetString(1354195359)
    ' Unknown kinds add neither a parameter nor a control.
    Case Else
     GoTo cnt
   End Select
   ' The fifth field is optional and defaults to empty.
   If UBound(fields) = 4 Then
    controls.Add(New ctrlList(fields(0), fields(1), fields(2), fields(3), fields(4)))
   Else
    controls.Add(New ctrlList(fields(0), fields(1), fields(2), fields(3), String.Empty))
   End If
cnt:
  Next
  ctrll.Add(controls)
  ' With no items this gives an empty array.
  ReDim tda(chN.Count - 1)
  chN.Values.CopyTo(tda, 0)
  Return tda
 End Function
 ''' <summary>
 ''' Turns each parameter of the current mode into one Integer: marked strings become addresses of
 ''' pinned ANSI bytes with a suffix appended, and the rest are parsed with vali.
 ''' </summary>
 Private Sub initMode()
  Dim va() As Integer
  Dim ascii As New ASCIIEncoding
  cvmax = UBound(cfg)
  Dim n As Integer = UBound(cfg(cvmode))
  ReDim va(n)
  Dim hp As New List(Of GCHandle)
  For i = 0 To n
   Dim x As String = cfg(cvmode)(i)
   If x(0) = StringTable.GetString(1354192117) Then
    Dim s As String = x.Substring(1) & StringTable.GetString(1354196222)
    If x(1) = StringTable.GetString(1354185950) Then
     s = extd.plugindir & x.Substring(1) & StringTable.GetString(1354196222)
    End If
    hp.Add(GCHandle.Alloc(ascii.GetBytes(s), GCHandleType.Pinned))
    ' The address is stored in an Integer slot, so this relies on addresses fitting in 32 bits.
    va(i) = hp(hp.Count - 1).AddrOfPinnedObject
   Else
    va(i) = vali(x)
   End If
  Next
  hp.Add(GCHandle.Alloc(va, GCHandleType.Pinned))
  checkstat(cv4vpInit(cvmode, hp(hp.Count - 1).AddrOfPinnedObject, cvData, cvOutput, frame), StringTable.GetString(1354195040) & cvmode)
  ' Every buffer is unpinned as soon as cv4vpInit returns, so its addresses are valid only during
  ' that call.
  For Each g As GCHandle In hp
   g.Free()
  Next
 End Sub
 Dim cvData, frame As IntPtr
 Public Sub pause()
  lchs = False
 End Sub
 ''' <summary>
 ''' Clearing source makes openSource fall back to the default; clearing samesrc ends the worker's
 ''' inner loop so the source is reopened.
 ''' </summary>
 Public Sub reset()
  source = Nothing
  cvmode = 0
  lchs = True
  samesrc = False
  lch.Clear()
  inch.Clear()
 End Sub
 ''' <summary>
 ''' Returns False on failure so worker's Do Until loop retries; checkstat's 2 s sleep slows those
 ''' retries.
 ''' </summary>
 Private Function openSource() As Boolean
  Try
   If source Is Nothing Or source = String.Empty Then
    source = StringTable.GetString(1354196518)
   End If
   If source.StartsWith(StringTable.GetString(1354195203)) Then
    Try
     Dim a As Integer = 0
     ' Text after the sixth character is the camera index; a shorter source uses camera 0.
     If source.Length > 6 Then
      a = vali(source.Substring(6))
     End If
     checkstat(cv4vpCaptureCamera(capture, frame, a), StringTable.GetString(1354196214) & source)
     If capture = IntPtr.Zero Then
      Throw New Exception(StringTable.GetString(1354196123) & source)
     End If
     Return True
    Catch ex As Exception
     Try
      cv4vpCaptureRelease(capture)
     Catch
     End Try
     ' An empty source makes the next attempt use the default.
     source = String.Empty
    End Try
   ElseIf source = StringTable.GetString(1354195208) Then
    ' A capture value of 1 marks the live instrument. Frames are rendered into frameImage by the CCAM
    ' functions rather than read through cv4vpNext.
    capture = 1
    frame = frameImage.intptr
    Return True
   Else
    Dim ascii As New ASCIIEncoding
    Dim ob As String = source
    Dim s As String = ob
    Dim h As GCHandle
    ' source is cleared first, so a failed open leaves it empty and the next openSource call uses the
    ' default. It is restored only on success.
    source = String.Empty
    ' A leading marker means the path is relative to the plugin directory.
    If s(0) = StringTable.GetString(1354185950) Then
     s = extd.plugindir & s
    End If
    ' A missing file returns False with source left empty.
    If IO.File.Exists(s) Then
     s &= StringTable.GetString(1354196222)
     h = GCHandle.Alloc(ascii.GetBytes(s), GCHandleType.Pinned)
     checkstat(cv4vpCaptureFile(capture, frame, h.AddrOfPinnedObject), StringTable.GetString(1354196135) & source)
     ' checkstat stores its success text in status, so any other value means the open failed and the
     ' capture is dropped.
     If status <> StringTable.GetString(1354195082) Then
      capture = IntPtr.Zero
     End If
     h.Free()
     If capture <> IntPtr.Zero Then
      source = ob
      Return True
     End If
    End If
   End If
  Catch ex As Exception
   extd.errmsg(ex, StringTable.GetString(1354196033) & source)
  End Try
  Return False
 End Function
 Private Sub worker()
  Dim ok As Boolean
  Dim layouts As New List(Of String)
  ' These stay pinned until the worker ends and are freed at its bottom.
  Dim inHandle As GCHandle = GCHandle.Alloc(inV, GCHandleType.Pinned)
  Dim outHandle As GCHandle = GCHandle.Alloc(outV, GCHandleType.Pinned)
  Dim s As String
  Dim j As Integer
  Tracer(StringTable.GetString(1354196079), 0)
  Try
   ' The library returns a zero-terminated table of pointers to ANSI layout strings, stepped 4
   ' bytes at a time. A hundredth non-zero entry throws, so at most 100 layouts are accepted.
   Dim cfgPtr As IntPtr = cv4vpGetCfg()
   Dim entryPtr As IntPtr = Marshal.PtrToStructure(cfgPtr, GetType(IntPtr))
   For j = 0 To 100
    entryPtr = Marshal.PtrToStructure(cfgPtr, GetType(IntPtr))
    If entryPtr = IntPtr.Zero Then Exit For
    s = Marshal.PtrToStringAnsi(entryPtr)
    layouts.Add(s)
    cfgPtr += 4
    If j = 100 Then
     Throw New Exception(StringTable.GetString(1354195980))
    End If
   Next
  Catch ex As Exception
   extd.errmsg(ex, StringTable.GetString(1354195028))
   ' Without layouts the thread ends and no processing ever happens.
   Exit Sub
  End Try
  cfgLayout = layouts.ToArray
  ReDim cfg(UBound(cfgLayout))
  j = 0
  For Each y As String In cfgLayout
   cfg(j) = parseLayout(y)
   j += 1
  Next
  Do While extd.running
   Try
    samesrc = 1
    Tracer(StringTable.GetString(1354196013) & source, 0)
    ' Blocks until some source opens.
    Do Until openSource()
    Loop
    ' Each pass re-runs initMode, so clearing samecfg switches to the current cvmode while keeping
    ' the source.
    Do While samesrc
     Try
      samecfg = 1
      Tracer(StringTable.GetString(1354196016) & cvmode & StringTable.GetString(1354197965) & source, 0)
      initMode()
      If cvOutput <> IntPtr.Zero Then
       dp = Marshal.PtrToStructure(cvOutput, GetType(IplImage))
      Else
       Throw New Exception(StringTable.GetString(1354197977))
      End If
      ' With capture 2, processing runs once, the thread idles until a flag clears, and then
      ' samesrc is dropped so the source is reopened.
      If capture = 2 Then
       Tracer(String.Format(StringTable.GetString(1354197988), cvData, frame, inHandle.AddrOfPinnedObject, outHandle.AddrOfPinnedObject), 0)
       checkstat(cv4vpProcess(cvData, frame, inHandle.AddrOfPinnedObject, outHandle.AddrOfPinnedObject), StringTable.GetString(1354194952))
       Do While samecfg And samesrc : Thread.Sleep(60) : Loop
       samesrc = False
       Continue Do
      End If
      Do While samecfg And samesrc
       If capture <> 1 Then
        checkstat(cv4vpNext(frame, capture), StringTable.GetString(1354197931))
       Else
        ' The value of tvlen chooses which frame layout is rendered into frameImage.
        Select Case extd.tvlen
         Case extd.tvFrame
          doHiFrame(frameImage.id)
         Case extd.tvFrame \ 4
          doLoFrame(frameImage.id)
         Case Else
          do4LoFrame(frameImage.id)
        End Select
       End If
       Dim ic As Integer = 0
       For Each i As extch In inch
        inV(ic) = extd.getVal(i)
        ic += 1
       Next
       checkstat(cv4vpProcess(cvData, frame, inHandle.AddrOfPinnedObject, outHandle.AddrOfPinnedObject), StringTable.GetString(1354197940))
       ic = 0
       ' Mode 0 copies the first input straight to the first output.
       If cvmode = 0 Then outV(0) = inV(0)
       If lchs Then
        For Each i As extch In lch
         ' Offsets are in 4-byte slots: boffset 3 writes to varptr + 12.
         extd.send(extd.varptr + (i.boffset << 2), outV(ic), True)
         ic += 1
        Next
       End If
       Thread.Sleep(60)
      Loop
     Catch ex As Exception
      ' Finally disposes the native data on every exit, including a normal samecfg exit; errors
      ' are wrapped and rethrown to the outer handler.
      Throw New vpex(StringTable.GetString(1354197851), ex)
     Finally
      dp.width = 0
      cv4vpDispose(cvData)
     End Try
    Loop
    cv4vpCaptureRelease(capture)
   Catch ex As Exception
    Try
     cv4vpCaptureRelease(capture)
    Catch dontcare As Exception
    End Try
    ' On error, errmsg returning True or a Yes answer ends the worker; otherwise it loops and
    ' opens a source again.
    If Not ok AndAlso extd.running Then
     If extd.errmsg(ex, StringTable.GetString(1354195028)) Then Exit Do
     If MsgBox(StringTable.GetString(1354197884), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then Exit Do
    End If
    ok = 0
   End Try
  Loop
  inHandle.Free()
  outHandle.Free()
  frameImage.free()
 End Sub
#Region "CCAM FUNCTIONS"
 ''' <summary>
 ''' Each tvdata Integer holds eight 4-bit pixels, low nibble first, and each pixel becomes three
 ''' equal bytes. 200 rows of 30 words give 240 pixels, or 720 bytes, per row. For example, word
 ''' 0x21 yields picv(1), then picv(2), then picv(0) six times.
 ''' </summary>
 Public Sub doHiFrame(ByVal bptr() As Byte)
  Dim i, cd, k, ip As Integer
  For j = 1 To 200
   For z = 1 To 30
    Dim x As Integer = extd.tvdata(k)
    For y = 1 To 8
     ip = x And 15
     cd = picv(ip)
     x >>= 4
     bptr(i) = cd
     bptr(i + 1) = cd
     bptr(i + 2) = cd
     i += 3
    Next
    k += 1
   Next
  Next
 End Sub
 ''' <summary>
 ''' Expands a 120x100 image to 240x200: each pixel is written 6 bytes wide and repeated 720 bytes
 ''' further on, one row below.
 ''' </summary>
 Public Sub doLoFrame(ByVal bptr() As Byte)
  Dim i, k, ip As Integer
  Dim cb As Byte
  For j = 1 To 100
   For z = 1 To 15
    Dim x As Integer = extd.tvdata(k)
    For y = 1 To 8
     ip = x And 15
     cb = picv(ip)
     x >>= 4
     bptr(i) = cb
     bptr(i + 1) = cb
     bptr(i + 2) = cb
     bptr(i + 3) = cb
     bptr(i + 4) = cb
     bptr(i + 5) = cb
     bptr(i + 720) = cb
     bptr(i + 721) = cb
     bptr(i + 722) = cb
     bptr(i + 723) = cb
     bptr(i + 724) = cb
     bptr(i + 725) = cb
     i += 6
    Next
    k += 1
   Next
   ' Skips the row already filled by the +720 copies.
   i += 720
  Next
 End Sub
 ''' <summary>
 ''' Tiles four 120x100 images from consecutive tvdata words into one 240x200 frame.
 ''' </summary>
 Public Sub do4LoFrame(ByVal bptr() As Byte)
  Dim i, k, ip, z As Integer
  Dim cb As Byte
  ' Quadrant start offsets: 0 and 360 on the top row, 72000 and 72360 after 100 rows of 720 bytes.
  Dim d() As Integer = New Integer() {0, 720 >> 1, (144000 >> 1), (72000 + (720 >> 1))}
  For z = 0 To 3
   i = d(z)
   For j = 1 To 100
    For a = 1 To 15
     Dim x As Integer = extd.tvdata(k)
     For y = 1 To 8
      ip = x And 15
      cb = picv(ip)
      x >>= 4
      bptr(i) = cb
      bptr(i + 1) = cb
      bptr(i + 2) = cb
      i += 3
     Next
     k += 1
    Next
    ' Each quadrant row writes 360 bytes, then skips the other half of the 720-byte row.
    i += 360
   Next
  Next
 End Sub

#End Region

End Class

Public Class OverviewV
 Inherits wc
 Dim ch1 As Integer
 Dim lines As Integer
 Dim ov As vplib.extra
 Public Sub New()
  MyBase.New(StringTable.GetString(1354207558), StringTable.GetString(1354194529), StringTable.GetString(1354202257), False, False)
  ov = extd.obj(StringTable.GetString(1354173305))
 End Sub
 Public Overrides Sub _toXML(ByVal obj As xmlelement2)
  MyBase._toXML(obj)
  ' Writes the attribute only when ch1 is positive.
  If ch1 > 0 Then obj.SetAttribute(StringTable.GetString(1354207573), ch1)
 End Sub
 Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
  MyBase._fromXML(elem)
  ch1 = vali(elem.GetAttribute(StringTable.GetString(1354207573)))
 End Sub
 Public Overrides Function _updateRect(ByVal clip As System.Drawing.Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
  lines = fontP.Height
  ' One header row plus one row per overview entry: a font height of 14 and 5 entries give 84.
  scrR.Height = lines * (ov.overview.Count + 1)
 End Function
 Public Overrides Function _doMove(ByVal p As System.Drawing.Point) As fentanor.moveres
  Dim m As fentanor.moveres
  m = MyBase._doMove(p)
  If Not m Is Nothing Then Return m
  If Not scrR.Contains(p) Then Return Nothing
  ' The header row gives -1, so it is rejected below. A 45-pixel offset with 14-pixel rows gives
  ' row 2.
  Dim k As Integer = (p.Y - scrR.Y) \ lines - 1
  If k < 0 Or k >= ov.overview.Count Then Return Nothing
  k = ov.overview(k)
  ' Adds 100 for the graph column and 200 for the editor column, so channel indexes must stay
  ' below 100; _doclick decodes these ranges from extd.hovmode.
  If p.X > scrP(1).X And p.X < scrP(2).X Then
   k = k + 100
  ElseIf p.X > scrP(2).X And p.X < scrP(3).X Then
   k = k + 200
  End If
  Return New fentanor.moveres(Cursors.Hand, Me, k)
 End Function
 Public Overrides Sub _doclick(ByVal p As System.Drawing.Point)
  Dim k As Integer = extd.hovmode
  ' Name column: opens the channel editor for that channel.
  If k >= 0 AndAlso k <= 99 Then
   If chm Is Nothing Then chm = New ChEdit
   chm.chn = extd.hovmode
   chm.Show()
   chm.Focus()
  ElseIf k >= 100 AndAlso k <= 199 Then
   mygraph.toggle(extd.hovmode - 100, ch1)
  ElseIf k >= 200 AndAlso k <= 299 Then
   CType(extd.editor, vplib.editorV).toggle(extd.hovmode - 200)
  End If
 End Sub
 Public Overrides Sub _Paintimg(ByVal tgfx As System.Drawing.Graphics)
  ' Skips painting when extd.bigr is set, editing is on and this control is in extd.ctrll.
  If extd.bigr AndAlso extd.editing = True AndAlso extd.ctrll.Contains(Me) Then Exit Sub
  Dim i, j, y As Integer
  Dim d As Integer = lines - 2
  Dim tj As Integer = scrR.Y
  For i = 0 To nlabels
   tgfx.DrawString(labels(i), fontP, Brushes.Black, scrP(i).X, tj)
  Next
  tj += lines
  Dim m As graphV = mygraph
  ' Graph channels get a filled circle in their own colour, placed in the row of their channel's
  ' overview entry.
  For i = 0 To m.numch - 1
   j = extd.ch.IndexOf(m.ch(i).ext)
   If j = -1 Then Continue For
   j = ov.overview.IndexOf(j)
   If j = -1 Then Continue For
   y = j * lines + tj
   CheckCircle.draw(tgfx, New SolidBrush(mcolors(i)), (scrP(1).X + scrP(2).X - lines) \ 2, y + 1, d)
  Next
  m = Nothing
  Dim e As editorV = extd.editor
  For i = 0 To e.numch - 1
   j = extd.ch.IndexOf(e.ch(i).ext)
   If j = -1 Then Continue For
   j = ov.overview.IndexOf(j)
   If j = -1 Then Continue For
   y = j * lines + tj
   CheckCircle.draw(tgfx, Brushes.Black, (scrP(2).X + scrP(3).X - lines) \ 2, y + 1, d)
  Next
  e = Nothing
  i = 0
  Try
   ' Exceptions in the row loop are swallowed, so a bad channel ends row drawing while the column
   ' lines are still drawn.
   For Each v As Integer In ov.overview
    y = i * lines + tj
    CheckCircle.drawOutline(tgfx, (scrP(1).X + scrP(2).X - lines) \ 2, y + 1, d)
    CheckCircle.drawOutline(tgfx, ((scrP(2).X + scrP(3).X - lines) \ 2), y + 1, d)
    tgfx.DrawLine(Pens.Gray, scrR.X, y, scrR.Right, y)
    Dim ch As extch = extd.ch(v)
    tgfx.DrawString(ch.name, fontP, Brushes.Black, scrR.X, y)
    j = mygraph.lookupint(ch.name)
    ' Min, max and average are shown only for channels found in the graph whose type is not 2.
    If j > -1 AndAlso ch.type <> 2 Then
     tgfx.DrawString(extd.sciString(mygraph.ch(j).min, StringTable.GetString(1354199888), 3), fontP, Brushes.Black, scrP(3).X, y)
     tgfx.DrawString(extd.sciString(mygraph.ch(j).max, StringTable.GetString(1354199888), 3), fontP, Brushes.Black, scrP(4).X, y)
     tgfx.DrawString(extd.sciString(mygraph.ch(j).avg, StringTable.GetString(1354199888), 3), fontP, Brushes.Black, scrP(5).X, y)
    End If
    ch = Nothing
    i += 1
   Next
  Catch ex As Exception
  End Try
  For j = 1 To nlabels
   tj = scrP(j).X
   tgfx.DrawLine(Pens.Gray, tj, scrR.Y, tj, scrR.Bottom)
  Next
 End Sub
 Public Overrides Sub _PaintImgF(ByVal tgfx As System.Drawing.Graphics)
  Dim sf As New StringFormat
  Dim y As Integer
  Dim tj As Integer = scrR.Y + lines
  sf.Alignment = StringAlignment.Far
  Dim i As Integer = 0
  Try
   For Each v As Integer In ov.overview
    y = i * lines + tj
    Dim s As String = extd.ch(v).inbase(True)
    tgfx.DrawString(s, fontP, Brushes.Black, scrP(6).X, y)
    i += 1
   Next
  Catch ex As Exception
  End Try
  If extd.hovctrl Is Me Then
   ' hovmode Mod 100 recovers the channel; if it is not listed, IndexOf gives -1 and the band
   ' covers the header row.
   y = (ov.overview.IndexOf(extd.hovmode Mod 100)) * lines + tj
   Dim bf As Brush = New SolidBrush(Color.FromArgb(100, 0, 0, 255))
   tgfx.FillRectangle(bf, scrR.X, y, scrR.Width, lines)
  End If
 End Sub
End Class

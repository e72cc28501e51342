' Holds the application's shared state and the helper routines that drive views, configuration,
' tracing, status display, file dialogs, uploads and number formatting. init builds the core
' objects (extd, pio, stream, the DDE server), and restartclean later re-runs the settings, tab
' and menu setup on top of them. The tabs in gtabs each carry a view caption in Tag and a file
' path in Name. switchTo, newview and addTab read those values to build or rebuild the widget
' background gr on the selected page. Tracer feeds a 100-entry ring buffer that getTrace drains,
' and sadd/smsg push messages to the status form st and the main form's status strip.
Imports System.Threading
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Text
Imports fentanor
Imports System.Net
Imports System.Web

Partial Public Module Globals
    ''' <summary>
    ''' Win32 SendMessage with integer parameters; with WM_SETREDRAW it can suspend and resume
    ''' painting of a window handle.
    ''' </summary>
    Public Declare Auto Function SendMessage Lib "user32.DLL" Alias "SendMessage" _
       (ByVal hwnd As IntPtr, ByVal wmsg As Integer, ByVal wParam As Integer, _
         ByVal lparam As Integer) As IntPtr
    Public doedit As Boolean
    Public label1 As Label = New Label()
    Public gtabs As TabControl
    Public ddeserver As ddeServerC
    ''' <summary>
    ''' DDE client connections, keyed by name.
    ''' </summary>
    Public clientl As Dictionary(Of String, ddeClientC) = New Dictionary(Of String, ddeClientC)
    ''' <summary>DDE settings a client pokes and reads as constants: names (aq, also pubconstU) and values
    ''' (ar, also pubconstL); value 0 is the separator (a tab), value 1 the advise interval in ms.
    ''' The names are not in the sources. at lists the formats served, modes the topics (not in the sources).</summary>
    Public aq As List(Of String) = New List(Of String)(New String() {String.Empty, String.Empty})
    Public ar As List(Of String) = New List(Of String)(New String() {vbTab, String.Empty})
    ''' <summary>
    ''' Same list object as aq, not a copy, so a change through either name is seen through the
    ''' other; likewise pubconstL and ar.
    ''' </summary>
    Public pubconstU As List(Of String) = aq
    Public pubconstL As List(Of String) = ar
    Public at() As Integer = {1, 11, 12}
    Public modes() As String = {}
    Public avisel As Dictionary(Of String, aviseC) = New Dictionary(Of String, aviseC)
    ''' <summary>
    ''' Two rows of four curve objects, indices (0..1, 0..3), all created by init.
    ''' </summary>
    Public ccurvel As ccurve(,) = New ccurve(1, 3) {}
    ''' <summary>
    ''' A Graphics not tied to any control, backed by a 1x1 bitmap, usable where no on-screen
    ''' surface is at hand.
    ''' </summary>
    Public globalgfx As Graphics = Graphics.FromImage(New Bitmap(1, 1))
    Public tabmargin As Size
    Public com As PData = New PCom()
    Public sdetail As String
    Public reql As List(Of String) = New List(Of String)()
    Public npacket As Integer
    Public prevent As List(Of String) = New List(Of String)()
    Public myconsole As mconsole = New mconsole()
    Public vlib As Widget_Library = New Widget_Library()
    ''' <summary>
    ''' Set True while a modal dialog is open (getfont, getFile, saveFile, gettypew) and back to
    ''' False once it closes.
    ''' </summary>
    Public inmsg As Boolean = True
    Public doevent As Boolean = True
    Public pio As PropIO
    Public chm As ChEdit
    Public mpscope As propscope
    ''' <summary>
    ''' Tracing level read by Tracer: 0 or below records nothing, 1 also appends caller frames; init
    ''' sets it to 1.
    ''' </summary>
    Public traceit As Integer
    ''' <summary>
    ''' Current indent of trace lines, kept between 0 and 30 by Tracer.
    ''' </summary>
    Public tlevel As Integer
    Public stmsg As String
    Public statusD As List(Of String) = New List(Of String)()
    Public changed As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
    Public ntab As fentanor.ExtData.TPage
    Public stype As Type
    Public nctrl As basetab
    Public st As StatusC
    Public gr As WidgetBgnd
    Public grlastgraphed As Date
    Public tracestats As Boolean
    ''' <summary>
    ''' Ring buffer written by Tracer at traceIdx; traceWrap marks that older entries were
    ''' overwritten.
    ''' </summary>
    Public traceStr(0 To 100) As String
    Public traceIdx As Integer
    Public traceWrap As Boolean
    Public wasConnected As Boolean
    Public redL, greenL, mylogo As Image
    Public inerr As Boolean
    Public wel As WelViewPort
    Public clkz As Integer = 5
    Public clkz2 As Integer = 10

    Public mf As Form
    ''' <summary>
    ''' updatestatbar only writes when this is the very same object as mf.
    ''' </summary>
    Public mfvp As m1
    Public statusM As Integer
    Public shapeO As Integer
    Public stream As StreamC
    Public vList As List(Of String)
    Public vFList As List(Of String)
    Public vfs As FullScreen
    Public mode As Integer
    Public permi As Integer
    Public manresiz As Boolean
    Public redrawThread As Thread
    ''' <summary>
    ''' Standard Windows message number for WM_SETREDRAW.
    ''' </summary>
    Public Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Signature used with Control.Invoke to run a one-argument routine on a control's UI thread.
    ''' </summary>
    Public Delegate Sub doUIThread(ByVal x As Object)

    Public Function pcmb(ByVal s As String, ByVal s1 As String) As String
        ' Path.Combine returns s1 alone when s1 is a rooted path.
        Return IO.Path.Combine(s, s1)
    End Function

    ''' <summary>
    ''' Syncs library files from folder fnl into the library folder, matching both sides with the
    ''' same file pattern. A file with the same name is overwritten only when the source copy has a
    ''' later write time, otherwise it is listed as unchanged. Files missing from the library are
    ''' copied in.
    ''' </summary>
    Public Sub copylib(ByVal fnl As String)
        Dim copied As New List(Of String)()
        Dim updated As New List(Of String)()
        Dim unchanged As New List(Of String)()
        Dim dir As String = Propellent.getlibdir()
        Dim srcDir As DirectoryInfo = New DirectoryInfo(fnl)
        Dim libDir As DirectoryInfo = New DirectoryInfo(dir)
        Dim libFiles As FileInfo() = libDir.GetFiles(StringTable.GetString(1354191136))
        For Each fi As FileInfo In srcDir.GetFiles(StringTable.GetString(1354191136))
            Dim found As Boolean = False
            For Each libFile As FileInfo In libFiles
                If libFile.Name = fi.Name Then
                    ' Equal or older source times leave the library copy untouched.
                    If fi.LastWriteTime > libFile.LastWriteTime Then
                        File.Copy(fi.FullName, libFile.FullName, True)
                        updated.Add(fi.Name)
                    Else
                        unchanged.Add(fi.Name)
                    End If
                    found = True
                    Exit For
                End If
            Next
            ' No library file had this name, so it is a new copy; File.Copy without overwrite is
            ' fine because no match exists.
            If Not found Then
                File.Copy(fi.FullName, pcmb(dir, fi.Name))
                copied.Add(fi.Name)
            End If
        Next
        ' Shows a summary only when something was copied or updated, so an all-unchanged sync
        ' stays silent.
        If copied.Count > 0 Or updated.Count > 0 Then MsgBox(String.Format(StringTable.GetString(1354191162), StringTable.GetString(1354174922), Join(updated.ToArray, StringTable.GetString(1354180952)), Join(copied.ToArray, StringTable.GetString(1354180952)), Join(unchanged.ToArray, StringTable.GetString(1354180952))))
    End Sub

    Public Sub firstView()
        ' Mode 2 has no start view to show; other modes select the first tab.
        If extd.mode = 2 Then Exit Sub
        switchTo(0)
    End Sub

    ''' <summary>
    ''' Applies stored user settings to extd, falling back to fixed defaults when a stored value
    ''' cannot be applied.
    ''' </summary>
    Public Sub doSettings()
        Try
            ' On failure the bad value is traced, and the setting itself is overwritten with the
            ' default so the next start does not fail again.
            extd.changeBufferSize(My.Settings.bufferL)
        Catch
            Tracer(My.Settings.bufferL, 1)
            My.Settings.bufferL = StringTable.GetString(1354173589)
            extd.changeBufferSize(StringTable.GetString(1354173589))
        End Try
        Try
            extd.autoscaledelay = vali(My.Settings.autoL)
        Catch
            Tracer(My.Settings.autoL, 1)
            extd.autoscaledelay = 1
        End Try
        Try
            If extd.selfile = String.Empty Then ''don't override the user's file selection
                extd.selfile = My.Settings.spinFname
                If extd.selfile = String.Empty Then
                    Select Case extd.mode
                        Case 0
                            extd.selfile = StringTable.GetString(1354191103)
                        Case 1
                            extd.selfile = StringTable.GetString(1354185473)
                        Case 2
                            extd.selfile = StringTable.GetString(1354191001)
                        Case Else

                    End Select
                End If
                ' A bare or relative name is first tried as given, then resolved through
                ' extd.fullfn. If neither path exists the selection is cleared, so later code
                ' never sees a missing file.
                If Not File.Exists(extd.selfile) Then
                    extd.selfile = extd.fullfn(extd.selfile)
                End If
                If Not File.Exists(extd.selfile) Then
                    extd.selfile = String.Empty
                End If
            End If
        Catch ex As Exception
            extd.selfile = String.Empty
        End Try
    End Sub

    Public Sub updatestatbar(ByVal s As String, Optional ByVal i As Image = Nothing)
        ' Does nothing when the viewport is not the main form itself.
        If mfvp IsNot mf Then Exit Sub
        With mfvp
            .CstatusL.Text = String.Empty
            .CstatusL.Image = i
            .ToolStripStatusLabel3.Text = s
            .strip.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Resets the program to a fresh state. The order matters: settings and ports are reloaded
    ''' before the config is cleared. The old widget background is disposed before the first view is
    ''' chosen, and I/O is stopped before the tabs are rebuilt. Any exception is only traced.
    ''' </summary>
    Public Sub restartclean()
        Try
            extd.ctrll.Clear()
            If extd.mode = 0 Then
                vlib.initlib()
            End If
            pio.getports()
            doSettings()
            extd.cfgcurrent = Nothing
            extd.clear()
            mf.Visible = True
            If Not gr Is Nothing Then
                gr.Dispose()
                gr = Nothing
            End If
            If gtabs.SelectedIndex > -1 Then
                firstView()
            End If
            pio.doStopIO()
            pio.ignoreA = 0
            If extd.mode < 2 Then
                ' findViews rebuilds tabs, so it is marshalled to the main form's UI thread.
                mf.Invoke(New MethodInvoker(AddressOf findViews))
                Plugins.addmenu()
                updatestatbar(StringTable.GetString(1354190998), redL)
                If extd.mode = 0 Then
                    wel.welcomeL.Visible = extd.obj.ContainsKey(StringTable.GetString(1354172416))
                End If
            End If
        Catch ex As Exception
            Tracer(StringTable.GetString(1354191033) + ex.Message, 1)
        End Try
    End Sub

    Public Sub dobigr()
        If gr Is Nothing Then Exit Sub
        ' Runs setBigR on gr's UI thread; the 0 argument is ignored.
        gr.Invoke(New doUIThread(AddressOf setBigR), New Object() {0})
    End Sub

    Public Sub setBigR(ByVal x As Object)
        extd.bigr = True
        ' Counts each such request.
        npacket += 1
    End Sub

    ''' <summary>
    ''' Resolves the start view index from the config. In mode 0 a missing entry is first filled
    ''' from the saved user setting. findtab gives 0 when no tab matches.
    ''' </summary>
    Public Sub finishcfg()
        If extd.mode = 0 Then
            If Not extd.cfg.ContainsKey(StringTable.GetString(1354190915)) Then
                extd.cfgstring(StringTable.GetString(1354190915)) = My.Settings.firstview
            End If
            extd.startview = findtab(extd.cfgstring(StringTable.GetString(1354190915)))
        ElseIf extd.mode = 1 Then
            extd.startview = findtab(extd.cfgstring(StringTable.GetString(1354190915)))
        End If
        extd.changePacketSize()
    End Sub

    ''' <summary>
    ''' Creates the core shared objects and returns extd. Any exception is written to the console,
    ''' and whatever extd then holds is still returned.
    ''' </summary>
    Public Function init() As ExtData
        Try
            Dim i As Integer
            ' Fills both rows of the 2x4 ccurvel grid.
            For i = 0 To 3
                ccurvel(0, i) = New ccurve()
                ccurvel(1, i) = New ccurve()
            Next
            traceit = 1
            stream = New StreamC()
            extd = New MExtData()
            pio = New PropIO()
            ' extd.mono is True exactly when the named type resolves in the running runtime. The
            ' DDE server is registered only when it does not.
            Dim mt As Type = Type.GetType(StringTable.GetString(1354190943))
            extd.mono = Not mt Is Nothing
            extd.picCache = New Dictionary(Of String, Image)
            If Not extd.mono Then
                ddeserver = New ddeServerC(StringTable.GetString(1354190946))
                ddeserver.Register()
            End If
            extd.data(StringTable.GetString(1354185313)) = 0
            extd.data(StringTable.GetString(1354185285)) = 0
            extd.data(StringTable.GetString(1354185329)) = 1
            extd.data(StringTable.GetString(1354185301)) = 1
            fentanor.Trigger.extval = 0
        Catch ex As Exception
            Console.Out.WriteLine(StringTable.GetString(1354190971) + ex.Message)
        End Try
        Return extd
    End Function

    ''' <summary>
    ''' Uploads the local file at path what to URL where and returns the server's reply decoded as
    ''' ASCII.
    ''' </summary>
    Public Function uploadPut(ByVal what As String, ByVal where As String) As String
        Dim wc As WebClient = New WebClient()
        Dim asc As ASCIIEncoding = New ASCIIEncoding()
        Return asc.GetString(wc.UploadFile(where, StringTable.GetString(1354190966), what))
    End Function

    ''' <remarks>handle simple post form uploading</remarks>
    Public Function upload(ByVal what As System.Collections.Generic.Dictionary(Of String, String), ByVal where As String) As String
        Dim wc = New WebClient()
        Dim bytes As Byte()
        Dim sb As StringBuilder = New StringBuilder()
        Dim key As String
        wc.Headers.Add(StringTable.GetString(1354190848), StringTable.GetString(1354190867))
        For Each key In what.Keys
            ' Each pair is formatted with its value URL-encoded and the key used as is; the pairs
            ' are concatenated in dictionary order.
            sb.Append(String.Format(StringTable.GetString(1354192843), key, HttpUtility.UrlEncode(what(key))))
        Next
        bytes = Encoding.ASCII.GetBytes(sb.ToString())
        ' The body is sent as ASCII bytes, and the reply is decoded the same way.
        bytes = wc.UploadData(where, StringTable.GetString(1354192858), bytes)
        Return Encoding.ASCII.GetString(bytes)
    End Function

    ''' <summary>
    ''' Returns the header plus all buffered trace lines, oldest first, then empties the buffer.
    ''' </summary>
    Public Function getTrace() As String
        Dim b As New StringBuilder()
        Dim i As Integer
        b.AppendFormat(StringTable.GetString(1354192853), My.Application.Info.Version, My.Settings.emailReg)
        ' After a wrap the oldest entries sit from traceIdx onward, so they are emitted before the
        ' newer entries at 0..traceIdx-1.
        If traceWrap Then
            For i = traceIdx To 100
                b.AppendLine(traceStr(i))
            Next
        End If
        For i = 0 To traceIdx - 1
            b.AppendLine(traceStr(i))
        Next
        traceWrap = False
        traceIdx = 0
        Return b.ToString
    End Function

    ''' <summary>Tracer</summary>
    Public Function Tracer(ByVal astr As String, Optional ByVal serious As Integer = 0) As String
        ' Records astr in the trace buffer and returns it unchanged, so a call can wrap an
        ' expression.
        If traceit <= 0 Then Return astr
        Dim words() As String
        Dim lastw As String
        Dim sb As New StringBuilder()
        Dim st As New StackTrace(True)
        Try
            sb.Append(Format(Now, StringTable.GetString(1354192883)))
            If serious = 1 Then sb.Append(StringTable.GetString(1354192770))
            If astr = String.Empty Then astr = StringTable.GetString(1354192797)
            ' A line starting with "<" is outdented before printing and one starting with ">"
            ' indents later lines. For example, ">open" then "<open" print at the same depth.
            If astr(0) = "<"c Then tlevel = Math.Max(tlevel - 1, 0)
            sb.Append(" "c, tlevel)
            If astr(0) = ">"c Then tlevel = Math.Min(tlevel + 1, 30)
            sb.Append(astr)
            If traceit = 1 And Not astr(0) = "<"c Then
                ' Appends up to three calling frames, skipping frame 0 (Tracer itself). From each
                ' frame only the text after the last backslash is kept.
                For i As Integer = 1 To Math.Min(3, st.FrameCount - 1)
                    words = st.GetFrame(i).ToString.Split("\"c)
                    lastw = words(words.GetUpperBound(0)).Trim
                    If lastw.IndexOf(StringTable.GetString(1354192814)) > -1 Then lastw = lastw.Substring(0, lastw.IndexOf(StringTable.GetString(1354192829)))
                    sb.Append(StringTable.GetString(1354191509) + lastw)
                Next i
            End If
        Catch ex As Exception
            sb.Append(StringTable.GetString(1354192712) + ex.Message)
        End Try
        traceStr(traceIdx) = sb.ToString
        traceIdx += 1
        ' Wraps to slot 0 after 100 entries and flags traceWrap for getTrace.
        If traceIdx >= 100 Then traceIdx = 0 : traceWrap = True
        Return astr
    End Function

    ''' <summary>Get configuration settings in text form</summary>
    ''' <returns>one line for each configuration item in the form name:value</returns>
    Public Function getcfgtext(Optional ByVal fmt As String = "{0}:{1}{2}") As String
        Dim sb As New StringBuilder()
        Dim tname As String
        ' ignoreoffset stays True only while the config is being gathered, and is reset before
        ' formatting.
        extd.ignoreoffset = True
        ' Saves the selected tab's caption as the start view, so the next load reopens it.
        extd.cfgstring(StringTable.GetString(1354190915)) = gtabs.SelectedTab.Tag.ToString
        If extd.title > String.Empty Then
            extd.cfgstring(StringTable.GetString(1354192722)) = extd.title
        ElseIf extd.cfg.ContainsKey(StringTable.GetString(1354192722)) Then
            extd.cfg.Remove(StringTable.GetString(1354192722))
        End If
        ' Optional keys are written when they have a value and removed otherwise, so stale entries
        ' from an earlier config are not emitted.
        If extd.channelList.Count > 0 Then
            extd.cfglist(StringTable.GetString(1354192750)) = extd.channelList
        ElseIf extd.cfg.ContainsKey(StringTable.GetString(1354192750)) Then
            extd.cfg.Remove(StringTable.GetString(1354192750))
        End If
        If extd.termmode = 1 Then
            extd.cfgstring(StringTable.GetString(1354192760)) = StringTable.GetString(1354174428)
        ElseIf extd.cfg.ContainsKey(StringTable.GetString(1354192760)) Then
            extd.cfg.Remove(StringTable.GetString(1354192760))
        End If
        ' Lets the current view's widgets write their own settings into cfg before it is listed.
        If gr IsNot Nothing Then gr.widgets._tocfg(String.Empty)
        extd.ignoreoffset = False
        ' fmt gets the key as {0}, the string value as {1}, and a fixed line ending string as {2}.
        For Each tname In extd.cfg.Keys
            sb.AppendFormat(fmt, tname, extd.cfgstring(tname), StringTable.GetString(1354174922))
        Next
        Return sb.ToString.Replace(StringTable.GetString(1354192759), StringTable.GetString(1354192655))
    End Function

    Public Sub SaveJPG(ByVal image As Image, ByVal szFileName As String, ByVal lCompression As Long)
        Dim myEncoderParameters As New EncoderParameters(1)
        ' For the GDI+ Quality parameter, lCompression is a 0–100 quality level, not a compression
        ' ratio.
        myEncoderParameters.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, lCompression)

        ' findEncoder picks the encoder whose MIME type matches, or returns Nothing when none matches.
        Dim myImageCodecInfo As ImageCodecInfo = findEncoder(StringTable.GetString(1354192647))
        image.Save(szFileName, myImageCodecInfo, myEncoderParameters)
    End Sub

    Public Function getfont(ByVal inf As Font) As Font
        ' Returns the chosen font, or inf unchanged when the dialog is cancelled.
        inmsg = True
        Dim fdlg As New FontDialog
        fdlg.Font = inf
        Dim ret As DialogResult = fdlg.ShowDialog
        inmsg = False
        If ret = DialogResult.OK Then
            Return fdlg.Font
        End If
        Return inf
    End Function


    Public Sub setdirfile(ByRef dir As String, ByRef file As String, ByVal inp As String)
        Dim p As Integer
        ' Treats a missing input as empty; an empty string is neither an existing directory nor
        ' contains a separator.
        If inp Is Nothing Then inp = String.Empty
        If Directory.Exists(inp) Then
            dir = inp
            file = String.Empty
        Else
            ' Splits at the last separator, so on Windows "a\b\c.txt" gives dir "a\b" and file
            ' "c.txt".
            p = inp.LastIndexOf(Path.DirectorySeparatorChar)
            If p > -1 Then
                dir = inp.Substring(0, p)
                file = inp.Substring(p + 1)
            Else
                dir = extd.visdir
                file = inp
            End If
        End If
    End Sub

    ''' <param name="bd">configuration directory</param>
    ''' <param name="inp">current value</param>
    ''' <param name="f">filter</param>
    Public Function getFile(ByVal bd As String, ByVal inp As String, ByVal f As String, Optional ByVal shorten As Boolean = True) As String
        inmsg = True
        Dim od As New OpenFileDialog()
        Dim ret As DialogResult
        Try
            ' VB passes these properties ByRef through temporaries and writes the results back, so
            ' setdirfile sets the dialog's folder and file name directly.
            setdirfile(od.InitialDirectory, od.FileName, extd.makeFileLong(bd, inp))
            od.Filter = f
            ret = od.ShowDialog
        Catch
            Tracer(StringTable.GetString(1354192680))
            od.FileName = String.Empty
            od.InitialDirectory = extd.appdir
            ret = od.ShowDialog()
        End Try
        inmsg = False
        If ret = DialogResult.OK Then
            If shorten Then
                Return extd.makeFileShort(bd, od.FileName)
            Else
                Return od.FileName
            End If
        Else
            Return inp
        End If
    End Function

    Public Function saveFile(ByVal bd As String, ByVal inp As String, ByVal f As String, Optional ByVal shorten As Boolean = True) As String
        inmsg = True
        Dim sd As New SaveFileDialog()
        Dim ret As DialogResult
        ' The result is made relative to bd unless shorten is False; cancelling returns inp
        ' unchanged.
        setdirfile(sd.InitialDirectory, sd.FileName, extd.makeFileLong(bd, inp))
        sd.Filter = f
        ret = sd.ShowDialog
        inmsg = False
        If ret = DialogResult.OK Then
            If shorten Then
                Return extd.makeFileShort(bd, sd.FileName)
            Else
                Return sd.FileName
            End If
        Else
            Return inp
        End If
    End Function

    ''' <summary>Get a new widget type, a string, using the widget dialog editor</summary>
    Public Function gettypew(ByVal inc As String) As String
        inmsg = True
        Dim cfgd = New WidgetDialog()
        ' Cancelling returns the original type string.
        cfgd.type = inc
        If cfgd.ShowDialog = DialogResult.OK Then
            inmsg = False
            Return cfgd.type
        End If
        inmsg = False
        Return inc
    End Function

    ''' <summary>
    ''' Returns the index of the first tab whose Tag matches m ignoring case, or 0 when none
    ''' matches.
    ''' </summary>
    Public Function findtab(ByVal m As String) As Integer
        Dim index As Integer
        For Each p As TabPage In gtabs.TabPages
            If CStr(p.Tag).ToLower = m.ToLower Then
                Return index
            End If
            index += 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sends action x to every registered object in extd.obj.
    ''' </summary>
    Public Sub sendactivate(ByVal x As Object)
        Dim o As fentanor.ExtData.doer
        For Each o In extd.obj.Values
            o.dothis(CInt(x), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Makes tab xo the start view. If it is already selected, its view is rebuilt. Otherwise only
    ''' SelectedIndex is changed.
    ''' </summary>
    Public Sub switchTo(ByVal xo As Object)
        Dim m As TabControl
        Dim p As TabPage
        Dim i As Integer
        i = CInt(xo)
        extd.startview = i
        m = gtabs
        ' Re-selecting the current tab refreshes it instead of switching.
        If m.SelectedIndex = i Then
            p = m.TabPages(i)
            If extd.mode = 1 AndAlso (p.Text = StringTable.GetString(1354185215) Or p.Text = StringTable.GetString(1354185092)) Then
                If extd.connected Then
                    extd.sendStrToCh(extd.ch(7), StringTable.GetString(1354192691))
                Else
                    ' When not connected, the sample buffer is zeroed from index 0 through
                    ' framesamples inclusive. i is reused here because it is not needed after p
                    ' has been fetched.
                    For i = 0 To extd.framesamples
                        extd.qsdata(i) = 0
                    Next
                End If
            End If
            ' p.Name holds the view file path set by addTab. Activation is broadcast only if the
            ' view was built.
            If newview(p, CStr(p.Tag), p.Name) Then
                sendactivate(fentanor.ExtData.does.activate)
            End If
        Else
            m.SelectedIndex = i
        End If
        m = Nothing
    End Sub

    ''' <summary>Find tabs containing viewfiles</summary>
    Public Sub findViews()
        Dim di As New DirectoryInfo(extd.visdir)
        ' Without this permission the tabs are left as they are.
        If Not extd.allow(0) Then Exit Sub
        Tracer(StringTable.GetString(1354192587))
        Dim fi As FileInfo
        ' Removes every tab except the first, from the end backwards so the remaining indices stay
        ' valid.
        For idx As Integer = gtabs.TabCount - 1 To 1 Step -1
            gtabs.TabPages.RemoveAt(idx)
        Next
        ' Plug-in widget types are loaded before any view file is listed.
        doDlls()
        Try
            Dim files() As FileInfo = di.GetFiles(StringTable.GetString(1354192592))
            vList = New List(Of String)()
            vFList = New List(Of String)()
            For Each fi In files
                addTab(fi.FullName)
                Tracer(fi.Name)
            Next
        Catch ex As Exception
            extd.errmsg(ex, StringTable.GetString(1354192620))
        End Try
        Tracer(StringTable.GetString(1354182978))
    End Sub


    ''' <summary>
    ''' Replaces the current view on par with one built from file fname. Before disposal, the old
    ''' widgets save their settings. Returns False when construction or loading fails.
    ''' </summary>
    Public Function newview(ByVal par As Control, ByVal type As String, ByVal fname As String) As Boolean
        extd.ctrll.Clear()
        extd.curctrl = Nothing
        extd.draw = False
        extd.bigr = True
        ' Saves the old view's widget settings into the config before it is disposed.
        If Not gr Is Nothing AndAlso Not gr.widgets Is Nothing Then
            Try
                gr.widgets._tocfg(String.Empty)
                gr.Dispose()
                gr = Nothing
            Catch ex As Exception
                extd.errmsg(ex, StringTable.GetString(1354192520))
            End Try
        End If
        Tracer(StringTable.GetString(1354192530))
        ' This type needs no widget background, so drawing is enabled and the function returns at
        ' once.
        If type = StringTable.GetString(1354173373) Then
            extd.draw = True
            Return True
        End If
        Try
            gr = New WidgetBgnd()
            ' The old controls are removed before the new background is parented, so only one
            ' background remains on the page.
            par.Controls.Clear()
            gr.Parent = par
            gr.init(fname)
        Catch ex As Exception
            extd.errmsg(ex, StringTable.GetString(1354192548))
            Return False
        End Try
        Try
            Tracer(StringTable.GetString(1354192463), 0)
            gr.fromcfg()
            Tracer(StringTable.GetString(1354192466), 0)
            vlib.updateView()
            extd.nextAutoScale = Now
            extd.draw = True
            Tracer(StringTable.GetString(1354192485))
            gr.focusText()
        Catch ex As Exception
            ' On load failure it falls back to the first view. firstView can reach switchTo and
            ' newview again.
            firstView()
            extd.errmsg(ex, StringTable.GetString(1354192500))
            Return False
        End Try
        Return True
    End Function

    ''' <summary>ensure graphics control fills parent container</summary>
    Public Sub TabPage_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Resizes only once both extd and the widget background exist.
        If extd Is Nothing Then
        ElseIf gr Is Nothing Then
        Else
            Try
                gr.resizeP(gtabs.SelectedTab.Size, True)
            Catch ex As Exception
                extd.errmsg(ex, StringTable.GetString(1354192403))
            End Try
        End If
    End Sub

    ''' <summary>add view with configuration name f to the list of views; if the view already exists, redisplay it and re-add it</summary>
    Public Sub addTab(ByVal f As String)
        Try
            Dim cap As String
            Dim tp As TabPage
            Dim m As TabControl = gtabs
            tp = Nothing
            ' The caption is the text after the last separator, without its last four
            ' characters.
            cap = f.Substring(f.LastIndexOf(StringTable.GetString(1354185950)) + 1)
            ' Drops the last four characters. A path whose caption part is shorter than that
            ' throws, and the exception is passed to errTrace.
            cap = cap.Substring(0, Len(cap) - 4)
            If cap = StringTable.GetString(1354192445) Then Exit Sub
            Dim tc As Integer
            ' Every tab with the same caption is cleared for reuse; the last match becomes tp, so
            ' no duplicate tab is added.
            For tc = 0 To m.TabCount - 1
                If m.TabPages(tc).Tag.ToString = cap Then
                    tp = m.TabPages(tc)
                    tp.Controls.Clear()
                    Tracer(StringTable.GetString(1354192331) + cap)
                End If
            Next
            If tp Is Nothing Then
                ' Captions listed in prevent never get a new tab.
                If prevent.IndexOf(cap) > -1 Then Exit Sub
                ntab = New ExtData.TPage()

                gtabs.Controls.Add(ntab)
                tp = ntab
                tp.Tag = cap
                tp.Text = cap
                ' The full file path is kept in Name, and switchTo later passes it to newview.
                tp.Name = f
                AddHandler tp.Resize, AddressOf TabPage_Resize
                tp.ToolTipText = cap
            End If
            m = Nothing
        Catch ex As Exception
            errTrace(ex)
        End Try
    End Sub

    Public Sub NewTab2()
        ' Adds a blank tab page and leaves it in ntab without caption or tag.
        ntab = New ExtData.TPage()

        gtabs.Controls.Add(ntab)
    End Sub

    ''' <summary>
    ''' Returns an assembly's types even when some fail to load.
    ''' </summary>
    Public Function GetTypesHack(objAssembly As System.Reflection.Assembly) As System.Type()
        Dim types() As System.Type = Nothing

        Try
            types = objAssembly.GetTypes
        Catch e As ReflectionTypeLoadException
            ' The exception's array holds the types that did load and Nothing for the ones that
            ' failed, so callers must skip Nothing.
            types = e.Types
        End Try

        Return types
    End Function

    Public Sub gettypes()
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim objTypes() As System.Type = myAssembly.GetTypes
        Dim objType As System.Type
        ' Finds the widget base type by walking each type's base chain for a fixed name. Every
        ' later type that subclasses it is instantiated and registered under its own type string.
        extd.basetype = Nothing
        For Each objType In objTypes
            Dim ntype As System.Type
            If extd.basetype Is Nothing Then
                ntype = objType.BaseType
                Do
                    ' The chain ended without a match, so the loop moves to the next type. This
                    ' also skips the IsSubclassOf check while basetype is still unknown.
                    If ntype Is Nothing Then Continue For
                    If ntype.Name = StringTable.GetString(1354192156) Then
                        extd.basetype = ntype
                        Exit Do
                    End If
                    ntype = ntype.BaseType
                Loop
            End If
            ' Only reached once basetype is set, since every earlier path leaves through Continue
            ' For.
            If objType.IsSubclassOf(extd.basetype) Then
                Dim w As fentanor.wc
                Try
                    ' A type that cannot be created with no arguments, or is not a wc, throws and
                    ' is silently left out.
                    w = CType(System.Activator.CreateInstance(objType), fentanor.wc)
                    Dim s As String = objType.Name.Substring(0, Len(objType.Name) - 1)
                    widgetl(w.type) = objType
                Catch x As Exception

                End Try
            End If
            Dim v As New fentanor.graphV
            widgetl(StringTable.GetString(1354192149)) = v.GetType

        Next
        ' The root element of every view, "allwidgets", is an image widget (WidgetBgnd.NewImage).
        widgetl("allwidgets") = GetType(imageV)

    End Sub

    ''' <summary>load the plug-in assemblies (*gen.dll) and register their widget types as gettypes does</summary>
    Public Sub doDlls()
        Dim di As New DirectoryInfo(extd.plugindir)
        ' Needs basetype from gettypes; without it no plug-in type could be recognised.
        If Not di.Exists Or extd.basetype Is Nothing Then Exit Sub
        For Each fi As FileInfo In di.GetFiles("*gen.dll")
            Try
                For Each t As Type In GetTypesHack(Assembly.LoadFrom(fi.FullName))
                    ' Skips the Nothing entries GetTypesHack returns for types that failed to
                    ' load.
                    If t IsNot Nothing AndAlso t.IsSubclassOf(extd.basetype) Then
                        widgetl(CType(Activator.CreateInstance(t), fentanor.wc).type) = t
                    End If
                Next
            Catch ex As Exception
                errTrace(ex)
            End Try
        Next
    End Sub

    Public Function makepic() As Bitmap
        Dim g As Graphics
        Dim b As Bitmap
        Dim c As Control
        Dim rect As Rectangle
        Dim width As Integer
        Dim height As Integer
        Dim tp As TabPage
        tp = gtabs.SelectedTab
        width = tp.ClientSize.Width : height = tp.ClientSize.Height
        ' The bitmap is 6 pixels larger than the page, leaving a 3-pixel border on each side.
        b = New Bitmap(width + 6, height + 6)
        g = Graphics.FromImage(b)
        For Each c In tp.Controls
            ' Each control is drawn at its page position shifted by 3 pixels into the border.
            rect = New Rectangle(c.Left + 3, c.Top + 3, c.Width, c.Height)
            c.DrawToBitmap(b, rect)
        Next
        ' Three nested 1-pixel frames fill the border: white smoke on the outside, then light
        ' gray, then black next to the content.
        g.DrawRectangle(Pens.WhiteSmoke, 0, 0, width + 5, height + 5)
        g.DrawRectangle(Pens.LightGray, 1, 1, width + 3, height + 3)
        g.DrawRectangle(Pens.Black, 2, 2, width + 1, height + 1)
        Return b
    End Function

    Public Sub getURL(ByVal p As String)
        ' weburl is a format string, and {0} is replaced by p; an absolute URL is opened as it is.
        extd.openurl(If(p.Contains("://"), p, String.Format(extd.weburl, p)))
    End Sub

    Private Function findEncoder(ByVal mimeType As String) As ImageCodecInfo
        Dim i As Integer
        Dim encoders() As ImageCodecInfo
        encoders = ImageCodecInfo.GetImageEncoders()
        For i = 0 To encoders.Length - 1
            If encoders(i).MimeType = mimeType Then
                Return encoders(i)
            End If
        Next i
        Return Nothing
    End Function

    Public Sub smsg(ByVal tmsg As String)
        ' Hides the progress bar, then shows and records the message; st must already exist.
        st.ProgressBar1.Visible = False
        Tracer(tmsg)
        extd.msg(tmsg)
        statusD.Add(tmsg)
    End Sub

    Public Sub saddL(ByVal tmsg As String, Optional ByVal pinc As Integer = 0)
        ' Same as sadd, but pinc is optional.
        sadd(tmsg, pinc)
    End Sub

    ''' <summary>Display new status msg</summary>
    ''' <param name="pinc">increment progress by this amount</param>
    Public Sub sadd(ByVal tmsg As String, ByVal pinc As Integer)
        Tracer(tmsg)
        statusD.Add(tmsg)
        If Not st Is Nothing Then
            ' Clamps progress at Maximum. For example, Value 90 with pinc 20 and Maximum 100 gives
            ' 100 instead of an out-of-range error.
            If st.ProgressBar1.Value + pinc > st.ProgressBar1.Maximum Then
                st.ProgressBar1.Value = st.ProgressBar1.Maximum
            Else
                st.ProgressBar1.Value += pinc
            End If
            Tracer(tmsg.Trim)
            st.Label4.Text = tmsg.Trim
            st.Refresh()
            updatestatbar(tmsg.Trim)
        End If
        ' Pumps pending UI messages so the status form repaints and its quit request can be
        ' registered.
        Application.DoEvents()
        ' A quit request aborts the running operation by throwing to the caller.
        If st IsNot Nothing AndAlso st.quit > 0 Then
            Throw New Exception(StringTable.GetString(1354192161))
        End If
    End Sub

    ''' <summary>Prettyprint number change from values returned by the boards</summary>
    Public Function prettyNum2(ByVal chIdx As Integer, ByVal num As Integer) As String
        Dim tstr As String
        Dim c As extch = extd.ch(chIdx)
        Try
            ' The channel's base selects the format. Base 2 and 16 add a prefix and group digits
            ' in fours, so 255 in base 16 gives the prefix plus "FF". Base -1 gives empty text,
            ' and unknown bases give a fixed placeholder.
            Select Case c.base
                Case 2
                    tstr = StringTable.GetString(1354192191) + spacer(Convert.ToString(num, 2))
                ' Bases 10 and -2 share one numeric format string.
                Case 10, -2
                    tstr = num.ToString(StringTable.GetString(1354192183))
                Case -3
                    tstr = num.ToString(StringTable.GetString(1354192064))
                Case -1
                    tstr = String.Empty
                Case 16
                    tstr = StringTable.GetString(1354180944) + spacer(Convert.ToString(num, 16).ToUpper)
                Case Else
                    tstr = StringTable.GetString(1354192085)
            End Select
            Return tstr
        Catch ex As Exception
            ' Fallback conversion; Convert.ToString accepts only bases 2, 8, 10 and 16, and any
            ' other base ends in an empty result.
            Try
                Return Convert.ToString(num, c.base)
            Catch
            End Try
        End Try
        Return String.Empty
    End Function

    Public Function spacer(ByVal s As String) As String
        Dim i As Integer
        Dim sb As New StringBuilder(String.Empty)
        Dim nchars As Integer
        Dim n As Integer
        n = Len(s)
        ' Splits s into groups of four from the right, with any leftover digits in the first
        ' group. Strings of four characters or fewer are returned unchanged.
        If n < 5 Then Return s
        nchars = n Mod 4
        n = n \ 4
        ' For "10110" (length 5), nchars is 1, so "1" goes first and one group "0110" follows. For
        ' length 8, the first four characters go first and one group follows.
        If nchars > 0 Then
            sb.Append(s.Substring(0, nchars))
            n += 1
        Else
            sb.Append(s.Substring(0, 4))
            nchars = 4
        End If
        ' n now counts all groups, including the first one, which is already written.
        For i = 0 To n - 2
            sb.Append(StringTable.GetString(1354192097))
            sb.Append(s.Substring(nchars + i * 4, 4))
        Next
        Return sb.ToString
    End Function

    Public Function getSciVal(ByVal s As String) As Double
        Dim d As Double
        ' Val reads the leading number, and a final k, m or g (any case after ToLower) scales it.
        ' "2.5k" gives 2500 and "3M" gives 3000000.
        s = s.Trim.ToLower
        d = Val(s)
        ' s must not be blank after trimming, since its last character is read.
        Select Case s(Len(s) - 1)
            Case "k"c
                d = d * 1000
            Case "m"c
                d = d * 1000000
            Case "g"c
                d = d * 1000000000
        End Select
        Return d
    End Function

    Public Function ArrayEquals(ByVal a As String(), ByVal b As String()) As Boolean
        ' Both arrays must be non-null; elements are compared by ordinal, case-sensitive string
        ' equality.
        If a.Length <> b.Length Then Return False
        For i As Integer = 0 To a.Length - 1
            ' Two Nothing elements count as equal.
            If Not String.Equals(a(i), b(i)) Then Return False
        Next i
        Return True
    End Function

    Public Function GetSafeFileName(ByVal Filename As String) As String

        ' Set out parameters of an acceptable file name
        Const replacement As Char = "_"c

        ' A null or empty name gets a fixed default name.
        If Filename Is Nothing OrElse Filename = String.Empty Then
            Return StringTable.GetString(1354192121)
        End If

        ' Each listed string is replaced by an underscore, one after another.
        Filename = Replace(Filename, StringTable.GetString(1354182978), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354185892), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354192117), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354192013), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354192005), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354185950), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354185926), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354183097), replacement)
        Filename = Replace(Filename, StringTable.GetString(1354192029), replacement)
        Return Filename
    End Function
    ''' <summary>Write stack trace to error log</summary>
    ''' <param name="ex">exception catched previously</param>
    ''' <returns>true iff thread should end</returns>
    Public Function errTrace(ByVal ex As Exception) As Boolean
        Dim sb As New StringBuilder()
        ' Walks the whole InnerException chain, joining each message with a fixed separator.
        While Not ex Is Nothing
            sb.Append(ex.Message + StringTable.GetString(1354191509))
            ' A ThreadAbortException anywhere in the chain returns True at once, and nothing is
            ' traced for it.
            If TypeOf ex Is System.Threading.ThreadAbortException Then
                Return True
            End If
            ex = ex.InnerException
        End While
        Tracer(sb.ToString, 1)
        Return False
    End Function

End Module

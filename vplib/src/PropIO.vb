' Finds and opens a serial port, compiles and downloads a program with Propellent or an external
' compiler, then connects and configures the live data stream while keeping byte and error
' counters. doload drives compile, download and, optionally, connectNconfig. startIO shows a
' StatusC dialog that runs connectNconfig, which calls doStartIO; doStartIO builds candidates with
' getvalidports and walks them with openValidPort until a config arrives. lresult gathers Load
' text, tips, log lines and a status level across these calls and is reset with init before each
' attempt, while validPortDict keeps a per-port reason that doiofail1 reports. A nonzero st.quit
' stops the port loops.
Imports System.IO
Imports System.Threading
Imports fentanor
Imports System.Text

Public Class PropIO

    ''' <summary>
    ''' Only touched in doStartIO, which resets a value of 1 to 0.
    ''' </summary>
    Public ignoreA As Integer

    ''' <summary>
    ''' Shared result of the current load or connect attempt; doload, startIO and connectNconfig's
    ''' callers reset it with init, and the other methods add messages to it.
    ''' </summary>
    Public lresult As New ExtData.LoadResult

    Public Const mbyte As Byte = 225

    ''' <summary>
    ''' Counts how many times openValidPort has wrapped past the end of validPortList; getvalidports
    ''' resets it.
    ''' </summary>
    Public numtry As Integer

    ''' <summary>
    ''' Read by getMem to size the memory dump.
    ''' </summary>
    Public memlen As Integer

    ''' <summary>
    ''' Keys are candidate port names and values the latest reason recorded for each; the keys are
    ''' copied into validPortList, and doiofail1 logs every pair.
    ''' </summary>
    Public validPortDict As New Dictionary(Of String, String)
    Public validPortList() As String
    Public allports() As String
    ''' <summary>
    ''' openValidPort finds its next port by looking up this value in validPortList, so it must
    ''' always be one of that array's entries.
    ''' </summary>
    Public curPort As String
    Public portName As String

    ''' <summary>
    ''' doStartIO tests only bit 0 of this field.
    ''' </summary>
    Public conduitstate As Integer

    ''' <summary>
    ''' Set when connectNconfig finishes; getIOStats measures elapsed seconds from it.
    ''' </summary>
    Public connectSince As Date
    Public packetN As Integer
    Public packetMax As Integer
    Public decodeN As Integer
    Public decodeMax As Integer
    ''' <summary>
    ''' These counters are cleared together in connectNconfig, so getIOStats rates cover only the
    ''' current connection.
    ''' </summary>
    Public ioErr As Integer, rxOver As Integer, overrun2 As Integer, overRun As Integer, rcvError As Integer, rxErr As Integer, rx26 As Integer, rxEsc As Integer, rxMism As Integer
    Public rxStartSync As Integer, rxContSync As Integer, rxBadSync As Integer

    Public bytesRcv As Long
    ''' <summary>
    ''' Picks one of two labels by extd.mode; the download and failure messages insert it.
    ''' </summary>
    Public Function itm() As String
        Return If(extd.mode = 1, StringTable.GetString(1354173427), StringTable.GetString(1354193120))
    End Function

    ''' <summary>
    ''' Rebuilds the candidate list and puts curPort on the last entry, so the first openValidPort
    ''' step wraps to index 0.
    ''' </summary>
    Public Sub getvalidports()
        Dim errmsg As String
        Dim nr As String
        validPortDict.Clear()
        errmsg = StringTable.GetString(1354187069)
        ' A missing portName falls back to the same table string that the Select below treats as
        ' the scan-every-port case.
        If portName Is Nothing Then portName = StringTable.GetString(1354186955)

        Select Case portName
            Case StringTable.GetString(1354186955)
                Dim prop As New Propellent(Globals.mf.Handle, True, String.Empty)
                nr = prop.GetComPorts(True)
                prop.Dispose()
                ' Item assignment overwrites rather than throwing, so a port listed twice becomes
                ' a single candidate.
                For Each p As String In nr.Split(","c)
                    validPortDict.Item(p) = errmsg
                Next
            Case Else
                validPortDict.Item(portName) = errmsg
        End Select

        ' ReDim takes an upper bound, so Count - 1 sizes the array to exactly Count entries.
        ReDim validPortList(validPortDict.Count - 1)
        validPortDict.Keys.CopyTo(validPortList, 0)
        curPort = validPortList(validPortList.Length - 1)
        numtry = 0
    End Sub

    Public Sub getports()
        Dim l As New List(Of String)
        ' Split with no separator breaks the text on white-space characters.
        l.AddRange(StringTable.GetString(1354186955).Split())
        allports = l.ToArray
    End Sub

    ''' <summary>
    ''' Returns 0 once com.Open succeeds, 5 after too many passes, or st.quit if that is set from
    ''' elsewhere. Each failed open records its reason in validPortDict for doiofail1. With three
    ''' ports, the first step wraps (numtry 1); the sixth wrap makes numtry 6, so fifteen opens are
    ''' tried before giving up.
    ''' </summary>
    Public Function openValidPort(ByVal br As Integer) As Integer
        Dim nextIdx As Integer
        Do Until st.quit
            ' A 20 ms pause between attempts also keeps the loop from spinning when st.quit is
            ' polled.
            Thread.Sleep(20)
            nextIdx = Array.IndexOf(validPortList, curPort) + 1

            ' Running past the last entry starts a new pass from index 0 and counts it.
            If nextIdx > validPortDict.Count - 1 Then
                nextIdx = 0
                numtry += 1
                If numtry > 5 Then
                    st.quit = 5
                    Return 5
                End If
            End If
            curPort = validPortList(nextIdx)
            sadd(StringTable.GetString(1354186950) + curPort + StringTable.GetString(1354186964), 10)
            Try
                ' Whatever port is open is stopped and closed before the next one is opened.
                pio.doStopIO()
                com.Open(curPort, br)
                Return 0

            Catch ioex As InvalidOperationException
                saddL(StringTable.GetString(1354186990), 0)
                validPortDict.Item(curPort) = StringTable.GetString(1354186992)
            Catch argoor As ArgumentOutOfRangeException
                saddL(StringTable.GetString(1354186898), 1)
                ' The reason includes the baud rate that was passed in.
                validPortDict.Item(curPort) = StringTable.GetString(1354186928) & br
            Catch ioex As IO.IOException
                saddL(StringTable.GetString(1354186840), 1)
                validPortDict.Item(curPort) = StringTable.GetString(1354186853) & ioex.Message
            Catch ex As Exception
                saddL(ex.Message, 1)
                validPortDict.Item(curPort) = StringTable.GetString(1354186871) & ex.Message
            End Try
        Loop
        ' Reached only when st.quit becomes nonzero while looping.
        openValidPort = st.quit
    End Function

    Public Sub sstopio(ByVal i As Integer)
        doStopIO()
    End Sub

    'compile source file
    Public Function loadc(ByVal dbg As String, ByRef fname As String, ByRef dbgname As String) As ExtData.CompileErr
        ' Runs the external compiler on fname and returns a CompileErr whose Error holds any
        ' failure text. fname and dbgname are ByRef and come back naming the output and debug
        ' files, so doload's pname points at the built file afterwards.
        Dim fn, fp As String
        Dim rs As New ExtData.CompileErr
        Dim cplist As New List(Of compileParseItem)
        Dim envvars As New Dictionary(Of String, String)
        Dim outputdir As String = Nothing

        Try
            If Not System.IO.File.Exists(My.Settings.ccompiler) Then
                extd.msg(StringTable.GetString(1354186758) & My.Settings.ccompiler)
                Return rs
            End If

            ' A console is only created when none is visible and the showconsole setting is on; an
            ' existing visible console is reused.
            If Globals.myconsole Is Nothing OrElse Not Globals.myconsole.Visible Then
                If My.Settings.showconsole Then
                    If Globals.myconsole IsNot Nothing Then Globals.myconsole.Close()
                    Globals.myconsole = New mconsole
                    Globals.myconsole.Show(Globals.mf)
                End If
            End If
            Globals.myconsole.tb.Text = String.Empty
            Globals.myconsole.Refresh()

            'load parse info for dos output
            compileParseItem.load(extd.plugindir & StringTable.GetString(1354188787), cplist)

            rs.ScrFile = fname : fn = Path.GetFileNameWithoutExtension(fname)
            fp = Path.GetDirectoryName(fname) : outputdir = fp
            Dim ccexe As String = My.Settings.ccompiler
            Dim ccdir As String = Path.GetDirectoryName(ccexe)
            ' Both environment entries are derived from the compiler's folder; the second is that
            ' folder's parent.
            envvars.Item(StringTable.GetString(1354188676)) = StringTable.GetString(1354188703) & Path.GetDirectoryName(ccexe)
            envvars.Item(StringTable.GetString(1354188717)) = New IO.DirectoryInfo(ccdir).Parent.FullName

            ' The extension chooses between a project build, whose commands come from the
            ' getcompile doer, and a single-file command taken from settings.
            Select Case Path.GetExtension(fname)
                Case StringTable.GetString(1354188730)
                    Dim fl As New List(Of String)
                    Dim outlist As New List(Of String)
                    ' The doer gets both lists; a result of 0 means failure, and fl(0) then holds
                    ' the error text.
                    Dim cmdlists() As List(Of String) = {fl, outlist}
                    fl.Add(My.Settings.cprjcompile)
                    fl.Add(My.Settings.cprjlink)
                    fl.Add(dbg)

                    If CType(extd.obj.Item(StringTable.GetString(1354172416)), ExtData.doer).dothis(ExtData.does.getcompile, cmdlists) = 0 Then
                        rs.Error = fl(0) : Return rs
                    End If

                    ' The first output entry names the built file: fn keeps it whole, while the
                    ' entry is cut to its directory so the loop below creates every output
                    ' directory under outputdir.
                    fn = outlist(0)
                    outlist(0) = Path.GetDirectoryName(outlist(0))
                    For Each s As String In outlist
                        If Directory.Exists(outputdir + StringTable.GetString(1354185950) + s) Then Continue For
                        Directory.CreateDirectory(outputdir + StringTable.GetString(1354185950) + s)
                    Next

                    ' Each command runs in the source folder; its output goes to the console and
                    ' is parsed into rs with the cplist patterns.
                    For Each s In fl
                        extd.callDos(envvars, Path.GetFileName(ccexe), fp, s, Globals.myconsole.tb, rs, cplist)
                    Next
                    fname = System.IO.Path.Combine(fp, fn & StringTable.GetString(1354193258))
                    dbgname = System.IO.Path.Combine(fp, fn & StringTable.GetString(1354188725))
                Case Else
                    ' ccdir is reused here to hold the single-file command template, which
                    ' String.Format fills with fname.
                    ccdir = My.Settings.csinglecompile
                    ' The debug option is appended only once, when debug loading is on and the
                    ' template lacks it.
                    If extd.loaddebug And Not ccdir.Contains(StringTable.GetString(1354188608)) Then ccdir += StringTable.GetString(1354188633)
                    extd.callDos(envvars, Path.GetFileName(ccexe), fp, String.Format(ccdir, fname), Globals.myconsole.tb, rs, cplist)
                    fname = System.IO.Path.Combine(fp, fn & StringTable.GetString(1354193258))
                    dbgname = System.IO.Path.Combine(fp, fn & StringTable.GetString(1354188725))
            End Select
            Return rs

        Catch ex As Exception
            rs.Error = ex.Message
            Return rs
        End Try
    End Function

    'main download function, called from ext.load
    Public Function doload(ByVal arg As Dictionary(Of String, Object)) As ExtData.LoadResult
        ' Reads its settings from st.arg, compiles or skips compiling by pname's suffix, finds a
        ' port, downloads, and may then connect and configure. lresult.Fail is cleared only at the
        ' end, so every Exit Try leaves it as init set it.
        Dim term As String = String.Empty
        Dim stage As String = String.Empty
        Dim needdbg As Boolean, haddbg As Boolean
        Dim doconfig As Boolean
        Dim syncloadmem As Boolean
        Dim port, pname As String
        Dim dbg As Integer
        Dim loaddebug As Boolean
        Dim prop As Propellent

        Try
            sadd(StringTable.GetString(1354188627), 1)
            pname = CType(st.arg.Item(StringTable.GetString(1354193215)), String)
            dbg = CType(st.arg.Item(StringTable.GetString(1354193099)), Integer)
            loaddebug = CType(st.arg.Item(StringTable.GetString(1354193114)), Boolean)

            port = CType(st.arg.Item(StringTable.GetString(1354193109)), String)

            ' A port with the marker suffix, or a specific port name, asks for a scan; the suffix
            ' is removed first.
            If port.EndsWith(StringTable.GetString(1354192005)) Then
                port = port.Substring(0, Len(port) - 1) : needdbg = True
            ElseIf port.ToLower = StringTable.GetString(1354188656) Then
                needdbg = True
            End If

            lresult.init() 'init exception, status and Load 
            sadd(StringTable.GetString(1354188555), 1)
            ' stage records the current step, so the catch below can name where the load failed.
            stage = StringTable.GetString(1354188565)

            prop = New Propellent(Globals.mf.Handle, True, String.Empty)

            prop.SerialSearchMethod = 0

            doconfig = CType(st.arg.Item(StringTable.GetString(1354180632)), Boolean)
            syncloadmem = True


            sadd(StringTable.GetString(1354188603), 10)
            doStopIO()

            ' A pname with this suffix is downloaded as given, so compiling is skipped and an
            ' empty CompileErr stands in.
            If pname.EndsWith(StringTable.GetString(1354188505)) Then
                lresult.Compile = New ExtData.CompileErr
            Else

                ' These two suffixes build through loadc and set haddbg, which later skips the
                ' config step and the source hierarchy.
                If pname.EndsWith(StringTable.GetString(1354188502)) Or pname.EndsWith(StringTable.GetString(1354188526)) Then
                    Dim dbgname As String = StringTable.GetString(1354181196)
                    If dbg = 0 Then dbgname = StringTable.GetString(1354188536)
                    sadd(StringTable.GetString(1354188534) & dbgname, 10)
                    haddbg = True
                    lresult.Compile = loadc(dbgname, pname, lresult.dbgfile)
                    If lresult.Compile.Error > String.Empty Then Exit Try
                Else

                    sadd(StringTable.GetString(1354193199), 10)
                    lresult.Compile = prop.CompileSource(pname, True)
                    If lresult.Compile.Error > String.Empty Then Exit Try
                End If
            End If

            ' dbg 2 produces documentation only, and nothing is downloaded.
            If dbg = 2 Then
                If Not haddbg Then
                    sadd(StringTable.GetString(1354188457), 10)
                    stage = StringTable.GetString(1354188469)
                    lresult.Documentation = prop.CompileSourceDocs(pname).ToString
                End If

            Else
                If Not needdbg Then
                    term = port
                    ' The text after the first three characters, such as "7" from "COM7", is
                    ' turned into a number through vali.
                    prop.SerialSearchMethod = CUInt(vali(term.Substring(3)))
                    ' A port the system does not list is treated as needing a scan.
                    If Not My.Computer.Ports.SerialPortNames.Contains(term) Then needdbg = True
                End If
                If needdbg Then 'scan com ports to find one with a prop, or next prop
                    stage = StringTable.GetString(1354188381)
                    sadd(StringTable.GetString(1354188397) & itm, 10)
                    prop.SerialSearchMethod = 0
                    If extd.mode = 1 Then
                        prop.SerialSearchRules = StringTable.GetString(1354188400)
                        term = prop.GetComPorts(True)
                    Else
                        term = StringTable.GetString(1354172818) & CStr(prop.GetPropVersion().ComPort)
                    End If
                    ' With no port found, the log, tip and Load messages are filled and the
                    ' download is abandoned with status unchanged.
                    If term = StringTable.GetString(1354188292) Or term = String.Empty Then
                        If Not prop.SerialSearchRules = StringTable.GetString(1354188304) Then
                            lresult.log.AppendFormat(StringTable.GetString(1354188329), itm, prop.SerialSearchRules, StringTable.GetString(1354174922))
                        Else
                            lresult.log.AppendFormat(StringTable.GetString(1354188250), itm, StringTable.GetString(1354174922))
                        End If

                        lresult.tip.AppendLine(StringTable.GetString(1354193136) & itm & StringTable.GetString(1354193048))
                        lresult.Load = StringTable.GetString(1354188262) & itm
                        Exit Try
                    End If
                End If

                validPortDict.Item(term) = StringTable.GetString(1354188172)

                ' Saving the port makes it doStartIO's first candidate on the next connect.
                My.Settings.port = term : lresult.port = term
                ' Status 1 tells doiofail1 that a port was chosen; doStartIO later raises it to 2
                ' and 3.
                lresult.status = 1

                sadd(StringTable.GetString(1354188177), 10)
                stage = StringTable.GetString(1354188198) & itm
                If haddbg Then 'compiled with debug
                    If syncloadmem Then
                        ' dbg 1 writes to EEPROM and runs; any other value loads to RAM.
                        prop.DownloadToPropeller(If(pname.EndsWith(StringTable.GetString(1354188505)), pname, String.Empty), If(dbg = 1, Propellent.LoadType.EEPROM_RUN, Propellent.LoadType.RAM))
                    End If
                    extd.loaded = True
                Else
                    If syncloadmem Then
                        prop.DownloadToPropeller(If(pname.EndsWith(StringTable.GetString(1354188505)), pname, String.Empty), If(dbg = 1, Propellent.LoadType.EEPROM_RUN, Propellent.LoadType.RAM))
                    End If
                    extd.loaded = True
                    'do sync config
                    If doconfig Then
                        stage = StringTable.GetString(1354180632)
                        ' Called directly on this thread; a failure there skips the final Fail =
                        ' False.
                        connectNconfig(Nothing)
                        If lresult.Fail Then Exit Try
                        extd.hasDebug = loaddebug
                    End If
                End If
            End If

            prop.SerialSearchMethod = 0
            stage = StringTable.GetString(1354188210)
            If Not haddbg Then
                prop.GetPropSourceHierarchy()
            End If
            lresult.Fail = False

        Catch ex As Exception
            ' stage tells which step threw, and doiofail1 turns the status level into user
            ' messages.
            doiofail1(StringTable.GetString(1354188125) & stage & StringTable.GetString(1354192029) & ex.Message)
        End Try
        Return lresult
    End Function


    ''' <summary>
    ''' Tells every doer about the connect first. In mode 1 it makes at most two passes; a failed
    ''' dialog clears loaded, so the second pass goes through gomain. In other modes it makes one
    ''' dialog attempt, and loadmsg decides the result.
    ''' </summary>
    Public Function startIO(ByVal i As Object) As Boolean
        Dim d As ExtData.doer
        For Each d In extd.obj.Values
            d.dothis(ExtData.does.preconnect)
        Next

        If extd.mode = 1 Then
            For n As Integer = 0 To 1
                If extd.connected Then Return True

                If Not extd.loaded Then
                    If extd.mainform.dothis(ExtData.does.gomain) = 1 Then
                        extd.loaded = True
                        Return True
                    End If
                    Return False
                End If

                lresult.init()
                ' The StatusC dialog is given connectNconfig as its callback, which does the
                ' actual connect.
                st = New StatusC(StringTable.GetString(1354188142), 5000, AddressOf connectNconfig)

                st.ShowDialog(Globals.mf)
                If lresult.Fail = True Or lresult.Load > String.Empty Then
                    ' Clearing loaded sends the second pass through the dothis(gomain) branch rather
                    ' than straight back to the dialog.
                    extd.loaded = False
                    Continue For 'loop around and try again
                End If
                Return True
            Next
            extd.loadmsg(lresult, True)
            Return False
        Else
            If extd.connected Then Return True
            lresult.init()
            st = New StatusC(StringTable.GetString(1354188142), 5000, AddressOf connectNconfig)
            st.ShowDialog(Globals.mf)
            lresult.tip.AppendLine(StringTable.GetString(1354188159))
            extd.loaded = extd.loadmsg(lresult, True)
            Return extd.loaded
        End If
    End Function

    ''' <summary>
    ''' Fills lresult with text matched to how far the attempt got: status 0 nothing, 1 a port
    ''' chosen by doload, 2 a port opened, 3 a config received. A quit code of 10 or 11 drops ex, so
    ''' the exception text is not logged.
    ''' </summary>
    Public Sub doiofail1(Optional ByVal ex As String = Nothing)
        Select Case st.quit
            Case 11
                lresult.log.AppendLine(StringTable.GetString(1354187985))
                lresult.tip.AppendLine(StringTable.GetString(1354188026))
                ex = Nothing
            Case 10
                lresult.log.AppendLine(StringTable.GetString(1354187905))
                ex = Nothing
        End Select

        Select Case lresult.status
            Case 0
                lresult.Load = StringTable.GetString(1354187922)
                lresult.tip.AppendLine(StringTable.GetString(1354193136) & itm & StringTable.GetString(1354187966))
            Case 1 'no propeller
                lresult.Load = StringTable.GetString(1354187876)
                lresult.tip.AppendLine(StringTable.GetString(1354187780))
            Case 2 'validports found but no prop
                lresult.Load = StringTable.GetString(1354189777)
                lresult.tip.AppendLine(StringTable.GetString(1354187780))
                lresult.tip.AppendLine(StringTable.GetString(1354189815))
                lresult.tip.AppendLine(StringTable.GetString(1354189644))
            Case 3 'prop but start failed
                lresult.Load = StringTable.GetString(1354189570)
        End Select

        If ex IsNot Nothing Then lresult.log.AppendLine(ex)
        ' Below status 3, the reason recorded for every candidate port is listed.
        If lresult.status < 3 Then
            For Each p As String In validPortDict.Keys
                lresult.log.AppendFormat(StringTable.GetString(1354189603), p, validPortDict.Item(p), StringTable.GetString(1354174922))
            Next
        End If
    End Sub

#Region "ConnectL1"
    ''' <summary>
    ''' Always returns 0; the outcome is carried by lresult.Fail and Load instead. doStartIO returns
    ''' 0 when the config matches the stored one, 1 when it must be applied, and a quit code above 1
    ''' otherwise.
    ''' </summary>
    Public Function connectNconfig(ByVal arg As Dictionary(Of String, Object)) As Integer
        Dim r As Integer

        sadd(StringTable.GetString(1354188142), 10)
        Try
            r = doStartIO()
            If r > 1 Then
                doiofail1()
                GoTo cktreturn
            End If

            ' Or-ing bit 0 in means only bits 1 and 2 must be set: 6 or 7 pass, while 5 gives 5
            ' and fails.
            If (pio.conduitstate Or 1) <> 7 Then
                extd.disconnectProp()
                lresult.Load = StringTable.GetString(1354189623)
                lresult.tip.AppendLine(StringTable.GetString(1354189548))
                GoTo cktreturn
            End If

            ' Only a new or changed config is applied and announced to the doers.
            If r = 1 Then
                For Each d As ExtData.doer In extd.obj.Values
                    d.dothis(ExtData.does.postconnected)
                Next
                If extd.mode = 0 Then
                    If CStr(gtabs.SelectedTab.Tag) <> StringTable.GetString(1354173373) OrElse CType(gtabs.SelectedTab.Controls(0), basetab).switchonconfig Then firstView()
                End If
                docfg(com.cfg) 'this calls finishcfg for all doers
            End If

            com.Send(-1, 2)
            com.iomode = PData.iom.ReadData
            Tracer(String.Format(StringTable.GetString(1354189410), extd.intspacket, extd.wirePacketLen), 0)
            updatestatbar(String.Format(StringTable.GetString(1354189315), extd.connectbaud / 1000), greenL)

            ' Clears qslen \ 4 elements, for example 100 elements when qslen is 400.
            Array.Clear(extd.qsdata, 0, extd.qslen \ 4)

            ' Counters are reset here, after the link is ready, so getIOStats reports rates for
            ' this connection alone.
            connectSince = Now
            tracestats = True
            dosync = True
            packetN = 0 : decodeN = 0 : decodeMax = 0
            bytesRcv = 0 : ioErr = 0 : rcvError = 0 : rxOver = 0 : overrun2 = 0 : overRun = 0 : rxErr = 0 : rxEsc = 0 : rxMism = 0
            rx26 = 0 : rxStartSync = 0 : rxContSync = 0 : rxBadSync = 0
            com.Flush()
        Catch ex As Exception
            lresult.Load = StringTable.GetString(1354189344)
            lresult.Exception = ex
            GoTo cktreturn
        End Try
        extd.draw = True
        ' In mode 0 the view switches only when the tab at index 1 is not selected.
        If extd.mode = 1 OrElse (extd.mode = 0 AndAlso Not gtabs.SelectedIndex = 1) Then switchTo(extd.startview)

        Dim g As fentanor.graphV
        'do initautos here
        For Each g In extd.allgraphs
            g.autoinit()
        Next

        Tracer(StringTable.GetString(1354182978), 0)
        lresult.Fail = False
        Return 0

' Shared failure exit: sync stops and the device is disconnected.
cktreturn:
        dosync = False
        extd.disconnectProp()
        Return 0 'didnt load
    End Function
#End Region

#Region "docfg"
    ''' <summary>
    ''' Stores the config and rejects it when varlen is over 400, for example 401, before finishcfg
    ''' runs. cfgcurrent is set only after the graph and scope setup succeed, which lets the next
    ''' doStartIO return 0 on a matching config.
    ''' </summary>
    Public Function docfg(ByVal cs() As String) As Boolean
        Try
            extd.cfgstr = cs
            If extd.varlen > 400 Then lresult.Load = StringTable.GetString(1354189257) : lresult.tip.AppendLine(StringTable.GetString(1354189283) & extd.varlen & StringTable.GetString(1354189123)) : Return False

            finishcfg() : extd.starttime = Now
            If gr IsNot Nothing Then
                Try
                    gr.fromcfg()
                    If extd.mode = 1 Then mpscope.initverts()
                Catch ex As Exception
                    lresult.Exception = ex
                    lresult.Load = StringTable.GetString(1354189570)
                    lresult.tip.AppendLine(StringTable.GetString(1354189155))
                    Return False
                End Try
            End If
            extd.cfgcurrent = com.cfg
            For Each d As ExtData.doer In extd.obj.Values
                d.dothis(ExtData.does.parsedconfig)
            Next
        Catch ex As Exception
            lresult.Load = StringTable.GetString(1354189344)
            lresult.Exception = ex
            Return False
        End Try
    End Function

#End Region

#Region "doStartIO & subs, S"

    ''' <summary>
    ''' Returns 0 or 1 as connectNconfig expects, or a quit code above 1. It tries one port per
    ''' pass: status 2 once opened and 3 once havecfg succeeds, and a port with no config gets a
    ''' reason before the next one is tried.
    ''' </summary>
    Public Function doStartIO() As Integer
        Dim quitCode As Integer
        If ignoreA = 1 Then ignoreA = 0
        ' Turns off, for the whole process, the Windows Forms check on control access from other
        ' threads.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        extd.infile = False
        Do While extd Is Nothing
            Thread.Sleep(20)
        Loop

        ' A baud above 120000, such as 230400, drops to 115200 and is saved back to settings
        ' unless extd.allow(1) holds.
        If My.Settings.baud > 120000 And Not extd.allow(1) Then My.Settings.baud = 115200

        extd.connectbaud = My.Settings.baud
        portName = My.Settings.port
        getvalidports()
        Do Until st.quit
            Try
                quitCode = openValidPort(extd.connectbaud)
                If quitCode > 0 Then Return quitCode

                lresult.status = 2 ' found port
                com.iomode = PData.iom.ReadCfg
                If com.havecfg(3200) Then
                    lresult.status = 3
                    portName = curPort
                    extd.connected = True
                    ' 1 means the config must be applied: there is none yet, it differs, or
                    ' conduitstate bit 0 is clear.
                    If extd.cfgcurrent Is Nothing Then Return 1
                    If Not ArrayEquals(com.cfg, extd.cfgcurrent) Then Return 1
                    If (conduitstate And 1) = 0 Then Return 1
                    Return 0

                End If
                validPortDict.Item(curPort) = StringTable.GetString(1354189106)

            Catch ex As Exception
            End Try
        Loop
        Return st.quit
    End Function
#End Region


#Region "doStopIO"
    ''' <summary>
    ''' In mode 1 with channels, writes 0 to a variable's address: varptr plus boffset shifted left
    ''' by 2, so boffset 3 adds 12. Send and close errors are only traced; the status bar and
    ''' connected flag are updated either way.
    ''' </summary>
    Public Function doStopIO() As Integer
        Try
            If extd.mode = 1 AndAlso extd.ch.Count > 0 Then
                extd.send(extd.varptr + (extd.lookup(StringTable.GetString(1354189049), True).boffset << 2), 0)
            End If
            com.Send(-1, 7, True)
            com.Close()
        Catch ex As Exception
            Tracer(StringTable.GetString(1354189043), 1)
        End Try

        updatestatbar(StringTable.GetString(1354190998), Nothing)
        extd.connected = False
        Return 0
    End Function

#End Region
    Public Function getIOStats() As String
        If extd.connected = False Then
            Return StringTable.GetString(1354188956)
        End If
        Dim i As Integer
        Dim sb As New StringBuilder()
        ' names must line up one for one with counts below.
        Dim names() As String = Split(StringTable.GetString(1354188960), StringTable.GetString(1354180952))
        ' These entries must stay in the same order as names. The first one is the byte
        ' count in whole thousands.
        Dim counts() As Long = {bytesRcv \ 1000, rcvError, rxOver, overRun, ioErr, rxErr, rxEsc, rxMism, rxStartSync, rxContSync, rxBadSync, overrun2, rx26}
        ' Assigning TotalSeconds to an Integer rounds it to whole seconds.
        Dim sec As Integer = Now.Subtract(connectSince).TotalSeconds
        sb.AppendFormat(StringTable.GetString(1354188822), extd.wirePacketLen, extd.varlen, extd.qslen, extd.tvlen, extd.fzlen)
        sb.AppendLine()
        sb.AppendFormat(StringTable.GetString(1354190832), connectSince.ToShortTimeString, sec)
        sb.AppendLine()
        For i = 0 To UBound(counts)
            ' Zero counters are left out; / is floating division in VB, so zero seconds gives
            ' Infinity rather than an exception.
            If Not counts(i) = 0 Then sb.AppendFormat(StringTable.GetString(1354190765), names(i), counts(i), counts(i) / sec)
        Next
        sb.AppendLine()
        ' With packetN or decodeN at 0, the averages come out as NaN instead of throwing.
        sb.AppendFormat(StringTable.GetString(1354190773), packetN, bytesRcv / packetN, packetMax, packetN / sec)
        sb.AppendLine()
        sb.AppendFormat(StringTable.GetString(1354190704), decodeN, bytesRcv / decodeN, decodeMax, decodeN / sec)
        Return sb.ToString
    End Function


    ''' <summary>
    ''' Returns at once when memptr is 0. It connects through startIO if needed, then asks for
    ''' memory up to three times, waiting 200 ms each time; success shows when iomode has become
    ''' doNothing.
    ''' </summary>
    Public Sub getMem()
        If extd.memptr = 0 Then Return
        Dim i, j, vx As Integer
        Dim sb As System.Text.StringBuilder
        Try
            sb = New System.Text.StringBuilder
            If extd.connected = False And Not startIO(0) Then Return

            For vx = 0 To 2
                com.iomode = PData.iom.ReadMem : com.Send(-1, 1, True)
                Threading.Thread.Sleep(200)
                If com.iomode = PData.iom.doNothing Then
                    sb.AppendFormat(StringTable.GetString(1354190650), memlen, extd.wirePacketLen \ 4, memlen \ extd.wirePacketLen)
                    ' vx becomes the value index here; that is safe only because the method
                    ' returns right after the dump.
                    vx = 0
                    ' Prints memlen \ wirePacketLen + 1 rows of wirePacketLen \ 4 values; memlen
                    ' 256 and wirePacketLen 64 give 5 rows of 16.
                    For i = 0 To memlen \ extd.wirePacketLen
                        sb.AppendFormat(StringTable.GetString(1354190544), StringTable.GetString(1354174922), i)
                        For j = 1 To extd.wirePacketLen \ 4
                            sb.AppendFormat(StringTable.GetString(1354190574), extd.vals(vx))
                            vx += 1
                        Next
                    Next
                    extd.msg(sb.ToString) : extd.nowintidx = memlen : extd.infile = True
                    Return
                End If
            Next
            Throw New Exception(StringTable.GetString(1354190585))
        Catch ex As Exception
            extd.errmsg(ex, StringTable.GetString(1354190473))
        End Try
        ' Reached only after the error path, since the early returns above skip it.
        com.iomode = PData.iom.KeepClear
    End Sub
End Class

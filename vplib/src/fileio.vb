' Reads and writes captured channel data and configuration text as comma-separated text,
' tab-separated text or a MAT-style binary layout, choosing the format from the file extension.
' The dialog routines set inmsg while a dialog is open, pass the chosen name to doSave or to the
' opencsv and openmat readers, and report through Tracer. Configuration text is the run of leading
' lines before a line starting with "date,". That lets readCfgFile serve both config files and CSV
' files, and savecsv writes the same block ahead of its "date,time" marker. Readers fill the
' shared extd.vals and extd.qsdata buffers and set extd.nowintidx, and savers read those buffers
' or the first graph's on-screen points.
Imports System
Imports System.Text
Imports System.Math
Imports System.Windows.Forms
Imports System.IO
Imports System.Collections.Generic

Imports fentanor.globals
Imports fentanor.screens
Imports fentanor

Public Class fileio
    ''' <summary>
    ''' The matfmt value is the first integer of each MAT variable header, and matread uses it to
    ''' pick the element width.
    ''' </summary>
    Public Enum matfmt As Integer
        mdouble = 0
        msingle = 10
        minteger = 20
    End Enum

    ''' <summary>
    ''' Element 0 is skipped. An argument ending in ".vph" (any case) goes to Plugins.addNewComp,
    ''' and any exception from that call is discarded. Every other argument is stored in spinFname
    ''' and sets doedit, so with several such arguments the last one wins.
    ''' </summary>
    Public Shared Sub parseCommandLine(ByVal sall As String())
        Dim i As Integer
        For i = 1 To sall.Length - 1
            Dim s As String = sall(i).ToLower()
            If s.EndsWith(".vph") Then
                Try
                    Plugins.addNewComp(sall(i))
                Catch ex As Exception
                End Try
            Else
                My.Settings.spinFname = sall(i)
                doedit = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' With doall the filter offers the full-data formats including .mat; otherwise it offers
    ''' images plus CSV/TXT of the current screen. newfile is passed as True, so savecsv writes its
    ''' header rows.
    ''' </summary>
    Public Shared Sub doSavedial(Optional ByVal doall As Boolean = False)
        Dim d As New SaveFileDialog
        If doall Then
            d.Filter = "All formats  (*.csv,*.txt,*.mat)|*.csv;*.txt;*.mat|All files (*.*)|*.*"
        Else
            d.Filter = "All formats (*.jpg,*.png,*.csv,*.txt)|*.jpg;*.png;*.csv;*.txt;|All files (*.*)|*.*"
        End If

        ' inmsg stays True while the modal dialog is up and is cleared whatever the dialog result.
        inmsg = True
        d.InitialDirectory = extd.datadir
        If d.ShowDialog(mf) = DialogResult.OK Then
            doSave(d.FileName, doall, True)
        End If
        d.Dispose()
        inmsg = False
    End Sub

    ''' <summary>
    ''' The extension is the text after the last dot, lower-cased. A name with no dot gives
    ''' LastIndexOf = -1, so the whole name is compared and lands in the "Can't save" branch. JPEG
    ''' output uses quality 100, and ".txt" is the same writer as ".csv" with a tab separator.
    ''' </summary>
    Public Shared Sub doSave(ByVal f As String, ByVal doall As Boolean, ByVal newfile As Boolean)
        Dim t As String = f.Substring(f.LastIndexOf(".") + 1).ToLower
        Try
            mf.Cursor = Cursors.WaitCursor
            If t = "jpg" Then
                SaveJPG(makepic(), f, 100)
            ElseIf t = "csv" Then
                savecsv(f, ",", doall, newfile)
            ElseIf t = "png" Then
                makepic().Save(f)
            ElseIf t = "txt" Then
                savecsv(f, vbTab, doall, newfile)
            ElseIf t = "mat" Then
                savemat(f, doall)
            Else
                Tracer("Can't save " + f, 0)
            End If

            mf.Cursor = Cursors.Arrow
            Tracer(f, 0)
        Catch
            Tracer("Failed to save " + f, 0)
        End Try
    End Sub

    Public Shared Sub doOpen(Optional ByVal doall As Boolean = False)
        Dim d As New OpenFileDialog
        d.Filter = "All formats  (*.csv,*.txt,*.mat)|*.csv;*.txt;*.mat|All files (*.*)|*.*"
        d.InitialDirectory = extd.datadir
        inmsg = True
        If d.ShowDialog(mf) = DialogResult.OK Then
            ' Same extension rule as doSave: ".txt" is read as tab-separated and ".csv" as
            ' comma-separated.
            Dim t As String = d.FileName.Substring(d.FileName.LastIndexOf(".") + 1).ToLower
            Try
                mf.Cursor = Cursors.WaitCursor
                If t = "csv" Then
                    opencsv(d.FileName, ",")
                ElseIf t = "txt" Then
                    opencsv(d.FileName, vbTab)
                ElseIf t = "mat" Then
                    openmat(d.FileName)
                Else
                    Tracer("Can't save " + d.FileName, 0)
                End If
                mf.Cursor = Cursors.Arrow
                Tracer(d.FileName, 0)
            Catch
                Tracer("Failed to open " + d.FileName, 0)
            End Try
        End If
        inmsg = False
        d.Dispose()
    End Sub

    ''' <summary>
    ''' Order matters: firstView runs before cfgstr is assigned, and finishcfg then consumes cfgstr
    ''' before the start view is shown. Only vpex is caught, so other exception types reach the
    ''' caller.
    ''' </summary>
    Public Shared Sub processcfg(ByVal s As String())
        Try
            firstView()
            extd.cfgstr = s
            finishcfg()
            switchTo(extd.startview)
        Catch ex As vpex
            extd.errmsg(ex, "Error reading config file.")
        End Try
    End Sub

    ''' <summary>
    ''' processcfg runs only when reading finished without a vpex, because the catch exits the sub
    ''' first.
    ''' </summary>
    Public Shared Sub readcfg(ByVal f As String)
        Dim sr As StreamReader = Nothing
        Dim s As String()

        Try
            sr = New StreamReader(f)
            s = readCfgFile(sr, False)
        Catch ex As vpex
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
            extd.errmsg(ex, "Failed to read configuration " + f)
            Exit Sub
        End Try

        processcfg(s)
    End Sub

    Public Shared Sub savecfg(ByVal f As String)
        Dim sw As StreamWriter = Nothing
        Try
            sw = New StreamWriter(f)
            sw.Write(getcfgtext())
            sw.Close()
        Catch ex As vpex
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
            extd.errmsg(ex, "Failed to save configuration " + f)
        End Try
    End Sub

    ''' <summary>
    ''' Lines are collected until end of stream or the first line whose lower-cased text starts with
    ''' "date,". That marker is consumed but not returned, so the reader is left on the line after
    ''' it. Example: "a", "b", "Date,time", "x" returns {"a","b"}, and the next ReadLine gives "x".
    ''' The csv argument does not affect the result.
    ''' </summary>
    Public Shared Function readCfgFile(ByRef r As StreamReader, ByVal csv As Boolean) As String()
        Dim sl As New List(Of String)
        While Not r.EndOfStream
            Dim s As String = r.ReadLine().Replace(vbCr, String.Empty)
            If s.ToLower.StartsWith("date,") Then
                Exit While
            End If
            sl.Add(s)
        End While

        Return sl.ToArray
    End Function

    ''' <summary>
    ''' readCfgFile is called only to move the reader past the config block and its marker. Each
    ''' remaining row is split on spacer, and column chselect is parsed with Val, so non-numeric
    ''' text adds 0. A row with fewer columns than chselect+1 throws.
    ''' </summary>
    Public Shared Sub opencsvgen(ByVal filename As String, ByVal spacer As Char, ByVal chselect As Integer, ByRef listS As System.Collections.Generic.List(Of Double))
        Dim sr As StreamReader = Nothing
        sr = New StreamReader(filename)
        readCfgFile(sr, True)
        While Not sr.EndOfStream
            Dim t As String = sr.ReadLine
            Dim l() As String
            l = t.Split(spacer)
            listS.Add(Val(l(chselect)))

        End While
        sr.Close()
    End Sub

    Public Shared Sub savecsvgen(ByVal filename As String, ByVal sp As Char, ByVal b As Byte())
        Dim sw As StreamWriter = Nothing
        sw = New StreamWriter(filename)
        ' The "date,time" marker is what readCfgFile stops at when this file is read back.
        sw.WriteLine("date,time")

        With extd
            Dim i As Integer
            ' Exactly 600 rows are written, so b needs at least 600 elements. Example: sp "," and
            ' b(3) = 200 give the row "3,200".
            For i = 0 To 600 - 1
                sw.WriteLine("{0}{1}{2}", i, sp, CInt(b(i)))
            Next

        End With
        sw.Close()
    End Sub

    ''' <summary>
    ''' Reads a file in savecsv's layout. The views are reset, the config block is read and applied
    ''' with finishcfg (wirePacketLen and connectbaud are set before it runs), and then every data
    ''' row is loaded into the shared buffers.
    ''' </summary>
    Public Shared Sub opencsv(ByVal filename As String, ByVal sp As Char)

        Dim totCh As Integer
        Dim nowCh As Integer
        Dim binaryformat As Boolean = sp = vbTab

        Dim endstatus(4) As Byte
        Dim sr As StreamReader = Nothing
        Try
            firstView()
            restartclean()
            sr = New StreamReader(filename)

            'read config file                
            extd.wirePacketLen = 8
            extd.connectbaud = 2000000
            extd.cfgstr = readCfgFile(sr, binaryformat)
            finishcfg()

            Dim s As String
            ' These two lines are the channel-name row and the unit row that savecsv writes after
            ' the marker.
            sr.ReadLine()
            sr.ReadLine()
            Dim value As Integer
            Dim fields() As String
            Dim frameIdx As Integer
            ' Comma files carry sample and time columns before the channels, and tab files carry
            ' only time, matching what savecsv writes for each separator.
            Dim coff As Integer = If(sp <> vbTab, 2, 1)
            frameIdx = 0
            While Not sr.EndOfStream
                s = sr.ReadLine
                fields = s.Split(sp)
                For nowCh = 0 To extd.numCh - 1
                    ' The time column (and in comma files the sample column before it) is skipped.
                    ' On a short row, value keeps the previous channel's value.
                    If UBound(fields, 1) >= nowCh + coff Then
                        ' Each field is parsed with Val, scaled by the channel's mul and rounded
                        ' by CInt.
                        value = CInt(extd.ch(nowCh).mul(Val(fields(nowCh + coff))))
                    End If


                    ' Analog values are stored interleaved in vals, row by row and channel by
                    ' channel; frame values go one after another into qsdata. Other channel types
                    ' are parsed but not stored. Example: two analog channels over three rows fill
                    ' vals(0..5), leaving totCh = 6.
                    Select Case extd.ch(nowCh).type
                        Case chtype.CHANNEL_DISPLAY_ANALOG
                            extd.vals(totCh) = value
                            totCh += 1

                        Case chtype.CHANNEL_DISPLAY_FRAME
                            extd.qsdata(frameIdx) = value
                            frameIdx += 1
                    End Select
                Next
            End While
            ' nowintidx is set to the count of analog values loaded, which savemat and later saves
            ' use as the fill level.
            extd.nowintidx = totCh

            sr.Dispose()
            ' infile is set only after the whole file was read without an exception.
            extd.infile = True
        Catch ex As Exception
            If Not sr Is Nothing Then
                sr.Dispose()
            End If
            extd.errmsg(ex, "Failed to open csv file " + filename)
        End Try
    End Sub

    ''' <summary>
    ''' With newfile, the file is created and gets the config text (mode 0 only), the marker, a name
    ''' row and a unit row; otherwise rows are appended to the existing file. Mode 1 writes 1024
    ''' rows from qsdata. Otherwise doall dumps the range of vals since the last save-all, and
    ''' without doall the rows are the first graph's on-screen points.
    ''' </summary>
    Public Shared Sub savecsv(ByVal fileName As String, ByVal sp As Char, ByVal doall As Boolean, ByVal newfile As Boolean)
        Dim sw As StreamWriter = Nothing
        Dim sl As New List(Of String)
        Dim sbl As New StringBuilder

        Try
            Dim units As String = String.Empty

            If newfile Then
                sw = New StreamWriter(fileName)
                If extd.mode = 0 Then
                    sw.Write(getcfgtext())
                End If
                sw.WriteLine("date,time")

                If sp <> vbTab Then
                    sl.Add("sample")
                End If
                sl.Add("time")
            Else
                sw = New StreamWriter(fileName, True)
            End If


            ' One screen point per row: timeScreen 0.01 s with numpts 999 gives 1e-5 s per row.
            Dim timescale As Double = extd.allgraphs(0).timeScreen / (extd.allgraphs(0).numpts + 1)

            Dim nowtime As Double = 0
            Dim g As graphV = extd.allgraphs(0)

            If extd.mode = 1 Then
                ' Here timeScreen cancels out, leaving timeFrame / 1023 per row. Example:
                ' timeFrame 0.01023 s gives 1e-5 s.
                timescale = g.timeScreen / 1023 * extd.timeFrame / g.timeScreen
            End If


            ' Scales the per-row step into ns, us, ms or s. Example: 1e-5 s is below 0.001, so it
            ' becomes 10 in "us". A step of 1000 s or more matches no case, so units stays empty
            ' and the step is unscaled.
            Select Case timescale
                Case Is < 0.000001
                    units = "ns"
                    timescale *= 1000 * 1000 * 1000

                Case Is < 0.001
                    units = "us"
                    timescale *= 1000 * 1000

                Case Is < 1
                    units = "ms"
                    timescale *= 1000

                Case Is < 1000
                    units = "s"
                    timescale *= 1

            End Select

            Dim i As Integer
            If newfile Then
                For i = 0 To g.numch - 1
                    sl.Add(g.ch(i).ext.name)
                Next
                ' The name row is "sample" (comma only), "time" and the channel names. The unit
                ' row is "samples" (comma only), the time unit and each channel's unit.
                sw.WriteLine(Join(sl.ToArray, sp))
                sl.Clear()
                If sp <> vbTab Then
                    sl.Add("samples")
                End If
                sl.Add(units)
                For i = 0 To g.numch - 1
                    sl.Add(g.ch(i).ext.unit)
                Next

                sw.WriteLine(Join(sl.ToArray, sp))
                sl.Clear()
            End If

            If extd.mode = 1 Then
                For i = 0 To 1023
                    If sp <> vbTab Then
                        sl.Add(String.Format("{0}", i))
                    End If
                    ' Time is rounded to a whole number in the chosen unit. Str puts a leading
                    ' space before non-negative numbers, so row 3 at 10 us per row gives " 30".
                    sl.Add((Str(CInt(nowtime))))
                    For Each c As graphCh In g.ch
                        ' Decoded values are rounded to three decimals: 1.23456 becomes
                        ' CInt(1234.56) / 1000 = 1.235.
                        sl.Add(String.Format("{0}", CInt(1000 * c.ext.div(c.ext.decode(extd.qsdata(i)))) / 1000))
                    Next
                    nowtime += timescale
                    sw.WriteLine(Join(sl.ToArray, sp))
                    sl.Clear()
                Next
            Else
                If doall Then
                    Dim inc As Integer
                    Dim total As Integer
                    Dim skipsp As Integer
                    Dim firstint As Integer
                    Dim lastint As Integer
                    Dim n As Integer

                    ' inc thins the output to every inc-th packet, and skipsp is that step
                    ' measured in vals entries.
                    inc = My.Settings.sampleI
                    skipsp = inc * extd.intspacket

                    ' savealll marks where the previous save-all stopped and now moves to the
                    ' current write index, so an appending save continues from here.
                    lastint = extd.savealll
                    firstint = extd.nowintidx
                    extd.savealll = firstint
                    ' If the write index has wrapped past the end of the ring, maxInts is added to
                    ' keep the span positive. Example: maxInts 1000, savealll 900, nowintidx 100
                    ' and intspacket 4 give firstint 1100 and total (1100 - 900) \ 4 = 50 packets.
                    If lastint > firstint Then
                        firstint = firstint + extd.maxInts
                    End If
                    total = (firstint - lastint) \ extd.intspacket
                    ' i counts packets, so the sample column shows packet indexes 0, inc, 2*inc
                    ' and so on.
                    For i = 0 To total - 1 Step inc

                        If sp <> vbTab Then
                            sw.Write("{0}{1}", i, sp)
                        End If

                        sw.Write("{0}", CInt(nowtime))

                        For n = 0 To g.numch - 1
                            ' boffset selects the channel inside the packet starting at lastint.
                            ' Frame channels are written raw, and the others pass through the
                            ' channel's div.
                            If g.ch(n).ext.isframe Then
                                sw.Write("{0}{1}", sp, extd.vals(lastint + g.ch(n).ext.boffset))
                            Else
                                sw.Write("{0}{1}", sp, g.ch(n).ext.div(extd.vals(lastint + g.ch(n).ext.boffset)))
                            End If
                        Next
                        sw.WriteLine()

                        lastint += skipsp
                        nowtime += timescale
                        ' lastint returns to 0 at the end of the ring.
                        If lastint >= extd.maxInts Then
                            lastint = 0
                        End If
                    Next
                Else
                    ' initLoop is called before leftx, rightx and forx are read, here and likewise
                    ' in getdata and savemat. Rows run from leftx to rightx inclusive.
                    g.initLoop()

                    For i = g.leftx To g.rightx
                        If sp <> vbTab Then
                            sl.Add(String.Format("{0}", i - g.leftx))
                        End If
                        sl.Add((Str(CInt(nowtime))))
                        For Each c As graphCh In g.ch
                            ' Frame channels are rounded to three decimals; other channels keep
                            ' full precision.
                            If c.ext.isframe Then
                                sl.Add(String.Format("{0}", CInt(c.forx(i) * 1000) / 1000))
                            Else
                                sl.Add(String.Format("{0}", c.forx(i)))
                            End If
                        Next
                        nowtime += timescale
                        sw.WriteLine(Join(sl.ToArray, sp))
                        sl.Clear()
                    Next
                End If

            End If

            g = Nothing

            sw.Close()
        Catch ex As Exception
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
            extd.errmsg(ex, "Failed to save csv file " + fileName)
        End Try
    End Sub

    ''' <summary>
    ''' Builds tab-separated text of the first graph's on-screen points. Each row holds the index
    ''' relative to leftx, then each channel's value rounded to three decimals, and ends with
    ''' AppendLine.
    ''' </summary>
    Public Shared Function getdata() As String
        Dim out As New StringBuilder
        Dim nl As String = vbCr
        Dim i As Integer
        Dim c As graphCh
        Dim g As graphV = extd.allgraphs(0)

        g.initLoop()

        For i = g.leftx To g.rightx
            out.AppendFormat("{0}", i - g.leftx)

            For Each c In g.ch
                out.AppendFormat(vbTab & "{0}", CInt(c.forx(i) * 1000) / 1000)
            Next
            out.AppendLine()
        Next

        g = Nothing
        Return out.ToString
    End Function

    ''' <summary>
    ''' Writes five Int32 values: type code, element count, 1, 0, and the name length counting a
    ''' trailing zero. The name characters and a zero byte follow. openmat requires the third value
    ''' to be 1 and the fourth to be 0. Example: "ltime" gives a length of 6, then five name bytes
    ''' and the zero.
    ''' </summary>
    Private Shared Sub writeMatHeader(ByVal w As BinaryWriter, ByVal s As String, ByVal num As Integer, ByVal dt As Integer)
        Dim t As Integer
        Dim z As Byte

        'matrix
        w.Write(dt)
        w.Write(num)
        t = 1 'real
        w.Write(t)
        t = 0 'padding
        w.Write(t)
        t = s.Length + 1

        w.Write(t)
        w.Write(s.ToCharArray)
        z = 0
        w.Write(z)
    End Sub

    ''' <summary>
    ''' Reads one element: 8 bytes for mdouble, and 4 bytes for msingle and minteger. Any other code
    ''' throws, which aborts openmat through its catch.
    ''' </summary>
    Public Shared Function matread(ByVal r As BinaryReader, ByVal fmt As Integer) As Double
        Select Case fmt
            Case matfmt.mdouble
                Return (r.ReadDouble())
            Case matfmt.msingle
                Return (r.ReadSingle())
            Case matfmt.minteger
                Return (r.ReadInt32())
            Case Else
                Throw New Exception("Invalid format read from matfile")
        End Select
    End Function

    ''' <summary>
    ''' Makes two passes over the file. The first checks each header, takes ltime, htime and stime,
    ''' stores the other variable names as channels in file order, and seeks past their data. The
    ''' second reads each channel's values into vals interleaved, so with 3 channels channel 1 lands
    ''' at 1, 4, 7 and so on.
    ''' </summary>
    Public Shared Sub openmat(ByVal fileName As String)

        Dim r As BinaryReader = Nothing

        Dim i As Integer
        Dim chS As Integer
        Dim fin As Integer
        Dim buf() As Byte
        Dim htime, ltime, stime As Double
        Try
            r = New BinaryReader(New FileStream(fileName, FileMode.Open))

            Dim header(4) As Integer
            extd.numCh = 0
            'get the names of the channels            
            While r.BaseStream.Position < r.BaseStream.Length

                ReDim buf(20)
                ' Twenty bytes fill the five Int32 entries of header through BlockCopy.
                r.Read(buf, 0, 20)
                Buffer.BlockCopy(buf, 0, header, 0, 20)
                ' header(4) is the name length including its zero byte, and lengths of 1000 or
                ' more are rejected.
                If header(2) <> 1 Or header(3) <> 0 Or header(4) >= 1000 Then
                    Throw New Exception("Not a matlab file")
                End If
                ReDim buf(header(4) - 1)
                r.Read(buf, 0, header(4))
                ' The last name byte, the zero terminator, is left out; each other byte becomes
                ' one character.
                Dim chars(header(4) - 2) As Char
                For i = 0 To header(4) - 2
                    chars(i) = ChrW(buf(i))
                Next
                Dim varName As String = New String(chars)
                ReDim buf(4)
                Select Case varName
                    Case "ltime"
                        ltime = matread(r, header(0))
                    Case "htime"
                        htime = matread(r, header(0))
                    Case "stime"
                        stime = matread(r, header(0))
                    Case Else
                        'assume channel
                        r.BaseStream.Seek(header(1) * If(header(0) = matfmt.mdouble, 8, 4), SeekOrigin.Current)
                        extd.ch(extd.numCh).name = varName
                        extd.numCh += 1
                End Select

            End While

            ' The second pass does not re-check headers; it relies on the first pass having
            ' accepted every one.
            r.BaseStream.Seek(0, SeekOrigin.Begin)
            chS = 0
            While r.BaseStream.Position < r.BaseStream.Length

                ReDim buf(20)
                r.Read(buf, 0, 20)
                Buffer.BlockCopy(buf, 0, header, 0, 20)

                ReDim buf(header(4) - 1)
                r.Read(buf, 0, header(4))
                Dim chars(header(4) - 2) As Char
                For i = 0 To header(4) - 2
                    chars(i) = ChrW(buf(i))
                Next
                Dim varName As New String(chars)
                ReDim buf(8)

                Select Case varName
                    Case "ltime", "htime", "stime"

                        ' The time scalars are read only to move the stream past them.
                        matread(r, header(0))
                    Case Else

                        'assume channel
                        fin = chS
                        ' Each value is multiplied by 1000 and rounded, so 1.2345 gives 1235.
                        Select Case header(0)
                            Case matfmt.msingle, matfmt.mdouble, matfmt.minteger
                                For i = 1 To header(1)
                                    extd.vals(fin) = CInt(CSng(matread(r, header(0)) * 1000))
                                    ' Stepping by numCh places this channel's next value one row
                                    ' further in the interleaved buffer.
                                    fin += extd.numCh
                                Next
                        End Select
                        ' The count is rewritten for each channel, so the last channel's length
                        ' sets nowintidx.
                        extd.nowintidx = header(1) * extd.numCh
                        chS += 1

                End Select

            End While
            r.Close()
        Catch ex As Exception
            If Not r Is Nothing Then
                r.Close()
            End If
            extd.errmsg(ex, "Failed to save csv file " + fileName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes ltime, htime and stime scalars, then one single-precision vector per channel in the
    ''' writeMatHeader layout that openmat reads back. With doall the values come from vals,
    ''' de-interleaved by boffset and intspacket and divided by 1000 to undo openmat's scaling.
    ''' Otherwise they are the xl on-screen points starting at leftx.
    ''' </summary>
    Public Shared Sub savemat(ByVal fileName As String, ByVal doall As Boolean)
        Dim w As BinaryWriter = Nothing

        Try
            w = New BinaryWriter(New FileStream(fileName, FileMode.Create))

            Dim chS As Integer
            Dim ch As Integer
            Dim numInts As Integer
            Dim value As Single
            Dim i As Integer

            If doall Then
                value = 0
                writeMatHeader(w, "ltime", 1, matfmt.msingle)
                w.Write(value)

                value = extd.timeSample
                writeMatHeader(w, "htime", 1, matfmt.msingle)
                w.Write(value)

                ' stime is the total span, timeSample multiplied by nowintidx.
                value = extd.timeSample * extd.nowintidx
                writeMatHeader(w, "stime", 1, matfmt.msingle)
                w.Write(value)

                ' Example: nowintidx 400 and intspacket 4 give 101 values per channel.
                numInts = extd.nowintidx \ extd.intspacket + 1
                With extd
                    For chS = 0 To .numCh - 1
                        writeMatHeader(w, .ch(chS).name, numInts, matfmt.msingle)
                        ch = .ch(chS).boffset
                        For i = 1 To numInts
                            value = extd.vals(ch) / 1000
                            w.Write(value)
                            ch += .intspacket
                        Next
                    Next
                End With

            Else
                With extd.allgraphs(0)
                    .initLoop()
                    numInts = .xl
                    value = 0
                    writeMatHeader(w, "ltime", 1, matfmt.msingle)
                    w.Write(value)

                    value = .timePixel
                    writeMatHeader(w, "htime", 1, matfmt.msingle)
                    w.Write(value)

                    ' Without doall, htime is timePixel and stime covers the xl on-screen points.
                    value = .timePixel * numInts
                    writeMatHeader(w, "stime", 1, matfmt.msingle)
                    w.Write(value)

                    For chS = 0 To .numch - 1
                        writeMatHeader(w, .ch(chS).ext.name, numInts, matfmt.msingle)
                        For i = 1 To numInts
                            w.Write(CSng(.ch(chS).forx(.leftx + i - 1)))
                        Next
                    Next
                End With
            End If

            w.Close()
        Catch ex As Exception
            If Not w Is Nothing Then
                w.Close()
            End If
            extd.errmsg(ex, "Failed to save csv file " + fileName)
        End Try
    End Sub
End Class

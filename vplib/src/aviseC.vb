Imports System.Text
Imports fentanor
Imports fentanor.globals

''' <summary>
''' Parses one item request and later renders its current values as text or binary bytes.
''' </summary>
Public Class aviseC
    Public mode As Integer
    Public trigCh As extch
    Public trigV As Double
    Public oldv As Double
    Public topic As String
    Public item As String
    Private itemL As New List(Of Integer)


    ''' <summary>
    ''' Returns Nothing on success, otherwise an error text.
    ''' </summary>
    Public Function init(ByVal nmode As String, ByVal nitem As String) As String
        topic = nmode : item = nitem : Dim first As Integer, parts() As String : Dim index As Integer
        ' mode is the index of the topic in modes. An unknown topic gives -1 and is rejected.
        mode = Array.IndexOf(modes, nmode.ToLower) : If mode = -1 Then Return "unknown mode " & nmode & " should be " & Join(modes, ", ") 'quickie dont need msg deta  : here check mode valid

        parts = nitem.Split("_")
        Try
            ' Under mode 0, the first segment may itself name a mode with index above 1. That mode
            ' replaces the topic mode, and items start at segment 1.
            If mode = 0 Then index = Array.IndexOf(modes, parts(0).ToLower) : If index > 1 Then mode = index : first = 1 'this will except the first item. if the first item is int modes
            ' Modes above 1 carry a trigger: channel at first, threshold at first+1, items after. For
            ' "m_c_5_a_b", the trigger is c with threshold 5, and the items are a and b. oldv is
            ' seeded with c's current value.
            If mode > 1 Then trigV = Val(parts(first + 1)) : trigCh = extd.lookup(parts(first).ToLower, False) : first += 2 : oldv = extd.getVal(trigCh) 'we have a trigger condition. set first to start of item list
            For i As Integer = first To UBound(parts)
                ' "&" constants are stored as -10 minus their pubconstU index, so index 2 gives
                ' -12. An unknown constant gives -9.
                If parts(i).StartsWith("&") Then index = -10 - pubconstU.IndexOf(parts(i)) Else index = extd.lookupInt(parts(i).ToLower)
                If index = -1 Or index = -9 Then Return "unknown channel/array " & parts(i)
                itemL.Add(index)
            Next
        Catch ex As Exception
            ' Too few segments, or any lookup failure, lands here.
            Return "invalid item " & nitem
        End Try

        Return Nothing
    End Function

    'helper function
    'the reply will be the data values in human readable text
    Public Function result(ByVal fmt As Integer) As Byte()
        Dim sb As New StringBuilder : Dim ch As Integer
        Dim chan As extch
        'here use the itemL to resolve what to return
        Dim pos As Integer = 0
        Try
            Select Case fmt
                Case 1 'string format. used exclusively by excel. double format
                    For Each ch In itemL
                        ' -10 - ch recovers the pubconstL index. Every value is followed by the
                        ' separator pubconstL(0).
                        If ch < 0 Then sb.Append(pubconstL(-10 - ch) & pubconstL(0)) : Continue For
                        chan = extd.ch(ch)
                        If chan.array > -1 Then For i As Integer = 0 To extd.array(chan.array).data.Length - 1 : sb.Append(extd.array(chan.array).data(i).ToString & pubconstL(0)) : Next : Continue For
                        If extd.mode = 1 Then sb.Append(chan.div(extd.getVal(chan)) & pubconstL(0)) Else sb.Append(extd.getVal(chan).ToString & pubconstL(0)) 'in mode 1 we use properties come out as double
                    Next
                    ' The placeholder keeps the overwrite below in range when nothing was
                    ' appended.
                    If sb.Length = 0 Then sb.Append("empty commad list") : Rem either no item or does not make sense
                    ' The last separator becomes Chr(0), so the reply is NUL-terminated ASCII.
                    sb(sb.Length - 1) = Chr(0) : Return System.Text.Encoding.ASCII.GetBytes(sb.ToString) 'overright last tab which is always there because we add it
                Case 11 'translated string format
                    For Each ch In itemL
                        If ch < 0 Then sb.Append(pubconstL(-10 - ch) & pubconstL(0)) : Continue For
                        chan = extd.ch(ch)
                        If chan.array > -1 Then For i As Integer = 0 To extd.array(chan.array).data.Length - 1 : sb.Append(chan.tostr(extd.array(chan.array).data(i)) & pubconstL(0)) : Next : Continue For
                        sb.Append(chan.tostr(extd.getVal(chan)) & pubconstL(0))
                    Next
                    If sb.Length = 0 Then sb.Append("empty commad list") : Rem either no item or does not make sense
                    sb(sb.Length - 1) = Chr(0) : Return System.Text.Encoding.ASCII.GetBytes(sb.ToString) 'overright last tab which is always there because we add it
                Case 12 'binary format
                    For Each ch In itemL
                        ' The first pass sizes the buffer: 4 bytes per scalar or constant, and len
                        ' bytes per array. Two channels plus an array of len 40 gives 48 bytes.
                        If ch < 0 Then pos += 4 : Continue For
                        chan = extd.ch(ch) : If chan.array > -1 Then pos += extd.array(chan.array).len Else pos += 4
                    Next
                    Dim buff(pos - 1) As Byte : pos = 0 : Dim ival As Integer
                    For Each ch In itemL
                        If ch < 0 Then ival = vali(pubconstL(-10 - ch)) : GoTo putval
                        ' This must copy exactly the len bytes counted in the sizing pass.
                        chan = extd.ch(ch) : If chan.array > -1 Then Dim xa As ExtData.extArray = extd.array(chan.array) : Buffer.BlockCopy(xa.data, 0, buff, pos, xa.len) : pos += xa.len : Continue For
                        ival = extd.getVal(chan)
' Writes the value as a 4-byte little-endian integer, so 0x01020304 is stored as 04 03 02 01.
putval:                 buff(pos) = ival And 255 : buff(pos + 1) = (ival >> 8) And 255 : buff(pos + 2) = (ival >> 16) And 255 : buff(pos + 3) = (ival >> 24) And 255 : pos += 4
                    Next
                    Return buff
                Case Else : Return System.Text.Encoding.ASCII.GetBytes("format info non compatible" & Chr(0))
            End Select
        Catch ex As Exception
            ' Errors are returned as NUL-terminated message bytes rather than thrown.
            Return System.Text.Encoding.ASCII.GetBytes(ex.Message & Chr(0))
        End Try
    End Function

    Public Function do1() As String
        Dim tt(24000) As Byte
        For i As Integer = 0 To 24000 : tt(i) = CByte(1 + i Mod 255) : Next
        tt(24000) = 0
        Return Encoding.GetEncoding(28591).GetString(tt)
    End Function

End Class

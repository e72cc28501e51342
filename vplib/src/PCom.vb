''' <summary>
''' Connects the framing and decoding in PData to a serial port. Open builds a fresh port, sets its
''' buffer size, baud and name, empties both directions and resets the framing state. It leaves
''' iomode at KeepClear, so arriving bytes are thrown away until a caller picks a read mode. Each
''' DataReceived event then reads into the shared buffer b as iomode directs and hands the bytes to
''' recvMdMdM or recvSync, while line errors are counted in pio and drop sync. Apart from Open, each
''' method catches and drops its own exceptions, so failures show only as zero reads or silence.
''' </summary>
Public Class PCom : Inherits vplib.PData
  Private mux As Object = New Object
  Private WithEvents COMPort As DisposableSerialPort
  ''' <summary>
  ''' Creates a new port on every Open, releasing the old one, and attaches the receive and error handlers.
  ''' </summary>
  Public Sub New2()
    Try
      If COMPort IsNot Nothing Then COMPort.Dispose()
      COMPort = New DisposableSerialPort
      AddHandler COMPort.DataReceived, AddressOf SerialDataReceived
      AddHandler COMPort.ErrorReceived, AddressOf COMPort_ErrorReceived
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Public Overrides Sub FlushIn()
    Try
      COMPort.DiscardInBuffer()
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Public Overrides Sub Open(ByVal portN As String, ByVal baud As Integer)
    Me.New2()
    ' KeepClear is set before the port opens so that anything arriving before a caller chooses a
    ' mode is discarded by the receive handler.
    iomode = iom.KeepClear
    COMPort.ReadBufferSize = 64000
    COMPort.BaudRate = baud
    COMPort.PortName = portN
    COMPort.Open()
    COMPort.DiscardOutBuffer()
    COMPort.DiscardInBuffer()
    ' Clearing cfg lets the ReadCfg path parse a new configuration, because it only scans while
    ' cfg is Nothing; havecfg also waits on cfg becoming non-Nothing.
    cfg = Nothing
    BOEnd = 0
    BEnd = 0
    sync = False
    Tracer(String.Format("{0} {1}", portN, baud), 0)
  End Sub
  Public Overrides Function [Read](ByVal buffer() As Byte, ByRef offset As Integer) As Integer
    Try
      Dim cnt As Integer = COMPort.BytesToRead
      ' If more bytes wait than fit between offset and inMax, the read is cut to that room, offset
      ' is reset to 0 for the caller through ByRef, and an overrun is counted; e.g. offset 399000
      ' with 2500 waiting reads 1000 bytes to index 0.
      If cnt > inMax - offset Then
        Tracer("overrun", 1)
        pio.overrun2 += 1
        cnt = inMax - offset
        offset = 0
      End If
      Return COMPort.Read(buffer, offset, cnt)
    Catch ex As Exception
      Return 0
    End Try
  End Function
  Public Overrides Sub Flush()
    Try
      If COMPort IsNot Nothing AndAlso COMPort.IsOpen Then
        ' Sends bytes 0 to BOEnd-1 queued by Send, SendO or tbyte; BOEnd is reset even when the
        ' port is closed, so queued commands are dropped rather than kept.
        COMPort.Write(bout, 0, BOEnd)
      End If
      BOEnd = 0
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Public Overrides Sub Close()
    Try
      If COMPort IsNot Nothing AndAlso COMPort.IsOpen Then COMPort.Close()
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Public Overrides Sub Clear()
    Try
      COMPort.DiscardInBuffer()
      COMPort.DiscardOutBuffer()
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Private Sub SerialDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
    Dim ngot As Integer
    Try
      ' Runs on each DataReceived event; the branch taken depends only on iomode, which other code
      ' changes between calls.
      Select Case iomode
        Case iom.KeepClear
          Clear()
          BEnd = 0
          tmpread = 0
          Exit Sub
        Case iom.ReadCfg
          ' Bytes accumulate across events in tmpread, and the marker scan runs only once more
          ' than 4000 bytes are held and no cfg exists, with readbyte set to that total.
          tmpread += Read(b, tmpread)
          If tmpread > 4000 AndAlso cfg Is Nothing Then
            readbyte = tmpread
            tmpread = 0
            recvMdMdM(ioe.mcfg, AddressOf ioreadcfg)
          End If
        Case iom.ReadData
          ' New bytes go after BEnd, and recvSync then adds readbyte to BEnd before decoding.
          readbyte = Read(b, BEnd)
          recvSync()
        Case iom.ReadMem
          readbyte = Read(b, BEnd)
          recvMdMdM(ioe.mmem, AddressOf ioMem)
        Case iom.doNothing
          ngot = 0
        Case Else
          Throw New Exception("Bad dataiomode" & iomode)
      End Select

    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
  Private Sub COMPort_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs)
    Try
      Select Case e.EventType
        Case IO.Ports.SerialError.RXOver
          pio.rxOver += 1
          Tracer("vbIOerr rxover " + CStr(pio.packetN), 0)
        Case IO.Ports.SerialError.Overrun
          pio.overRun += 1
        Case Else
          pio.ioErr += 1
      End Select
      ' Any line error throws away partly assembled input and drops sync, so decodeInput ignores
      ' data until the next start or continue marker.
      BEnd = 0
      sync = False
    Catch ex As Exception
      Exit Sub
    End Try
  End Sub
End Class

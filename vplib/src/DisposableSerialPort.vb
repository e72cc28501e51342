Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The serial port PCom opens. Mono never raises SerialPort.DataReceived, so a background thread
''' started by Open polls BytesToRead and raises DataReceived whenever bytes are waiting, also bytes
''' that an earlier handler call left unread. Close and Dispose stop the thread.
''' </summary>
Public Class DisposableSerialPort : Inherits SerialPort
  Public Shadows Event DataReceived As SerialDataReceivedEventHandler
  Private reader As Thread
  Private reading As Boolean

  Public Shadows Sub Open()
    MyBase.Open()
    reading = True
    reader = New Thread(AddressOf Poll)
    reader.IsBackground = True
    reader.Start()
  End Sub

  Public Shadows Sub Close()
    StopReader()
    MyBase.Close()
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    StopReader()
    MyBase.Dispose(disposing)
  End Sub

  Private Sub StopReader()
    reading = False
    ' A handler may close the port from the reader thread itself, which must not wait for itself.
    If reader IsNot Nothing AndAlso reader IsNot Thread.CurrentThread Then reader.Join()
    reader = Nothing
  End Sub

  Private Sub Poll()
    ' The event arguments have no public constructor.
    Dim args As SerialDataReceivedEventArgs = CType(Activator.CreateInstance(GetType(SerialDataReceivedEventArgs),
      BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing), SerialDataReceivedEventArgs)
    Try
      While reading
        If BytesToRead > 0 Then RaiseEvent DataReceived(Me, args)
        Thread.Sleep(2)
      End While
    Catch ex As Exception
      ' The port was closed under the thread.
    End Try
  End Sub
End Class

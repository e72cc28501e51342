' Stand-in for the board's USB serial line: a pseudo-terminal whose slave end the host opens as
' its serial port (a link to it is made at the --link path).
Imports System.Runtime.InteropServices

Module Pty
  Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &O400, TCSANOW As Integer = 0
  <DllImport("libc", SetLastError:=True)> Private Function posix_openpt(ByVal flags As Integer) As Integer
  End Function
  <DllImport("libc")> Private Function grantpt(ByVal fd As Integer) As Integer
  End Function
  <DllImport("libc")> Private Function unlockpt(ByVal fd As Integer) As Integer
  End Function
  <DllImport("libc")> Private Function ptsname(ByVal fd As Integer) As IntPtr
  End Function
  <DllImport("libc", SetLastError:=True)> Private Function open(ByVal path As String, ByVal flags As Integer) As Integer
  End Function
  <DllImport("libc")> Private Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
  End Function
  <DllImport("libc")> Private Sub cfmakeraw(ByVal termios As Byte())
  End Sub
  <DllImport("libc")> Private Function tcsetattr(ByVal fd As Integer, ByVal act As Integer, ByVal termios As Byte()) As Integer
  End Function
  <DllImport("libc", EntryPoint:="read", SetLastError:=True)> Private Function sysread(ByVal fd As Integer, ByVal buf As Byte(), ByVal n As IntPtr) As IntPtr
  End Function
  <DllImport("libc", EntryPoint:="write", SetLastError:=True)> Private Function syswrite(ByVal fd As Integer, ByVal buf As Byte(), ByVal n As IntPtr) As IntPtr
  End Function
  <DllImport("libc")> Private Function symlink(ByVal target As String, ByVal link As String) As Integer
  End Function
  <DllImport("libc")> Private Function unlink(ByVal path As String) As Integer
  End Function

  Private master As Integer
  ' Kept open so that the pty survives the host closing and reopening its end.
  Private slave As Integer

  ''' <summary>
  ''' Opens a pty in raw mode, links it at link and returns the slave's path.
  ''' </summary>
  Function OpenPty(ByVal link As String) As String
    master = posix_openpt(O_RDWR Or O_NOCTTY)
    If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then Throw New Exception("no pty: errno " & Marshal.GetLastWin32Error())
    Dim path As String = Marshal.PtrToStringAnsi(ptsname(master))
    slave = open(path, O_RDWR Or O_NOCTTY)
    Dim t(255) As Byte
    tcgetattr(slave, t)
    cfmakeraw(t)
    tcsetattr(slave, TCSANOW, t)
    unlink(link)
    If symlink(path, link) <> 0 Then Throw New Exception("cannot link " & link)
    Return path
  End Function

  Sub RemoveLink(ByVal link As String)
    unlink(link)
  End Sub

  ''' <summary>
  ''' Blocks until at least one byte comes from the host.
  ''' </summary>
  Function Read(ByVal buf As Byte()) As Integer
    Return sysread(master, buf, New IntPtr(buf.Length)).ToInt32
  End Function

  Sub Write(ByVal buf As Byte(), ByVal count As Integer)
    Dim done As Integer
    While done < count
      Dim part(count - done - 1) As Byte
      Array.Copy(buf, done, part, 0, part.Length)
      Dim n As Integer = syswrite(master, part, New IntPtr(part.Length)).ToInt32
      If n <= 0 Then Throw New Exception("write failed: errno " & Marshal.GetLastWin32Error())
      done += n
    End While
  End Sub
End Module

' PFile runs a below-normal-priority thread that writes a repeating sweep of values from 400 to
' 600, in steps of 10, into the shared buffer fentanor.globals.extd.vals. Close stops that thread
' by clearing the flag it polls. PhysxBgnd starts a background thread that initialises the native
' vpphysx.dll library. On each pass, that thread copies channel values into the pinned array inV,
' calls cv4vpProcess and, when lchs is set, sends results from outV to addresses computed from the
' lch offsets. dothis aborts the thread when it receives a close request, and checkstat records
' the outcome of each native call in status.
Imports System.Runtime.InteropServices
Public Class PFile 
    Inherits PData
    Dim t As Threading.Thread
    ''' <summary>
    ''' The worker tests this flag only after finishing a whole sweep, so after Close it may still
    ''' write up to 21 samples, about 210 ms of 10 ms sleeps.
    ''' </summary>
    Dim looping As Boolean
    Public Sub New()
        MyBase.New()
        t = New Threading.Thread(AddressOf DoThedims)
        t.Priority = Threading.ThreadPriority.BelowNormal
        looping = True
        t.Start()
        fentanor.globals.extd.wirePacketLen = 8
        fentanor.globals.extd.connectbaud = 6400
    End Sub
    Private Sub DoThedims()
        While looping
            Dim v As Integer = 400
            Do
                Dim j As Integer = fentanor.globals.extd.nowintidx + fentanor.globals.extd.intspacket
                ' The index advances by intspacket and wraps to 0 when the next packet would reach
                ' maxInts; for example, intspacket 2, maxInts 100 and nowintidx 96 give j 98, and
                ' since 98+2 >= 100 it wraps.
                If (j + fentanor.globals.extd.intspacket) >= fentanor.globals.extd.maxInts Then
                    fentanor.globals.extd.wrapped = True
                    fentanor.globals.extd.nowintidx = 0
                Else
                    fentanor.globals.extd.nowintidx = j
                End If
                ' Each sample writes the same value into two adjacent entries.
                fentanor.globals.extd.vals(fentanor.globals.extd.nowintidx) = v
                fentanor.globals.extd.vals(fentanor.globals.extd.nowintidx + 1) = v
                Threading.Thread.Sleep(10)
                v += 10
            Loop Until v > 600
        End While
    End Sub
    Public Overrides Sub FlushIn()
    End Sub
    Public Overrides Sub Open(ByVal portN As String, ByVal baud As Integer)
        ' The port and baud arguments are ignored; only varlen is set.
        fentanor.globals.extd.varlen = 12
    End Sub
    Public Overrides Function Read(ByVal buffer() As Byte, ByRef offset As Integer) As Integer
    End Function

    Public Overrides Sub Flush()
    End Sub
    Public Overrides Sub Close()
        looping = False
    End Sub
    Public Overrides Sub Clear()
    End Sub
End Class
Public Class PhysxBgnd
    Implements fentanor.ExtData.doer
    'Maintain background state
    Declare Function cv4vpInit Lib "vpphysx.dll" (ByVal mode As Integer, ByVal cfg As IntPtr, ByRef cvD As IntPtr, ByRef output As IntPtr, ByVal frame As IntPtr) As Integer
    Declare Function cv4vpProcess Lib "vpphysx.dll" (ByVal cvD As IntPtr, ByVal frame As IntPtr, ByVal inptr As IntPtr, ByVal outptr As IntPtr) As Integer
    Declare Function cv4vpDispose Lib "vpphysx.dll" (ByVal cvD As IntPtr) As Integer
    Declare Function cv4vpGetCfg Lib "vpphysx.dll" () As IntPtr
    Public t As Threading.Thread
    Public status As String
    ''' <summary>
    ''' inV and outV hold six entries each, and one slot counter indexes both, so with two inch
    ''' entries the first lch value is read from outV(2).
    ''' </summary>
    Public inV(5) As Integer
    Public outV(5) As Integer
    Public lch As New List(Of fentanor.extch)
    Public inch As New List(Of fentanor.extch)
    Public lchs As Boolean
    Public Sub New()
        FileSystem.Reset()
        t = New System.Threading.Thread(AddressOf DoTheVP)
        t.Priority = Threading.ThreadPriority.BelowNormal
        t.IsBackground = True
        t.Start()
    End Sub
    Function dothis(ByVal x As Integer, Optional ByVal y As Object = Nothing) As Integer Implements fentanor.ExtData.doer.dothis
        Select Case x
            Case fentanor.ExtData.does.close
                ' Aborting raises ThreadAbortException in DoTheVP, whose Finally then calls
                ' cv4vpDispose; Join waits up to 500 ms for that.
                t.Abort()
                t.Join(500)
            Case fentanor.ExtData.does.preconnect
                pause()
            Case fentanor.ExtData.does.postconnected
                FileSystem.Reset()
        End Select
    End Function
    Sub pause()
    End Sub
    Private Sub checkstat(ByVal x As Integer, ByVal func As String)
        Try
            ' A zero result sets Success and returns at once; any failure path falls through to
            ' the 2 second sleep, which slows the processing loop.
            If x = 0 Then
                status = "Success"
                Return
            Else
                status = "Failure (" & func & ") " & Marshal.PtrToStringAnsi(x)
            End If
        Catch ex As Exception
            status = "Internal Error, " & ex.Message
        End Try
        Threading.Thread.Sleep(2000)
    End Sub
    Private Sub DoTheVP()
        Dim errors As New List(Of String)
        ' Pinning keeps the array addresses fixed while native code reads and writes them through
        ' AddrOfPinnedObject.
        Dim inPtr = GCHandle.Alloc(inV, GCHandleType.Pinned)
        Dim slot As Integer
        Dim outPtr = GCHandle.Alloc(outV, GCHandleType.Pinned)
        Globals.Tracer("Physx Bground", 0)
        Dim cfg, cvD, output As IntPtr
        Try
            cfg = cv4vpGetCfg()
        Catch ex As Exception
            fentanor.globals.extd.errmsg(ex, "Error getting VSL configuration file")
            Return
        End Try
        Try
            ' cvD and output are passed ByRef, so the native init fills them in for later use in
            ' Process and Dispose.
            checkstat(cv4vpInit(0, cfg, cvD, output, IntPtr.Zero), "Init")
            Do
                slot = 0
                For Each x As fentanor.extch In inch
                    inV(slot) = fentanor.globals.extd.getVal(x)
                    slot += 1
                Next
                Try
                    checkstat(cv4vpProcess(cvD, IntPtr.Zero, inPtr.AddrOfPinnedObject, outPtr.AddrOfPinnedObject), "Proc")
                Catch ex As Exception
                    status = "Serious Error: " & ex.Message
                    Threading.Thread.Sleep(1000)
                End Try
                If lchs Then
                    For Each x As fentanor.extch In lch
                        ' The target address is varptr plus boffset times four; for example,
                        ' boffset 3 gives varptr+12.
                        fentanor.globals.extd.send(fentanor.globals.extd.varptr + (x.boffset << 2), outV(slot), True)
                        slot += 1
                    Next
                End If
                Threading.Thread.Sleep(10)
            Loop
        Catch ex As Exception
        Finally
            ' This disposal also runs when the loop ends through an exception or an abort.
            cv4vpDispose(cvD)
        End Try
        inPtr.Free()
        outPtr.Free()
    End Sub
    Public Sub free()
    End Sub
End Class

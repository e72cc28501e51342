' Rebuilds the voltage maps of extended channels 8 and 9 whenever the masked hardware
' configuration changes, scaling a calibration curve by each channel's gain setting.
Imports fentanor
Imports fentanor.globals

Partial Public Class propscope
    Inherits System.Windows.Forms.Form
    Implements ExtData.mform
    Partial Public Class adc2val
        Public Shared Sub hwadjust(ByVal newcfg As Integer)
            Dim newchip As Integer
            ' Only bits &H3C matter, and hcfg is stored before the rebuild, so a repeat call with
            ' the same value returns at once.
            newcfg = newcfg And &H3C
            If hcfg = newcfg Then Exit Sub
            hcfg = newcfg
            Try
                Dim chop, i As Integer
                Dim pgn As Double
                For i = 0 To 1
                    ' Channel 8 reads bits &H14 of hcfg and channel 9 the same bits one place
                    ' higher; for &H28, channel 8 gets 0 and channel 9 gets &H14.
                    chop = If(i = 0, hcfg, hcfg \ 2)
                    chop = chop And &H14
                    newchip = mpscope.iocfgExt(chop).calib
                    pgn = If(i = 0, My.Settings.pgain1, My.Settings.pgain2)
                    Dim ch As extch = fentanor.globals.extd.ch(i + 8)
                    If ch.name = "none" Then Continue For
                    ch.map = New Double(1023) {}
                    For ii As Integer = 0 To 1023
                        ch.map(ii) = ccurvel(i, newchip).map(ii) * pgn
                    Next ii
                    ch.vmax = ch.map(1023)    'use local array and not widget's because it might be trimmed
                    ch.vmin = ch.map(0)
                    ch = Nothing
                Next
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Class

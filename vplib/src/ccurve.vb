''' <summary>
''' Calibration curve of one channel and range: map(code) gives the input voltage for each of the
''' 1024 ADC codes. init reads three Int32 calibration codes from the card's EEPROM image: the code
''' measured at +fullScale (offA), at -fullScale (offB) and at 0 V (offC), and joins them with two
''' straight lines. mul(x) gives the plain line code * x.
''' </summary>
Public Class ccurve
    Public map() As Double = New Double(1023) {}

    Public Sub init(ByVal eeprom() As Byte, ByVal fullScale As Double, ByVal offA As Integer, ByVal offB As Integer, ByVal offC As Integer)
        Dim cp As Integer = BitConverter.ToInt32(eeprom, offA)
        Dim cn As Integer = BitConverter.ToInt32(eeprom, offB)
        Dim c0 As Integer = BitConverter.ToInt32(eeprom, offC)
        ' An unprogrammed card gives no rising points; the nominal line over the 1024 codes is used.
        If Not (cn < c0 And c0 < cp) Then
            cn = 0 : c0 = 512 : cp = 1024
        End If
        For i As Integer = 0 To 1023
            If i >= c0 Then
                map(i) = (i - c0) * fullScale / (cp - c0)
            Else
                map(i) = (i - c0) * fullScale / (c0 - cn)
            End If
        Next
    End Sub

    Public Sub mul(ByVal x As Double)
        For i As Integer = 0 To 1023
            map(i) = i * x
        Next
    End Sub
End Class

''' <summary>
''' Display settings for one channel's graph trace: parse binds the named extch and reads offset and
''' scale, and ToString writes them back in the same form.
''' </summary>
Public Class graphCh
    Public ext As extch
    Public min As Double
    Public lrng As Double
    Public lavg As Double
    Public max As Double
    Public cntPdiv As Double = 1
    Public cntmid As Double
    Public midy As Integer
    Public avg As Double
    ''' <summary>
    ''' Holds 301 values, indices 0 to 300.
    ''' </summary>
    Public forx(300) As Double
    Public ReadOnly Property autocfgs() As String
        Get
            Return String.Format("{0}", ext.name)
        End Get
    End Property
    Public Overrides Function ToString() As String
        Dim lst As List(Of String)

        lst = New List(Of String)
        ' Three significant digits in invariant culture, so an offset of 1234.5 is written as
        ' 1.23E+03 and reads back as 1230.
        lst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "offset={0:G3}", cntmid))
        lst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "scale={0:G3}", cntPdiv))
        Return String.Format("{0}({1})", ext.name, Join(lst.ToArray, ","))
    End Function
    Public Sub parse(ByVal value As String)
        Dim name As String = ""
        Dim section As String
        Dim dic As Dictionary(Of String, String)

        section = "syntax"
        Try
            dic = parsenamedetail(value, name)
            ' Bound before the Nothing check, so a bare name keeps the default offset 0 and scale
            ' 1.
            ext = extd.lookup(name, True)
            If dic Is Nothing Then Exit Sub
            For Each kvp As KeyValuePair(Of String, String) In dic
                section = kvp.Key
                Select Case kvp.Key
                    Case "offset"
                        cntmid = Val(kvp.Value)
                    Case "scale"
                        cntPdiv = Val(kvp.Value)
                        ' Zero is rejected and rethrown as a scale problem; keys parsed before the
                        ' error keep their new values.
                        If cntPdiv = 0 Then Throw New Exception("Resolution must be non zero")
                    Case Else
                        Throw New Exception("Bad property")
                End Select
            Next
        Catch ex As Exception
            Throw New Exception("Problem with: " + section, ex)
        End Try
    End Sub
End Class

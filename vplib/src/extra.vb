''' <summary>
''' dothis acts only on the get_overview action, refilling the public overview list of integer
''' indices; every action returns 0. When the config holds namedetail, the indices follow its order
''' entry, otherwise they run from 0 to numCh - 1.
''' </summary>
Public Class extra
    Implements fentanor.ExtData.doer
    Public overview As List(Of Integer) = New List(Of Integer)
    Public Function dothis(ByVal x As Integer, Optional ByVal y As Object = Nothing) As Integer Implements fentanor.ExtData.doer.dothis
        Select Case x
            Case fentanor.ExtData.doer.actions.use_default
            Case fentanor.ExtData.doer.actions.use_last
            Case fentanor.ExtData.doer.actions.get_last
            Case fentanor.ExtData.doer.actions.get_overview
                ' Cleared first so repeated calls replace the list instead of appending to it.
                overview.Clear()
                If fentanor.globals.extd.cfg.ContainsKey("namedetail") Then
                    Dim st As String = fentanor.globals.extd.cfgstring("namedetail")
                    Dim trm As String = String.Empty
                    Dim m As Dictionary(Of String, String) = fentanor.globals.parsenamedetail(st, trm)
                    For Each s As String In fentanor.globals.splitparens(m("order"))
                        Dim ix As Integer = fentanor.globals.extd.lookupInt(s)
                        ' Names that lookupInt maps to -1 are skipped, so the list may be shorter
                        ' than the order.
                        If ix > -1 Then
                            overview.Add(ix)
                        End If
                    Next
                Else
                    For ctr As Integer = 0 To fentanor.globals.extd.numCh - 1
                        overview.Add(ctr)
                    Next
                End If
        End Select
        Return 0
    End Function
End Class

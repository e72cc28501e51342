''' <summary>
''' The function generator's worker, kept in extd.obj like the other doer objects (propscope and
''' m1 create it at start-up). The form closes every doer with dothis(0) (does.close); the
''' generator holds nothing open, so there is nothing to release. genEdit is its editor window.
''' </summary>
Public Class generator
    Implements fentanor.ExtData.doer

    Public Function dothis(ByVal x As Integer, Optional ByVal y As Object = Nothing) As Integer Implements fentanor.ExtData.doer.dothis
        Return 0
    End Function
End Class

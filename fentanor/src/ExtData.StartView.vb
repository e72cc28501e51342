' Holds three start-view fields: a result code, a view index and a message.
Partial Public Class ExtData
    Public stresult As Integer
    Public startview As Integer
    Public stmsg As String
End Class

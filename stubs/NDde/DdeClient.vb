' Stand-in for the NDde DDE library (client side). DDE is a Windows facility; this stand-in
' lets the project compile and run and exchanges nothing. No DDE server is ever reachable
' through it, so Connect always raises the DdeException that a missing server raises.

''' <summary>
''' Raised when a DDE operation cannot be carried out.
''' </summary>
Public Class DdeException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Namespace Client

    Public Class DdeAdviseEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As String
        Public ReadOnly Property Text As String
        Friend Sub New(ByVal item As String, ByVal text As String)
            Me.Item = item
            Me.Text = text
        End Sub
    End Class

    Public Class DdeDisconnectedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' A client conversation with a service and topic. It never connects.
    ''' </summary>
    Public Class DdeClient
        Public ReadOnly Property Service As String
        Public ReadOnly Property Topic As String
        Public Event Disconnected As EventHandler(Of DdeDisconnectedEventArgs)
        Public Event Advise As EventHandler(Of DdeAdviseEventArgs)

        Public Sub New(ByVal service As String, ByVal topic As String)
            Me.Service = service
            Me.Topic = topic
        End Sub

        Public Sub Connect()
            Throw New DdeException("No DDE server answers for " & Service & "|" & Topic & ".")
        End Sub

        Public Sub StartAdvise(ByVal item As String, ByVal format As Integer, ByVal hot As Boolean, ByVal timeout As Integer)
            Throw NotConnected()
        End Sub

        Public Sub Disconnect()
            Throw NotConnected()
        End Sub

        Private Function NotConnected() As DdeException
            Return New DdeException("The client for " & Service & "|" & Topic & " is not connected.")
        End Function
    End Class

End Namespace

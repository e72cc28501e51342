' Stand-in for the NDde DDE library (server side). DDE is a Windows facility; this stand-in
' lets the project compile and run and exchanges nothing. Register and Unregister only keep
' the registered state; no client ever connects, so no conversation opens, none of the On*
' methods is called and Advise has no one to notify.

Namespace Advanced

    ''' <summary>
    ''' The context a server runs in. There is no DDE thread here, so every call runs at once on
    ''' the caller's thread.
    ''' </summary>
    Public Class DdeContext
        Implements ISynchronizeInvoke

        Public ReadOnly Property InvokeRequired As Boolean Implements ISynchronizeInvoke.InvokeRequired
            Get
                Return False
            End Get
        End Property

        Public Function Invoke(ByVal method As [Delegate], ByVal args As Object()) As Object Implements ISynchronizeInvoke.Invoke
            Return method.DynamicInvoke(args)
        End Function

        Public Function BeginInvoke(ByVal method As [Delegate], ByVal args As Object()) As IAsyncResult Implements ISynchronizeInvoke.BeginInvoke
            Return New DoneResult(method.DynamicInvoke(args))
        End Function

        Public Function EndInvoke(ByVal result As IAsyncResult) As Object Implements ISynchronizeInvoke.EndInvoke
            Return CType(result, DoneResult).Value
        End Function

        Private Class DoneResult
            Implements IAsyncResult
            Public ReadOnly Value As Object
            Private ReadOnly done As New ManualResetEvent(True)
            Public Sub New(ByVal value As Object)
                Me.Value = value
            End Sub
            Public ReadOnly Property AsyncState As Object Implements IAsyncResult.AsyncState
                Get
                    Return Nothing
                End Get
            End Property
            Public ReadOnly Property AsyncWaitHandle As WaitHandle Implements IAsyncResult.AsyncWaitHandle
                Get
                    Return done
                End Get
            End Property
            Public ReadOnly Property CompletedSynchronously As Boolean Implements IAsyncResult.CompletedSynchronously
                Get
                    Return True
                End Get
            End Property
            Public ReadOnly Property IsCompleted As Boolean Implements IAsyncResult.IsCompleted
                Get
                    Return True
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace Server

    ''' <summary>
    ''' One conversation between a client and the server.
    ''' </summary>
    Public Class DdeConversation
        Public ReadOnly Property Service As String
        Public ReadOnly Property Topic As String
        Public ReadOnly Property Handle As IntPtr
        Friend Sub New(ByVal service As String, ByVal topic As String, ByVal handle As IntPtr)
            Me.Service = service
            Me.Topic = topic
            Me.Handle = handle
        End Sub
    End Class

    ''' <summary>
    ''' A DDE service. The derived class answers the conversations through the On* methods.
    ''' </summary>
    Public MustInherit Class DdeServer

        Public Structure ExecuteResult
            Private ReadOnly done As Boolean
            Private Sub New(ByVal done As Boolean)
                Me.done = done
            End Sub
            Public Shared ReadOnly Processed As New ExecuteResult(True)
        End Structure

        Public Structure PokeResult
            Private ReadOnly done As Boolean
            Private Sub New(ByVal done As Boolean)
                Me.done = done
            End Sub
            Public Shared ReadOnly Processed As New PokeResult(True)
        End Structure

        ''' <summary>
        ''' The data answering a request; NotProcessed carries none.
        ''' </summary>
        Public Structure RequestResult
            Private ReadOnly data As Byte()
            Public Sub New(ByVal data As Byte())
                Me.data = data
            End Sub
            Public Shared ReadOnly NotProcessed As RequestResult
        End Structure

        Private ReadOnly service As String
        Private registered As Boolean
        Public ReadOnly Property Context As Advanced.DdeContext = New Advanced.DdeContext()

        Public Sub New(ByVal service As String)
            Me.service = service
        End Sub

        Public Overridable Sub Register()
            registered = True
        End Sub

        Public Overridable Sub Unregister()
            registered = False
        End Sub

        ''' <summary>
        ''' Tells the clients advising topic and item that the data changed. No client advises
        ''' here, so there is no one to tell.
        ''' </summary>
        Public Sub Advise(ByVal topic As String, ByVal item As String)
        End Sub

        Protected MustOverride Function OnBeforeConnect(ByVal topic As String) As Boolean
        Protected MustOverride Sub OnAfterConnect(ByVal conversation As DdeConversation)
        Protected MustOverride Sub OnDisconnect(ByVal conversation As DdeConversation)
        Protected MustOverride Function OnStartAdvise(ByVal conversation As DdeConversation, ByVal item As String, ByVal format As Integer) As Boolean
        Protected MustOverride Sub OnStopAdvise(ByVal conversation As DdeConversation, ByVal item As String)
        Protected MustOverride Function OnExecute(ByVal conversation As DdeConversation, ByVal command As String) As ExecuteResult
        Protected MustOverride Function OnPoke(ByVal conversation As DdeConversation, ByVal item As String, ByVal data As Byte(), ByVal format As Integer) As PokeResult
        Protected MustOverride Function OnRequest(ByVal conversation As DdeConversation, ByVal item As String, ByVal format As Integer) As RequestResult
        Protected MustOverride Function OnAdvise(ByVal topic As String, ByVal item As String, ByVal format As Integer) As Byte()
    End Class

End Namespace

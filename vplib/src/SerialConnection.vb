' Defines two Windows Forms control wrappers and the program's DDE bridge. The server answers
' requests for channel data and runs text commands. It writes poked text into channels or a
' terminal ring buffer and pushes advise updates from a timer, either on every tick or only when a
' trigger channel crosses a threshold. Commands can also link a local variable to an item on
' another DDE server. ddeClientC keeps one client per server and topic and lists the variables fed
' by each item. OnAdviseClient then writes each incoming value into those variables' memory.
Imports System.Windows.Forms
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Threading
Imports System.IO.Ports
Imports fentanor.globals
Public Class closeV
    Inherits winctrlV
    Public Sub New()
        MyBase.New(StringTable.GetString(1354209211), StringTable.GetString(1354196200), StringTable.GetString(1354202257))
    End Sub
    Public Overrides Sub _fromXML(elem As fentanor.xmlelement2)
        Dim btn As New Button
        btn.Text = StringTable.GetString(1354175765)
        ' Clicking the button runs doEdit directly.
        AddHandler btn.Click, AddressOf doEdit
        addControl(btn)
    End Sub
End Class
Public Class comboboxV
    Inherits winctrlV
    Public Sub New()
        MyBase.New(StringTable.GetString(1354207486), StringTable.GetString(1354196200), StringTable.GetString(1354207412))
    End Sub
    Public Overrides Sub _fromXML(elem As fentanor.xmlelement2)
        Dim cb As New ComboBox
        cb.DropDownStyle = ComboBoxStyle.DropDownList
        AddHandler cb.SelectedIndexChanged, AddressOf doEdit
        addControl(cb)
    End Sub
    Public Overrides Sub _layout()
        Dim cb As ComboBox = ctrl
        cb.Items.Clear()
        cb.Items.AddRange(labels)
    End Sub
    Public Overrides Sub _Paint(tgfx As Graphics)
        labelpos(tgfx, name, False)
        ' The selection is not overwritten while the user has the list focused.
        If ctrl.Focused Then Return
        Dim a As Double = CDbl(getFunc.Invoke(vvarp, 2))
        If nlabels > 0 Then
            ' noreact stays True only while SelectedIndex is set here.
            noreact = True
            ' The value is scaled by 0.9, and the first label whose labv exceeds it is selected;
            ' the search stops one item short, so a value above every threshold selects the last
            ' item. For example, labv 1, 2, 5 with a value of 1.5 gives 1.35 and selects index 1.
            a *= 0.9
            Dim i As Integer
            With CType(ctrl, ComboBox)
                For i = 0 To .Items.Count - 2
                    If a < labv(i) Then Exit For
                Next
                .SelectedIndex = i
            End With
            noreact = False
        End If
    End Sub
End Class
Public Class ddeClientC
    ''' <summary>
    ''' Maps each advised item name to the local variable names that receive its value.
    ''' </summary>
    Public varl As New Dictionary(Of String, List(Of String))
    Public c As NDde.Client.DdeClient
    Public Sub New(ByVal server As String, ByVal topic As String, ByVal m As ddeServerC)
        c = New NDde.Client.DdeClient(server, topic)
        AddHandler c.Disconnected, AddressOf m.OnDisconnected
        AddHandler c.Advise, AddressOf m.OnAdviseClient
        c.Connect()
    End Sub
    'should i maintain varl here or in other guys
    Public Function start(item As String, v As String) As Boolean
        If varl.ContainsKey(item) = False Then
            varl(item) = New List(Of String)
            ' Advise is started once per item, in format 1 with data and a 60000 ms timeout; later
            ' variables for the same item are only appended to its list, and a repeated name is
            ' appended again.
            c.StartAdvise(item, 1, True, 60000)
        End If
        varl(item).Add(v)
    End Function
    ''' <summary>
    ''' Returns False while any item still has variables; once the last item is gone, it detaches
    ''' the handlers and disconnects, and the True result tells link to drop this client.
    ''' </summary>
    Public Function unlink(item As String, v As String, m As ddeServerC) As Boolean
        If varl(item) Is Nothing = False AndAlso varl(item).Contains(v) Then varl(item).Remove(v)
        If (varl(item).Count = 0) Then varl.Remove(item)
        If (varl.Count > 0) Then Return False
        RemoveHandler c.Disconnected, AddressOf m.OnDisconnected
        RemoveHandler c.Advise, AddressOf m.OnAdviseClient
        c.Disconnect()
        Return True
    End Function
End Class
Public Class ddeServerC
    Inherits NDde.Server.DdeServer
    WithEvents theTimer As New System.Timers.Timer
    Public Sub New(ByVal service As String)
        MyBase.New(service)
        ' The initial tick is 100 ms; the SynchronizingObject makes Elapsed run through the
        ' server's Context rather than on a pool thread.
        theTimer.Interval = 100
        theTimer.SynchronizingObject = Context
    End Sub
    Private Sub myTimerEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles theTimer.Elapsed
        ' when advise updating: loop thru our avise list
        For Each a As aviseC In avisel.Values
            ' Modes 2 and 3 push only on a rising or falling crossing of trigV; for example, with
            ' trigV 5, a change from 5 to 6 advises in mode 2 because the old value may equal the
            ' threshold. Any other mode pushes on every tick.
            If a.mode > 1 Then
                Dim newv As Double = extd.getVal(a.trigCh)
                If a.mode = 2 AndAlso a.oldv <= a.trigV AndAlso newv > a.trigV Then
                    'upward threshold crossing: udpate for sure
                    Advise(a.topic, a.item)
                ElseIf a.mode = 3 AndAlso a.oldv >= a.trigV AndAlso newv < a.trigV Then
                    'downward threshold crossing
                    Advise(a.topic, a.item)
                End If
                ' The old value is updated on every tick, so the next comparison uses the latest
                ' reading even when nothing was sent.
                a.oldv = newv
            Else
                Advise(a.topic, a.item)
            End If
        Next
        ' Val returns 0 for non-numeric text, so the interval never drops below 10 ms.
        theTimer.Interval = Math.Max(10, Val(ar(1)))
    End Sub
    Protected Overrides Function OnStartAdvise(conversation As NDde.Server.DdeConversation, item As String, format As Integer) As Boolean
        'create/reuse avisec that associates topic/item with ext.
        If Array.IndexOf(at, format) > -1 Then
            Dim av As New aviseC
            If av.init(conversation.Topic, item) Is Nothing Then
                If Not avisel.ContainsKey(conversation.Topic & item) Then
                    avisel.Add(conversation.Topic & item, av)
                End If
            End If
            Return True
        End If
        Return False
    End Function
    Protected Overrides Sub OnStopAdvise(conversation As NDde.Server.DdeConversation, item As String)
        Console.WriteLine(StringTable.GetString(1354180925).PadRight(16) & StringTable.GetString(1354180801) & conversation.Service & StringTable.GetString(1354180818) & conversation.Topic & StringTable.GetString(1354180834) & conversation.Handle.ToString & StringTable.GetString(1354180850) & item & StringTable.GetString(1354180062))
        Try
            avisel.Remove(conversation.Topic & item)
        Catch ex As Exception
            Tracer(StringTable.GetString(1354180736) & item, 0)
        End Try
    End Sub
    'actually establishes wide linkage
    Private Sub link(v As String, t As String, unlinking As Boolean)
        ' The text is split by the pattern into server, topic and item groups; text that does not
        ' match is traced and ignored.
        Dim m As Match = Regex.Match(t, StringTable.GetString(1354180778))
        If Not m.Success Then
            Tracer(StringTable.GetString(1354180785) & t, 0)
            Return
        End If
        Dim server As String = m.Groups(1).Value
        Dim topic As String = m.Groups(2).Value
        Dim item As String = m.Groups(3).Value
        Try
            Dim dc As ddeClientC = Nothing
            ' clientl holds one ddeClientC per server and topic, so several items and variables
            ' share one connection.
            If clientl.ContainsKey(server & topic) Then dc = clientl(server & topic)
            If unlinking Then
                If dc IsNot Nothing AndAlso dc.unlink(item, v, Me) Then
                    clientl.Remove(server & topic)
                End If
            Else
                If dc Is Nothing Then
                    dc = New ddeClientC(server, topic, Me)
                    clientl(server & topic) = dc
                End If
                dc.start(item, v)
            End If
        Catch ex As Exception
            Tracer(ex.Message, 0)
        End Try
        Return
    End Sub

    'Since the client is subscribed to, waiting for results, we just ...
    Public Sub OnAdviseClient(ByVal sender As Object, ByVal args As NDde.Client.DdeAdviseEventArgs)
        Dim chName As String
        Dim dc As ddeClientC
        Console.WriteLine(StringTable.GetString(1354180676) + args.Text)
        With CType(sender, NDde.Client.DdeClient) 'don't we know sender already??
            ' The client is found again by service and topic, the same key that link used when
            ' storing it.
            dc = clientl(.Service & .Topic)
        End With
        For Each chName In dc.varl(args.Item)
            Try
                ' The address is varptr plus boffset times 4, e.g. boffset 3 gives varptr + 12;
                ' each variable has its own Try, so a failed lookup does not stop the rest.
                extd.send(extd.varptr + (extd.lookup(chName, True).boffset << 2), Val(args.Text), True)
            Catch ex As Exception
                Tracer(StringTable.GetString(1354180693) + args.Text, 0)
            End Try
        Next
    End Sub

    Public Sub OnDisconnected(ByVal sender As Object, ByVal args As NDde.Client.DdeDisconnectedEventArgs)
    End Sub
    Public Function loadprop(i As Object) As Boolean
        ' Its signature fits the doUIThread delegate, so OnExecute can invoke it after setting
        ' extd.selfile.
        Return extd.loadmsg(extd.loadProp(extd.selfile, 0, False, True, StringTable.GetString(1354173589)), True)
    End Function

    Protected Overrides Function OnExecute(ByVal conversation As NDde.Server.DdeConversation, ByVal command As String) As NDde.Server.DdeServer.ExecuteResult
        Console.WriteLine(StringTable.GetString(1354180710).PadRight(16) & StringTable.GetString(1354180801) & conversation.Service & StringTable.GetString(1354180818) & conversation.Topic & StringTable.GetString(1354180834) & conversation.Handle.ToString & StringTable.GetString(1354180727) & command & StringTable.GetString(1354180062))
        Select Case command
            Case StringTable.GetString(1354180632) 'connect to vpcont propbase
                extd.connectProp(True)
            Case StringTable.GetString(1354180630) 'close connection to vpcont
                extd.disconnectProp()
            Case StringTable.GetString(1354180647) 'debugging - clear all links
                ' Every outgoing client is disconnected before the list is cleared, without going
                ' through unlink.
                For Each d As ddeClientC In clientl.Values
                    d.c.Disconnect()
                Next
                clientl.Clear()
            Case StringTable.GetString(1354180660) 'debugging - clear all active links
                avisel.Clear()
            Case StringTable.GetString(1354182595), StringTable.GetString(1354171643), StringTable.GetString(1354171699)
                extd.mainform.poke(command, String.Empty)
            Case Else
                ' The three prefix checks run independently and pass the rest of the command after
                ' a fixed number of characters; the command then still goes on to the pattern
                ' tests below.
                If command.StartsWith(StringTable.GetString(1354182621)) Then
                    extd.mainform.poke(StringTable.GetString(1354182636), command.Substring(8))
                End If
                If command.StartsWith(StringTable.GetString(1354182650)) Then
                    extd.mainform.poke(StringTable.GetString(1354182647), command.Substring(6))
                End If
                If command.StartsWith(StringTable.GetString(1354182531)) Then
                    extd.mainform.poke(StringTable.GetString(1354182545), command.Substring(7))
                End If
                ' The patterns are tried in order (file load, link, unlink); the first match
                ' leaves the Select, and a command matching none is traced. Every command is
                ' reported as Processed.
                Dim m As Match = Regex.Match(command, StringTable.GetString(1354182574))
                If m.Success Then
                    extd.selfile = m.Groups(1).Value
                    mf.Invoke(New doUIThread(AddressOf loadprop), 1)
                    Exit Select
                End If
                m = Regex.Match(command, StringTable.GetString(1354182577))
                If m.Success Then
                    link(m.Groups(1).Value, m.Groups(2).Value, False)
                    Exit Select
                End If
                m = Regex.Match(command, StringTable.GetString(1354182490))
                If m.Success Then
                    link(m.Groups(1).Value, m.Groups(2).Value, True)
                    Exit Select
                End If
                Tracer(StringTable.GetString(1354182500) + command, 0)
        End Select
        Return NDde.Server.DdeServer.ExecuteResult.Processed
    End Function

    Protected Overrides Function OnPoke(ByVal conversation As NDde.Server.DdeConversation, ByVal item As String, ByVal data As Byte(), ByVal format As Integer) As NDde.Server.DdeServer.PokeResult
        Dim j As Integer
        Dim s As String
        Dim b As Byte
        Select Case format
            Case 1
                Try
                    ' A trailing NUL is dropped from the text: "abc" plus a 0 byte gives j = 3 and
                    ' "abc", while four non-zero bytes keep all 4.
                    j = data.Length - 1
                    If data(j) > 0 Then j += 1
                    s = System.Text.Encoding.ASCII.GetString(data, 0, j)
                    Select Case item
                        Case StringTable.GetString(1354182519)
                            'poke to terminal: place it in buffer, handle overruns?
                            For Each b In data
                                extd.terminalIn(extd.termIdx) = b
                                extd.termIdx = (extd.termIdx + 1) Mod 1000
                            Next
                        Case Else
                            'everything else must be a extch?
                            If item(0) = StringTable.GetString(1354180944) Then
                                ar(aq.IndexOf(item)) = s
                                theTimer.Interval = 0.1
                                theTimer.Start()
                            Else
                                extd.sendStrToCh(extd.lookup(item, True), s)
                            End If
                    End Select
                Catch ex As Exception
                    Tracer(ex.Message, 0)
                End Try
                Return NDde.Server.DdeServer.PokeResult.Processed
        End Select
    End Function
    Public Function createRes(s As String) As NDde.Server.DdeServer.RequestResult
        ' The reply is ASCII with a terminating 0 byte, so characters outside ASCII become '?'.
        Return New NDde.Server.DdeServer.RequestResult(System.Text.Encoding.ASCII.GetBytes(s & Convert.ToChar(0)))
    End Function
    Protected Overrides Function OnRequest(ByVal conversation As NDde.Server.DdeConversation, ByVal item As String, ByVal format As Integer) As NDde.Server.DdeServer.RequestResult
        Dim sa As List(Of String)
        Dim m As Match
        Dim ec As fentanor.extch
        Try
            If Array.IndexOf(at, format) > -1 Then
                Select Case item
                    Case StringTable.GetString(1354182407)
                        sa = New List(Of String)
                        For Each ec In extd.ch
                            sa.Add(ec.name)
                        Next
                        Return createRes(Join(sa.ToArray, ar(0)))
                    Case StringTable.GetString(1354182418), StringTable.GetString(1354182433), StringTable.GetString(1354182462), StringTable.GetString(1354182351), StringTable.GetString(1354182362), StringTable.GetString(1354182377), StringTable.GetString(1354182373)
                        Return createRes(extd.mainform.request(item))
                    Case StringTable.GetString(1354182385)
                        Return createRes(extd.propclk)
                    Case StringTable.GetString(1354182519)
                        ' An empty buffer still replies with a single 0 byte; otherwise the bytes
                        ' plus a 0 are returned and the buffer is emptied.
                        If extd.terminalinput.Count = 0 Then Return createRes(String.Empty)
                        extd.terminalinput.Add(0)
                        Dim res As NDde.Server.DdeServer.RequestResult = New NDde.Server.DdeServer.RequestResult(extd.terminalinput.ToArray)
                        extd.terminalinput.Clear()
                        Return res
                    Case Else
                        m = Regex.Match(item, StringTable.GetString(1354182272))
                        If m.Success Then
                            Dim t As String = m.Groups(1).Value
                            ec = extd.lookup(t, True)
                            If ec.array > -1 Then
                                Dim ea As fentanor.ExtData.extArray = extd.array(ec.array)
                                ' Array channels report type, pointer and length in 4-byte units,
                                ' e.g. len 40 gives 10; other channels report their type name and
                                ' byte address.
                                Return createRes(String.Format(StringTable.GetString(1354182293), ea.type, ea.propPtr, ea.len \ 4))
                            Else
                                Return createRes(String.Format(StringTable.GetString(1354182229), [Enum].GetName(GetType(fentanor.extch.typeE), ec.type), ec.boffset * 4 + extd.varptr))
                            End If
                        Else
                            Dim av As New aviseC
                            Dim chname As String = av.init(conversation.Topic, item)
                            If chname Is Nothing Then
                                ' A plain item answers at once, a triggered item is left
                                ' unprocessed, and a non-Nothing string from init is returned as
                                ' the reply text.
                                If av.trigCh Is Nothing Then
                                    Return New NDde.Server.DdeServer.RequestResult(av.result(format))
                                Else
                                    Return NDde.Server.DdeServer.RequestResult.NotProcessed
                                End If
                            Else
                                Return createRes(chname)
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any failure sends back error text followed by the item instead of NotProcessed.
            Return createRes(StringTable.GetString(1354182150) + item)
        End Try
        Return NDde.Server.DdeServer.RequestResult.NotProcessed
    End Function


    Protected Overrides Function OnAdvise(ByVal topic As String, ByVal item As String, ByVal format As Integer) As Byte()
        ' It relies on OnStartAdvise having stored an entry under the same topic and item key.
        If Array.IndexOf(at, format) > -1 Then Return avisel(topic & item).result(format)
        Return Nothing
    End Function

    Public Overrides Sub Register()
        MyBase.Register()
        ' The timer starts only after registration and stops before unregistration, so Advise is
        ' not called on an unregistered server.
        theTimer.Start()
    End Sub
    Public Overrides Sub Unregister()
        theTimer.Stop()
        MyBase.Unregister()
    End Sub
    Protected Overrides Function OnBeforeConnect(ByVal topic As String) As Boolean
        'client wants to connect to us at (topic)
        Return True
    End Function
    Protected Overrides Sub OnAfterConnect(ByVal conversation As NDde.Server.DdeConversation)
    End Sub
    Protected Overrides Sub OnDisconnect(ByVal conversation As NDde.Server.DdeConversation)
    End Sub

End Class

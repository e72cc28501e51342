' Gives ExtData its device and configuration surface. Most members are overridable stubs that a
' derived class fills in; here they return the type's default, empty text or Nothing. The rest is
' working code: a string-keyed configuration store, fixed capture buffers, and small helpers for
' file selection and list formatting. Configuration lives in cfg, where each section maps keys to
' values. cfglist flattens a section to "key=value" or bare "key" strings and rebuilds a section
' from such strings. The default cfgstring indexer joins that flattened list with commas.
Partial Public Class ExtData
    Public scrr As Rectangle
    Public act As List(Of var2action)
    Public savegraph As graphV
    Public allgraphs As New List(Of graphV)

    Public Overridable Function str2val(ByVal str As String) As Double

    End Function
    ''' <summary>
    ''' The numeric send overloads and the other bodiless functions here return 0 or Nothing until
    ''' overridden, so callers see zero rather than an error.
    ''' </summary>
    Public Overridable Function send(ByVal cfg As Integer, ByVal val As Double, Optional ByVal flush As Boolean = True) As UInteger

    End Function
    Public Overridable Function send(ByVal cfg As Integer, ByVal val As Byte(), ByVal num As Integer, ByVal terminate As Boolean, Optional ByVal flush As Boolean = True) As UInteger

    End Function
    ''' <summary>
    ''' Unlike the numeric overloads, this overload returns an empty string rather than a number
    ''' until a derived class overrides it.
    ''' </summary>
    Public Overridable Function send(ByVal cfg As Integer, ByVal val As String, Optional ByVal flush As Boolean = True) As String
        Return ""
    End Function
    Public Overridable Function send(ByVal cfg As Integer, ByVal val As Integer, Optional ByVal flush As Boolean = True) As UInteger

    End Function
    Public Overridable Function getmem(ByVal b As Byte()) As Boolean

    End Function
    Public Overridable Function fbyte(ByVal n As Integer) As Integer

    End Function
    Public Overridable Sub setfbyte(ByVal n As Integer, ByVal v As Integer)

    End Sub
    Public Overridable Function getVal(ByVal ch As extch) As Double

    End Function
    Public Overridable Function numSamples() As Integer

    End Function
    Public Overridable Function fromfloat(ByVal i As Integer) As Double

    End Function

    Public Overridable Property channelList() As List(Of String)
        Get
            ' The base getter returns Nothing and the setter discards its value, so a channel list
            ' exists only if a derived class overrides both.
            Return Nothing
        End Get
        Set(ByVal value As List(Of String))

        End Set
    End Property
    Public Overridable Property cfgstr() As String()
        Get

        End Get
        Set(ByVal value As String())

        End Set
    End Property
    Public Overridable Sub changeBufferSize(ByVal ns As String)

    End Sub
    Public Overridable Sub changePacketSize()

    End Sub
    Public Overridable Sub clear()

    End Sub

    Public Overridable Sub doAC()
    End Sub
    Public undoX As xmldocument2
    ''' <summary>
    ''' The getter joins the flattened section with commas. For example, a section {a:"1", b:""}
    ''' reads as "a=1,b". Reading a section name that is not in cfg throws KeyNotFoundException.
    ''' </summary>
    Default Public Property cfgstring(ByVal item As String) As String
        Get
            Return [Join](cfglist(item).ToArray, ",")

        End Get
        Set(ByVal value As String)
            ' The setter replaces the whole section with a single key equal to the value, with an
            ' empty value. Reading it back therefore returns the value unchanged, except that an
            ' empty value is dropped.
            cfg(item) = New Dictionary(Of String, String)
            cfg(item)(value) = ""
        End Set
    End Property
    Public freshinstall As Boolean
    Public numpaint, mspaint As Integer
    ''' <summary>
    ''' Each entry is flattened as "key=value" when it has a value and as bare "key" otherwise.
    ''' Entries come out in the dictionary's enumeration order.
    ''' </summary>
    Public Property cfglist(ByVal item As String) As List(Of String)
        Get
            Dim ns As New List(Of String)
            Dim v As String
            For Each s As String In cfg(item).Keys
                ' An empty key is never listed, so a section set from an empty string reads back
                ' as an empty list.
                If s = "" Then Continue For

                v = cfg(item)(s)
                ' VB string comparison treats Nothing as "", so both a Nothing value and an empty
                ' value produce a bare key.
                If v > "" Then
                    ns.Add(String.Format("{0}={1}", s, v))
                Else
                    ns.Add(s)
                End If
            Next
            Return ns
        End Get
        Set(ByVal value As List(Of String))

            ' The setter rebuilds the section from scratch, so keys missing from the new list are
            ' dropped. When a key appears twice, the later value overwrites the earlier one.
            cfg(item) = New Dictionary(Of String, String)
            Dim key As String
            Dim vv As String
            For Each s As String In value
                ' vv is reset before each parse, so an entry the parser gives no value to stores
                ' an empty value rather than the previous entry's value.
                vv = ""
                key = parsenamewparenvalue(s, vv)

                cfg(item)(key) = vv
            Next
        End Set
    End Property
    Public cconv As Long = 1000
    Public cpacketmax As Long
    Public loaddebugunused As Boolean = False

    Public nowcidx As Long
    ''' <summary>
    ''' Maps section name to (key to value). cfglist, cfgstring and derived classes all read and
    ''' write this store.
    ''' </summary>
    Public cfg As New Dictionary(Of String, Dictionary(Of String, String))
    Public smallFrame As Integer = 1464
    Public largeFrame As Integer = 5784
    Public tvFrame As Integer = 24000
    ''' <summary>
    ''' VB array bounds are upper indices, so qsdata holds 1501 integers and fzdata holds 401.
    ''' </summary>
    Public qsdata(1500) As Integer
    Public fzdata(400) As Integer
    ''' <summary>
    ''' The size is fixed when the field initializers run: 24000 \ 4 = 6000, which gives 6001
    ''' integers. tvFrame must stay declared above this line, and changing tvFrame later does not
    ''' resize the array.
    ''' </summary>
    Public tvdata(tvFrame \ 4) As Integer

    ''' <summary>
    ''' Holds 33001 bytes (indices 0 to 33000).
    ''' </summary>
    Public allmem(33000) As Byte
    Public vals() As Integer

    Public varlen, qslen, tvlen, fzlen, memptr, varptr, qsptr, fzptr, dbptr As Integer

    Public propclk As Integer
    Public framesamples, framects, wirePacketLen, samplehz As Integer
    Public intspacket As Integer
    Public maxInts As Integer
    Public maxalignedbidx As Integer
    Public nowintidx As Integer
    Public wrapped As Boolean
    ''' <summary>
    ''' Reads selfile through extd rather than Me. If that file is anywhere in topfile, the first
    ''' topfile entry is returned instead. topfile(0) is reached only after a successful match, so
    ''' an empty topfile simply yields selfile.
    ''' </summary>
    Public Function loadfile() As String
        If topfile.IndexOf(extd.selfile) > -1 Then Return topfile(0)
        Return extd.selfile
    End Function

    Public Overridable Function getmy(ByVal s As String) As Object

    End Function
    ''' <summary>
    ''' A single item is returned bare; any other count is bracketed, so {"a","b"} gives "[a,b]" and
    ''' an empty list gives "[]".
    ''' </summary>
    Public Function list2str(ByVal l As List(Of String)) As String
        If l.Count = 1 Then Return l(0)
        Return String.Format("[{0}]", [Join](l.ToArray, ","))
    End Function
    Public firsttime As Boolean = True
    Public connected As Boolean, running As Boolean = True, infile As Boolean
    Public numCh As Integer
    Public ch As New List(Of extch)
    Public spinObject As System.Windows.Forms.TreeNode
    Public timeAll As Double = 100
    Public timeSample As Double = 0.1
    Public timeFrame As Double
    Public Overridable Function lookupInt(ByRef item As String) As Int32

    End Function
    Public Overridable Function lookup(ByVal s As String, Optional ByVal req As Boolean = True) As extch

    End Function
    Public Overridable Function niceScale(ByVal r As Double, ByRef off As Integer) As Double

    End Function
    Public Overridable Function unsciU(ByVal v As String, ByVal ch As extch) As Double

    End Function
    Public Overridable Function unsci(ByVal v As String) As Double

    End Function
    ''' <summary>
    ''' Returns Nothing, not an empty string, until overridden, so a caller concatenating the result
    ''' gets no text.
    ''' </summary>
    Public Overridable Function sciString(ByVal v As Double, ByVal fmt As String, Optional ByVal n As Integer = 3) As String
        Return Nothing
    End Function
    Public Overridable Function getunit(ByVal v As Double) As Integer

    End Function

End Class

' Declares the core types and state of ExtData: compile-error and load-result records, an array
' descriptor, a tab page that skips background painting, status and command enums, host-form
' interfaces, and overridable stubs for compiling, loading and connecting. Its working code builds
' the firmware list. findApplets scans firmdir with several file patterns and passes each file to
' makeTool. makeTool reads the file's header lines to get an icon, a name and a description.
' Entries that carry an image tag are listed before untagged ones. GetRelativePath strips the
' common leading folders of two paths to express one relative to the other.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text

Partial Public Class ExtData
    ''' <summary>
    ''' compileParseItem.tostr fills this record with the file, a zero-based start line, a count of
    ''' 0 and the message text. Because it is a Structure, it must be passed ByRef to be filled.
    ''' </summary>
    Public Structure CompileErr
        Dim ScrFile As String
        Dim ScrStart As UInt32
        Dim ScrCount As UInt32
        Dim [Error] As String
    End Structure
    Public mono As Boolean
    Public hasDebug As Boolean
    ''' <summary>
    ''' A freshly constructed LoadResult has Nothing in log and tip and Fail set to False. Calling
    ''' init allocates both builders and sets Fail to True, so appending to log or tip before init
    ''' throws NullReferenceException.
    ''' </summary>
    Class LoadResult
        Public log As StringBuilder
        Public Compile As ExtData.CompileErr
        Public status As Integer
        Public tip As StringBuilder
        Public Documentation As String
        Public port As String
        Public dbgfile As String
        Public Load As String
        Public Exception As Exception
        Public Fail As Boolean

        Public Sub init()
            log = New StringBuilder
            tip = New StringBuilder
            Fail = True
            Load = Nothing
            Exception = Nothing
            ' Assigning Nothing to a structure resets every field of Compile to its default value.
            Compile = Nothing
            status = 0
        End Sub
    End Class
    Class extArray
        Public boffset As Integer = -1
        Public len As Integer
        Public propPtr As Integer
        Public type As Integer
        Public data As Integer()
    End Class
    Public Class TPage
        Inherits TabPage
        ''' <summary>
        ''' The empty override skips the base background fill entirely. Painting code for this page
        ''' must therefore cover its whole area, or stale pixels will remain visible.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' do nothing...DONT call MyBase.OnPrintBackground here
        End Sub

    End Class
    Public Enum tstatus
        off
        stale
        waiting
        current
        ignored
    End Enum
#Disable Warning BC42030
    ''' <summary>
    ''' The read-only properties expose picI, names and descs. fname is reachable only as a field.
    ''' </summary>
    Class firmwareData
        Public picI As Image
        Public names As String
        Public descs As String
        Public fname As String
        Public ReadOnly Property Image() As Image
            Get
                Return picI
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return names
            End Get
        End Property
        Public ReadOnly Property Description() As String
            Get
                Return descs
            End Get
        End Property
        Public Sub New(ByVal icon As Image, ByVal appletName As String, ByVal appletDesc As String, ByVal fullPath As String)
            Me.picI = icon
            Me.names = appletName
            Me.descs = appletDesc
            Me.fname = fullPath
        End Sub

    End Class
#Enable Warning
    Public mode As Integer

    Public connectbaud As Integer

    Public videosource As String
    Public libdir As String
    Public picCache As Dictionary(Of String, Image)
    ''' <summary>
    ''' Holds 25 steps in a 1-2-5 pattern, from 5e-8 at index 0 up to 5 at index 24.
    ''' </summary>
    Public timedivS() As Double = {0.00000005, 0.0000001, 0.0000002, 0.0000005, 0.000001, 0.000002, 0.000005, 0.00001, 0.00002, 0.00005, 0.0001, 0.0002, 0.0005, 0.001, 0.002, 0.005, 0.01, 0.02, 0.05, 0.1, 0.2, 0.5, 1, 2, 5}
    Public terminalIn(1000) As Byte
    Public clipped As Integer
    Public terminalOut(16) As Byte
    Public termPropIdx As Byte
    Public termIdx As Integer
    Public termOutHead As Integer
    Public termOutTail As Integer
    Public termmode As Integer
    Public termsent As Integer
    Public obj As New Dictionary(Of String, Object)
    Public data As New Dictionary(Of String, Object)
    Public editor As Object
    Public appname As String
    Public firmdirlong As List(Of String)
    Public stack(4) As Integer
    Public here As Integer
    Public spinrun As Boolean
    Public altchop As Boolean
    Public loaded As Boolean
    Public basecnv() As Integer = {10, -3, 16, 2, -2, -1}
    Public terminalinput As New List(Of Byte)
    Public trigstatus As Integer
    Public array As New List(Of extArray)
    Public loaddebug As Boolean
    Public vpmode As Integer
    Public weburl As String
    Public hasdac As Boolean
    Public showtrig As Boolean

    Public Overridable Sub makefirmware()

    End Sub
    Public Overridable Function connectProp(Optional ByVal wait As Boolean = False) As Boolean

    End Function
    Public Overridable Sub changeport(ByVal p As String)

    End Sub

    Public Overridable Function disconnectProp() As Boolean

    End Function

    Public functprofile(32) As Long
    ''' <summary>
    ''' sciStr and scival are parallel arrays of seven entries each, so an index picks both a prefix
    ''' and its factor; for example, "k" pairs with 1000. Both arrays must keep the same length and
    ''' order.
    ''' </summary>
    Public sciStr() As String = {"n", "µ", "m", "", "k", "M", "G"}
    Public scival() As Double = {0.000000001, 0.000001, 0.001, 1, 1000, 1000000, 1000000000}
    Public title As String
    Public mtitle As String
    Public cfgcurrent() As String

    Public Overridable Function compileToImage(ByVal fname As String, ByRef img As String) As LoadResult
        ' The base returns an uninitialised LoadResult, with Nothing builders and Fail False.
        ' loadProp below behaves the same way.
        Return New LoadResult
    End Function
    Public Overridable Function saveimage(ByVal f1 As String, ByVal f2 As String) As CompileErr
    End Function

    Public Overridable Function loadProp(ByVal fname As String, ByVal mode As Integer, ByVal hdbg As Boolean, ByVal doconnect As Boolean, Optional ByVal port As String = "Auto") As LoadResult
        Return New LoadResult
    End Function


    Public Overridable Function compile(ByVal fname As String) As CompileErr

    End Function

    Public Overridable Function callDos(ByVal setd As Dictionary(Of String, String), ByVal app As String, ByVal workingdir As String, ByVal arg As String, ByVal tb As TextBox, ByVal r As CompileErr, ByVal cdd As List(Of compileParseItem)) As Boolean


    End Function


    Public inactive As Boolean
    ''' <summary>
    ''' Members after doupdate count up from 10, so setvert0 = 11 and debug = 16. close to
    ''' deactivated take 0 to 6, leaving 7 to 9 unused. compiledocs, loadram and loadeeprom are
    ''' pinned to 22, 20 and 21, so values do not follow declaration order.
    ''' </summary>
    Public Enum does
        close
        preconnect
        postconnected
        parsedconfig
        switchedtab
        activate
        deactivated
        doupdate = 10
        setvert0
        setvert1
        gomain
        showbug
        getcompile
        debug
        compiledocs = 22
        loadram = 20
        loadeeprom = 21
    End Enum
    Public Interface doer
        Function dothis(ByVal x As Integer, Optional ByVal y As Object = Nothing) As Integer
        Enum actions
            use_default
            use_last
            get_last
            get_overview
        End Enum
    End Interface
    Public Overridable Function allow(ByVal b As Integer) As Boolean

    End Function
    Public Interface mform
        Sub poke(ByVal item As String, ByVal valu As String)
        Function setv(ByVal varp As Integer, ByVal v As Double) As Boolean
        Function request(ByVal item As String) As String
        Function dothis(ByVal x As Integer) As Integer
        Sub dostream(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer)
        Sub getframe(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer)
        Sub startprop(ByVal i As Object)
        Sub doeeprom(ByVal s As String)
        Function loadfw() As Integer
        Sub newpacket(ByVal x As Integer)
        Sub PicRedraw()
    End Interface
    Public mainform As mform
    Public firmwareL As New List(Of firmwareData)
    Public topfile As New List(Of String)
    ''' <summary>
    ''' Always assigns entry, unless an exception escapes first. Returns True only when the file's
    ''' fourth line carries an appletimage= tag. The entry keeps the greenL icon and an empty
    ''' description unless that tag supplies them.
    ''' </summary>
    Private Function makeTool(ByVal spinfname As String, ByRef entry As firmwareData) As Boolean
        Dim nam As String
        Dim pic As Image = greenL
        Dim desc As String = ""
        Dim text As String
        Dim lines As String()
        Dim img As String
        Dim pos As Integer
        Dim tagged As Boolean = False
        Dim sr As StreamReader
        nam = spinfname


        ' A name ending in "binary" is never opened. It gets the default icon, its original name,
        ' an empty description and its full path, and the False return files it as untagged.
        If spinfname.EndsWith("binary") Then
            spinfname = pcmb(extd.firmdir, spinfname)
            entry = New firmwareData(pic, nam, desc, spinfname)
            Return False
        End If



        spinfname = pcmb(extd.firmdir, spinfname)

        sr = New StreamReader(spinfname)
        text = sr.ReadToEnd
        sr.Close()
        ' The text is split on CRLF only, so a file with LF-only line endings becomes one line and
        ' counts as untagged. At least five lines are needed, although only the third and fourth
        ' are read.
        lines = Split(text, vbCrLf)
        If UBound(lines) > 3 Then
            ' The tag is matched without regard to case. For example, "' AppletImage=scope.png
            ' demo" yields "scope.png", which is looked up in an images folder next to the source
            ' file.
            pos = lines(3).ToLower.IndexOf("appletimage=")
            If pos > -1 Then
                img = lines(3).Substring(pos + Len("appletimage="))
                img = img.Split(" ")(0)
                img = pcmb(pcmb(Path.GetDirectoryName(spinfname), "images"), img.Trim)
                ' A missing image file keeps the default icon, but the entry still counts as
                ' tagged.
                If IO.File.Exists(img) Then
                    pic = Image.FromFile(img)
                End If

                ' Tagged entries are named without extension and directory; untagged ones keep the
                ' file name exactly as passed in.
                nam = Path.GetFileNameWithoutExtension(spinfname)

                ' The description is the third line's text between the first '*' and the last '*',
                ' trimmed, and the first '*' must fall within the first ten characters. For
                ' example, "{{ * Scope demo * }}" gives "Scope demo". With only one '*', the
                ' description is everything after it.
                desc = lines(2)
                pos = desc.IndexOf("*")
                If pos > -1 And pos < 10 Then
                    desc = desc.Substring(pos + 1)
                    pos = desc.LastIndexOf("*")
                    If pos > -1 Then
                        desc = desc.Substring(0, pos)
                    End If
                    desc = Trim(desc)
                Else
                    desc = ""
                End If
                tagged = True
            End If
        End If

        entry = New firmwareData(pic, nam, desc, spinfname)
        Return tagged
    End Function
    ''' <summary>
    ''' Works on extd.firmwareL, not Me, and clears that list first. An exception from one file
    ''' skips only that file. An exception while listing the directory, such as a missing firmdir,
    ''' ends the scan silently, and the untagged entries are then never appended.
    ''' </summary>
    Public Sub findApplets()

        Dim di As New DirectoryInfo(extd.firmdir)
        Dim files() As FileInfo
        Dim Fi As FileInfo

        Dim entry As firmwareData
        Dim untagged As New List(Of firmwareData)
        entry = Nothing
        extd.firmwareL.Clear()
        Try
            ' Pattern order sets the order of entries within the tagged group and within the
            ' untagged group.
            For Each pattern As String In "*.spin,*.12b,*.cbp,*.c,*.h".Split(",")
                files = di.GetFiles(pattern)
                For Each Fi In files
                    Try
                        If makeTool(Fi.Name, entry) Then
                            extd.firmwareL.Add(entry)
                        Else
                            untagged.Add(entry)
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Next
            ' Untagged entries always follow every tagged one, whatever pattern matched them.
            extd.firmwareL.AddRange(untagged)
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Both inputs are first combined with the current directory, and rooted inputs pass through
    ''' Path.Combine unchanged. fromPath is treated as a folder. For example, from C:\a\b to
    ''' C:\a\c\d shares "C:" and "a", leaving "..\c\d". Identical paths give "".
    ''' </summary>
    Public Function GetRelativePath(ByVal fromPath As String, ByVal toPath As String) As String
        fromPath = IO.Path.Combine(Environment.CurrentDirectory, fromPath)
        toPath = IO.Path.Combine(Environment.CurrentDirectory, toPath)

        Dim fromFolders As New List(Of String)
        Dim toFolders As New List(Of String)

        fromFolders.AddRange(fromPath.Split(IO.Path.DirectorySeparatorChar))
        toFolders.AddRange(toPath.Split(IO.Path.DirectorySeparatorChar))

        ' Compare the paths, through the end of the shorter path
        Dim parts As Int32
        Dim haspart As Boolean
        ' Folder names are compared without regard to case, and the loop stops at the first
        ' difference or when either list runs out.
        While fromFolders.Count > 0 AndAlso _
              toFolders.Count > 0 AndAlso _
              StringComparer.OrdinalIgnoreCase.Compare( _
                fromFolders(0), toFolders(0)) = 0

            fromFolders.RemoveAt(0)
            toFolders.RemoveAt(0)
            haspart = True
        End While
        ' If not even the first component matches, such as two different drives, no relative form
        ' exists and the full combined toPath is returned.
        If Not haspart Then
            Return toPath
        End If
        ' Relative path math
        Dim rel As New StringBuilder
        For parts = 0 To fromFolders.Count - 1
            If rel.Length > 0 Then rel.Append(IO.Path.DirectorySeparatorChar)
            rel.Append("..")
        Next
        For Each part In toFolders
            If rel.Length > 0 Then rel.Append(IO.Path.DirectorySeparatorChar)
            rel.Append(part)
        Next
        Return rel.ToString
    End Function

    Public Overridable Sub sendStrToCh(ByVal c As extch, ByVal str As String)

    End Sub

End Class

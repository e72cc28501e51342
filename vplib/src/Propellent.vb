' Wraps the native Propellent.dll compiler and loader through Cdecl, ANSI platform-invoke
' declarations and exposes them as instance members. The constructor initializes the library,
' turns its GUI off and points it at a library folder read from the registry, and only then sets
' initoK. The properties and most methods check initoK first and return a neutral default instead
' of calling native code. Strings go in as StringBuilder buffers and come back as pointers read
' with Marshal. GetPropSourceHierarchy turns the native object list into a TreeNode tree in
' extd.spinObject and a file list in extd.topfile, and Dispose finalizes the library.
Imports System.Runtime.InteropServices
Imports fentanor
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Public Class Propellent

    ''' <summary>
    ''' The private native entry points share names with the public wrappers; calls passing a
    ''' StringBuilder or IntPtr resolve to these declarations by parameter types.
    ''' </summary>
    <DllImport("Propellent.dll", EntryPoint:="InitPropellent", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub InitPropellent(ByVal p0 As IntPtr, ByVal p1 As Boolean, ByVal p2 As StringBuilder)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="FinalizePropellent", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub FinalizePropellent()
    End Sub

    <DllImport("Propellent.dll", EntryPoint:="GetLibraryVersion", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetLibraryVersion() As UInteger
    End Function
    ''' <summary>
    ''' ResetSig, GUIMode and LoadType are declared As Byte so they marshal as single bytes.
    ''' </summary>
    <DllImport("Propellent.dll", EntryPoint:="GetResetSignal", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetResetSignal() As ResetSig
    End Function
    <DllImport("Propellent.dll", EntryPoint:="SetResetSignal", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetResetSignal(ByVal p0 As ResetSig)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="GetSerialSearchMethod", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetSerialSearchMethod() As UInteger
    End Function
    <DllImport("Propellent.dll", EntryPoint:="SetSerialSearchMethod", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetSerialSearchMethod(ByVal p0 As UInteger)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="GetSerialSearchRules", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetSerialSearchRules() As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="SetSerialSearchRules", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetSerialSearchRules(ByVal p0 As StringBuilder)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="SetGUIMode", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetGUIMode(ByVal p0 As GUIMode)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="GetGUIMode", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetGUIMode() As GUIMode
    End Function
    <DllImport("Propellent.dll", EntryPoint:="GetLibraryPath", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetLibraryPath() As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="SetLibraryPath", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub SetLibraryPath(ByVal p0 As StringBuilder)
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="ShowEditPorts", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub ShowEditPorts()
    End Sub
    <DllImport("Propellent.dll", EntryPoint:="GetPorts", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetPorts(ByVal p0 As Boolean) As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="CompileSource", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function CompileSource(ByVal p0 As StringBuilder, ByVal p1 As Boolean) As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="CompileSourceDocs", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function CompileSourceDocs(ByVal p0 As StringBuilder) As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="GetSourceHierarchy", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetSourceHierarchy() As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="SaveImage", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function SaveImage(ByVal p0 As Boolean, ByVal p1 As StringBuilder, ByVal p2 As Boolean) As Boolean
    End Function
    <DllImport("Propellent.dll", EntryPoint:="GetPropellerVersion", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function GetPropellerVersion() As IntPtr
    End Function
    <DllImport("Propellent.dll", EntryPoint:="DownloadToPropeller", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub DownloadToPropeller(ByVal p0 As StringBuilder, ByVal p1 As LoadType)
    End Sub


    ''' <summary>
    ''' An empty PChar is passed to the library as a null pointer rather than an empty buffer.
    ''' </summary>
    Public Sub New(ByVal Winhandel As IntPtr, ByVal StorePrefs As Boolean, ByVal PChar As String)
        Dim Pc As StringBuilder
        Dim ns As String = "Init"
        Try
            Pc = New StringBuilder(PChar)
            InitPropellent(Winhandel, StorePrefs, If(PChar = String.Empty, Nothing, Pc))
            ' GUI mode is set to OFF at once, so later calls run without the library's own windows
            ' unless setgui changes it.
            SetGUIMode(GUIMode.OFF)
            ' A failure while setting the library path is swallowed here, so the object still
            ' counts as initialized without that path.
            Try
                Pc = New StringBuilder(getlibdir())
                ns = "Set Library path"
                SetLibraryPath(Pc)
            Catch
            End Try
        Catch ex As Exception
            ' Failures of InitPropellent or SetGUIMode are rethrown as vpex, with ns naming the
            ' step reached.
            Throw New vpex("Propellent Error in " & ns, ex)
        End Try
        ' Set only after initialization returned without an exception; Dispose and the guarded
        ' members rely on it.
        initoK = True
    End Sub

    Private initoK As Boolean = False

    ''' <summary>
    ''' FinalizePropellent runs only when initialization succeeded, and any exception from it is
    ''' ignored.
    ''' </summary>
    Public Sub Dispose()
        Try
            If initoK Then FinalizePropellent()
        Catch
        End Try
    End Sub

    Public Shared Function getlibdir() As String
        Try
            ' A missing key or value makes the chain throw, which is caught and turned into an
            ' empty string.
            Return Registry.CurrentUser.OpenSubKey(vpmain.regsubkey).GetValue(vpmain.regskey).ToString
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Protected Overrides Sub Finalize()
        MyBase.Finalize()
    End Sub


#Region "Enumerations"
    Public Enum FileType
        source
        data
    End Enum
    Public Enum FolderType
        unused
        work
        library
        dual
    End Enum
    Public Enum ResetSig As Byte
        DTR
        RTS
        Both

    End Enum
    ''' <summary>
    ''' Numbering starts at 1 here, unlike the other enumerations, and the value is passed unchanged
    ''' to DownloadToPropeller.
    ''' </summary>
    Public Enum LoadType As Byte
        RAM = 1
        EEPROM = 2
        EEPROM_RUN = 3
    End Enum
    Public Enum GUIMode As Byte
        SHOWALL
        STATUS
        DIALOG
        OFF
    End Enum
#End Region

#Region "Property Declarations"

    ''' <summary>
    ''' Getters and setters follow one pattern: without initialization they return 0, DTR or
    ''' Nothing, or do nothing.
    ''' </summary>
    Public ReadOnly Property LibraryVerson() As UInteger
        Get
            If Not initoK Then Return 0
            Return GetLibraryVersion()
        End Get
    End Property

    Public Property ResetSignal() As ResetSig
        Get
            If Not initoK Then Return ResetSig.DTR
            Return GetResetSignal()
        End Get
        Set(ByVal value As ResetSig)
            If Not initoK Then Return
            SetResetSignal(value)
        End Set
    End Property

    Public Property SerialSearchMethod() As UInteger
        Get
            If Not initoK Then Return 0
            Return GetSerialSearchMethod()
        End Get
        Set(ByVal value As UInteger)
            If Not initoK Then Return
            SetSerialSearchMethod(value)
        End Set
    End Property

    Public Property SerialSearchRules() As String
        Get
            If Not initoK Then Return Nothing
            ' The returned pointer is read as an ANSI string; the buffer itself stays with the
            ' library.
            Return Marshal.PtrToStringAnsi(GetSerialSearchRules())
        End Get
        Set(ByVal value As String)
            If Not initoK Then Return
            Dim Pc As New StringBuilder(value)
            SetSerialSearchRules(Pc)
        End Set
    End Property

    Public Property LibraryPath() As String
        Get
            If Not initoK Then Return Nothing
            Return Marshal.PtrToStringAnsi(GetLibraryPath())
        End Get
        Set(ByVal value As String)
            If Not initoK Then Return
            Dim Pc As New StringBuilder(value)
            SetLibraryPath(Pc)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns a CompileErr whose Error field is empty on success and holds a message otherwise.
    ''' </summary>
    Public Function CompileSource(ByVal filename As String, ByVal ShowError As Boolean) As fentanor.ExtData.CompileErr
        Dim result As fentanor.ExtData.CompileErr
        Dim errPtr As IntPtr
        Dim Pc As StringBuilder
        Dim ns As String = "Compile Source Error"
        result = New fentanor.ExtData.CompileErr()
        ' This preset message is what callers get when the library was never initialized.
        result.Error = "Propellent library not loading"
        If Not initoK Then Return result
        Pc = New StringBuilder(filename)
        Try
            errPtr = CompileSource(Pc, False)
            ' A null pointer from the library means the compile produced no error record.
            If errPtr = IntPtr.Zero Then
                result.Error = String.Empty
            Else
                ' Otherwise the native error record is copied field by field into a new
                ' CompileErr.
                result = CType(Marshal.PtrToStructure(errPtr, GetType(fentanor.ExtData.CompileErr)), fentanor.ExtData.CompileErr)
            End If
        Catch ex As Exception
            ' Any exception, such as a failed marshal, keeps the earlier result but replaces its
            ' message.
            result.Error = ns
        End Try
        Return result
    End Function

    Public Function SaveImage(ByVal AsBinary As Boolean, ByVal Filename As String, ByVal ShowSaveAs As Boolean) As Boolean
        Dim Pc As StringBuilder
        If Not initoK Then Return False
        Pc = New StringBuilder(Filename)
        ' Pc is a StringBuilder, so this resolves to the native SaveImage, not back to this
        ' method.
        Return SaveImage(AsBinary, Pc, ShowSaveAs)
    End Function

    Public Sub ShowEditPortDialog()
        If Not initoK Then Return
        ShowEditPorts()
    End Sub

    ''' <summary>
    ''' Returns Nothing when uninitialized, otherwise the library's port text for the given scan
    ''' flag.
    ''' </summary>
    Public Function GetComPorts(ByVal Scannable As Boolean) As String
        If Not initoK Then Return Nothing
        Return Marshal.PtrToStringAnsi(GetPorts(Scannable))
    End Function


    Public Function CompileSourceDocs(ByVal Filename As String) As Object
        Dim Pc As StringBuilder
        If Not initoK Then Return Nothing
        Pc = New StringBuilder(Filename)
        Dim docs As String = Marshal.PtrToStringAnsi(CompileSourceDocs(Pc))
        ' A null pointer yields Nothing; any text is wrapped in a new StringBuilder.
        Return If(docs Is Nothing, Nothing, New StringBuilder(docs))
    End Function


    ''' <summary>
    ''' The native list is a run of zero-terminated ANSI strings ending with an empty one; each
    ''' begins with a flag character and then the file path.
    ''' </summary>
    Public Sub GetPropSourceHierarchy()
        Dim lastDepth, l, depth, flags As Integer, entry As String, prevNode, rootNode As TreeNode
        Dim p As Integer

        Dim parents As New Stack(Of TreeNode)

        If Not initoK Then Return
        prevNode = Nothing
        rootNode = Nothing
        ' topfile is cleared before reading, so it lists only the files of this hierarchy.
        extd.topfile.Clear()
        Dim Pc As IntPtr
        Try
            Pc = GetSourceHierarchy()
            Do
                entry = Marshal.PtrToStringAnsi(Pc)
                ' Advancing by Length + 1 skips the string and its terminator, assuming one byte
                ' per ANSI character.
                Pc = CType(Pc.ToInt64 + entry.Length + 1, IntPtr)
                If entry = String.Empty Then Exit Do
                Dim node As New TreeNode
                ' The text is what follows the last backslash without its last five characters:
                ' for a path ending "\lib\Serial.spin" it gives "Serial".
                node.Text = entry.Substring(entry.LastIndexOf("\"c) + 1, entry.Length - entry.LastIndexOf("\"c) - 6)
                ' Name keeps the whole path without the leading flag character.
                node.Name = entry.Substring(1)
                extd.topfile.Add(node.Name)

                flags = AscW(entry(0))
                ' The low four bits of the flag are the nesting depth: flag 18 gives depth 2 and,
                ' below, a Tag of 1.
                depth = (flags And 15)
                ' Going one level deeper makes the previous node the parent; going back up pops
                ' one parent per level, so a drop from 3 to 1 pops twice.
                If depth > lastDepth Then
                    parents.Push(prevNode)
                ElseIf depth < lastDepth Then
                    For p = 1 To (lastDepth - depth)
                        parents.Pop()
                    Next
                End If
                ' Depth 0 becomes the root, and deeper entries are added under the parent on top
                ' of the stack; Peek throws if the stack is empty, which ends in the catch below.
                If depth = 0 Then
                    rootNode = node
                Else
                    parents.Peek.Nodes.Add(node)
                End If
                lastDepth = depth

                ' Bits 4 and 5 of the flag, a value from 0 to 3, are kept in the node's Tag.
                l = (flags And 48) >> 4
                node.Tag = l
                p = (flags And 64) >> 6


                prevNode = node
            Loop
            ' Only the last depth-0 node read is stored, with its descendants.
            extd.spinObject = rootNode
        Catch ex As Exception
            ' On any exception, such as a null pointer or an empty parent stack, a placeholder
            ' node with an empty name is stored instead.
            Dim node As New TreeNode
            node.Text = "No Main"
            node.Name = String.Empty
            extd.spinObject = node
        End Try

    End Sub

    Public Function GetPropVersion() As PropellerVersion
        Dim Pc As IntPtr
        Dim s As String, m As Match
        Dim psv As PropellerVersion
        psv = New PropellerVersion()
        ' Both fields stay at -1 when the library is not initialized or the reply does not match
        ' the pattern.
        psv.ComPort = -1
        psv.PropVerson = -1
        If Not initoK Then Return psv
        Pc = GetPropellerVersion()
        s = Marshal.PtrToStringAnsi(Pc)
        ' The pattern needs "Port", whitespace, the port number, some non-digits and the version,
        ' so "Port 3 v12" gives port 3 and version 12.
        m = Regex.Match(s, "Port\s+(\d[0-9]*)\D+(\d[0-9]*)(.?)")
        If m.Success Then
            ' The two captured digit runs are converted with vali into the port and version
            ' numbers.
            psv.ComPort = vali(m.Groups(1).ToString)
            psv.PropVerson = vali(m.Groups(2).ToString)
        End If
        Return psv
    End Function

    Structure PropellerVersion
        Public ComPort As Integer
        Public PropVerson As Integer
    End Structure

    ''' <summary>
    ''' Passes the mode straight to the library.
    ''' </summary>
    Public Sub setgui(ByVal gm As GUIMode)
        SetGUIMode(gm)
    End Sub

    Public Sub DownloadToPropeller(ByVal Filename As String, ByVal LoadType As LoadType)
        Dim Pc As StringBuilder
        If Not initoK Then Return
        Pc = New StringBuilder(Filename)
        ' Pc is a StringBuilder, so this calls the native download with the chosen load type.
        DownloadToPropeller(Pc, LoadType)
    End Sub

End Class

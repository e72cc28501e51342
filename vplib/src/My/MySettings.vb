' Keeps the program's user-scoped settings as typed properties over the string-keyed store of
' ApplicationSettingsBase. One shared instance exists per run and is reached through Default. In a
' WindowsForms build, the first read of Default also attaches a shutdown handler, which saves the
' settings when the application's save-on-exit option is on. Each property reads or writes the
' base indexer under its own name and casts the result to its type. A value that was never stored
' comes from the property's DefaultSettingValue text. Before any save, the SettingsSaving handler
' reassigns every loaded value so that all of them are written.
Namespace My

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized marks the instance for thread-safe access to its values and returns it typed as
    ''' the base class, hence the CType back to MySettings. Because the field is Shared and
    ''' initialised inline, this single instance exists before any code can read Default.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Becomes True once AutoSaveSettings is attached to Shutdown. A second AddHandler would make
    ''' the settings save twice at exit, so the flag keeps the attachment to one.
    ''' </summary>
    Private Shared addedHandler As Boolean

    ''' <summary>
    ''' Serves only to serialise the handler attachment in Default; nothing else locks on it.
    ''' </summary>
    Private Shared addedHandlerLockObject As New Object

    ''' <summary>
    ''' Runs on application shutdown. When SaveMySettingsOnExit is off nothing is written, and
    ''' changes that were never saved explicitly are lost when the program ends.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            ' Save raises SettingsSaving before it writes, so MySettings_SettingsSaving runs first
            ' on this path as well as on explicit saves.
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    ''' <summary>
    ''' Returns the instance all callers share. The shutdown hook is attached lazily here, so if
    ''' nothing ever reads Default, no save happens at exit.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
                   ' Checked without the lock; after the first read it is True and later reads
                   ' skip locking entirely.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            ' Checked again inside the lock, because another thread may have
                            ' attached the handler between the first check and taking the lock.
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                ' The flag is set only after AddHandler returns, so if attaching
                                ' throws, the next read of Default tries again.
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            ' The same object is returned on every call, so a value set through one caller is seen
            ' by all others.
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Mono writes a setting that still holds its default, or was never read, as an empty value,
    ''' so each value is set to itself before the settings are saved.
    ''' </summary>
    Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
        ' Assigning PropertyValue, even to its current value, marks the entry as changed and as no
        ' longer using its default, which makes the provider write it. This handler never sets
        ' e.Cancel, so it does not stop the save.
        For Each v As Global.System.Configuration.SettingsPropertyValue In PropertyValues
            v.PropertyValue = v.PropertyValue
        Next
    End Sub

    ''' <summary>
    ''' UserScopedSetting makes the value per-user and writable at run time, and every property in
    ''' this class carries it. The key used in the getter and setter must equal the property name
    ''' exactly, or the indexer throws because no setting of that name exists. The default "1" is
    ''' kept as a String.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property autoL() As String
        Get
            ' The indexer returns Object, so CType is needed. For a String setting the stored text
            ' comes back unchanged.
            Return CType(Me("autoL"), String)
        End Get
        Set(ByVal value As String)
            ' Assigning through the indexer changes only the in-memory value. It reaches the
            ' user's configuration file only when Save runs, either explicitly or through
            ' AutoSaveSettings.
            Me("autoL") = value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given, case included; port's default further down is the upper-case
    ''' "AUTO".
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Auto")> _
    Public Property bufferL() As String
        Get
            Return CType(Me("bufferL"), String)
        End Get
        Set(ByVal value As String)
            Me("bufferL") = value
        End Set
    End Property

    ''' <summary>
    ''' When nothing is stored, a Boolean default such as "False" is converted from its text, and
    ''' CType then unboxes the Boolean. doTrace, showHints and the other Boolean settings work the
    ''' same way.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property disconnectInactiveC() As Boolean
        Get
            Return CType(Me("disconnectInactiveC"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("disconnectInactiveC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property doTrace() As Boolean
        Get
            Return CType(Me("doTrace"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("doTrace") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property showHints() As Boolean
        Get
            Return CType(Me("showHints"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("showHints") = value
        End Set
    End Property

    ''' <summary>
    ''' Integer setting with default 20. A stored value is converted back to Integer on load, so
    ''' readers get a number rather than text.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("20")> _
    Public Property redrawIdle() As Integer
        Get
            Return CType(Me("redrawIdle"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("redrawIdle") = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this property carries no DefaultSettingValue attribute, and neither
    ''' does codeReg. Code reading either one before anything is stored should not assume a
    ''' particular starting value.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property emailReg() As String
        Get
            Return CType(Me("emailReg"), String)
        End Get
        Set(ByVal value As String)
            Me("emailReg") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property codeReg() As String
        Get
            Return CType(Me("codeReg"), String)
        End Get
        Set(ByVal value As String)
            Me("codeReg") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is empty, as it is for ftpUser and ftpPass, so an unconfigured value reads back
    ''' as an empty string.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ftphost() As String
        Get
            Return CType(Me("ftphost"), String)
        End Get
        Set(ByVal value As String)
            Me("ftphost") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("data/graph.jpg")> _
    Public Property ftpPath() As String
        Get
            Return CType(Me("ftpPath"), String)
        End Get
        Set(ByVal value As String)
            Me("ftpPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ftpUser() As String
        Get
            Return CType(Me("ftpUser"), String)
        End Get
        Set(ByVal value As String)
            Me("ftpUser") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ftpPass() As String
        Get
            Return CType(Me("ftpPass"), String)
        End Get
        Set(ByVal value As String)
            Me("ftpPass") = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as String although the default "10" is numeric, so callers convert it themselves. The
    ''' same applies to brightness, contrast and gamma, whose ".7" has no leading zero.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("10")> _
    Public Property ftpUpdate() As String
        Get
            Return CType(Me("ftpUpdate"), String)
        End Get
        Set(ByVal value As String)
            Me("ftpUpdate") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("235")> _
    Public Property brightness() As String
        Get
            Return CType(Me("brightness"), String)
        End Get
        Set(ByVal value As String)
            Me("brightness") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property contrast() As String
        Get
            Return CType(Me("contrast"), String)
        End Get
        Set(ByVal value As String)
            Me("contrast") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute(".7")> _
    Public Property gamma() As String
        Get
            Return CType(Me("gamma"), String)
        End Get
        Set(ByVal value As String)
            Me("gamma") = value
        End Set
    End Property

    ''' <summary>
    ''' VB string literals have no escape sequences, so the backslash is a literal character and the
    ''' default begins with it. The same holds for executeFile and for the drive and program paths
    ''' further down.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("\graph.jpg")> _
    Public Property saveFile() As String
        Get
            Return CType(Me("saveFile"), String)
        End Get
        Set(ByVal value As String)
            Me("saveFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("\rename_data_jpg_with_timestamp.bat")> _
    Public Property executeFile() As String
        Get
            Return CType(Me("executeFile"), String)
        End Get
        Set(ByVal value As String)
            Me("executeFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property uploadSpin() As Boolean
        Get
            Return CType(Me("uploadSpin"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("uploadSpin") = value
        End Set
    End Property

    ''' <summary>
    ''' Plain String with default "dso"; as with lastsize's "normal", this class accepts any text
    ''' for it.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("dso")> _
    Public Property firstview() As String
        Get
            Return CType(Me("firstview"), String)
        End Get
        Set(ByVal value As String)
            Me("firstview") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property spinFname() As String
        Get
            Return CType(Me("spinFname"), String)
        End Get
        Set(ByVal value As String)
            Me("spinFname") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property appendFile() As Boolean
        Get
            Return CType(Me("appendFile"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("appendFile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
    Public Property sampleI() As Integer
        Get
            Return CType(Me("sampleI"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("sampleI") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("c:\")> _
    Public Property otherfirmware() As String
        Get
            Return CType(Me("otherfirmware"), String)
        End Get
        Set(ByVal value As String)
            Me("otherfirmware") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property firmwaren() As Integer
        Get
            Return CType(Me("firmwaren"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("firmwaren") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("normal")> _
    Public Property lastsize() As String
        Get
            Return CType(Me("lastsize"), String)
        End Get
        Set(ByVal value As String)
            Me("lastsize") = value
        End Set
    End Property

    ''' <summary>
    ''' The default 1000000 fits in a 32-bit Integer, whose maximum is 2147483647; propclock's
    ''' 80000000 fits as well.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1000000")> _
    Public Property baud() As Integer
        Get
            Return CType(Me("baud"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("baud") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("AUTO")> _
    Public Property port() As String
        Get
            Return CType(Me("port"), String)
        End Get
        Set(ByVal value As String)
            Me("port") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("80000000")> _
    Public Property propclock() As Integer
        Get
            Return CType(Me("propclock"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("propclock") = value
        End Set
    End Property

    ''' <summary>
    ''' Size's type converter parses "823, 742" into Width 823 and Height 742. winloc's "0, 0"
    ''' becomes the Point (0, 0) the same way.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("823, 742")> _
    Public Property winsize() As Global.System.Drawing.Size
        Get
            Return CType(Me("winsize"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            Me("winsize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property winloc() As Global.System.Drawing.Point
        Get
            Return CType(Me("winloc"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("winloc") = value
        End Set
    End Property

    ''' <summary>
    ''' Double defaults are parsed from their text when nothing is stored: "1" here and in pgain2,
    ''' and "0.0001" for ptime.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property pgain1() As Double
        Get
            Return CType(Me("pgain1"), Double)
        End Get
        Set(ByVal value As Double)
            Me("pgain1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property pgain2() As Double
        Get
            Return CType(Me("pgain2"), Double)
        End Get
        Set(ByVal value As Double)
            Me("pgain2") = value
        End Set
    End Property

    ''' <summary>
    ''' A String with default "0", so reading it yields text, and comparing it with a number needs a
    ''' conversion.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property version() As String
        Get
            Return CType(Me("version"), String)
        End Get
        Set(ByVal value As String)
            Me("version") = value
        End Set
    End Property

    ''' <summary>
    ''' pvert1 and pvert2 are Strings with default "2", unlike pgain1 and pgain2, which are Doubles.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property pvert1() As String
        Get
            Return CType(Me("pvert1"), String)
        End Get
        Set(ByVal value As String)
            Me("pvert1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property pvert2() As String
        Get
            Return CType(Me("pvert2"), String)
        End Get
        Set(ByVal value As String)
            Me("pvert2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.0001")> _
    Public Property ptime() As Double
        Get
            Return CType(Me("ptime"), Double)
        End Get
        Set(ByVal value As Double)
            Me("ptime") = value
        End Set
    End Property

    ''' <summary>
    ''' Each doubled quote is VB's escape for a single quote mark. The stored default therefore
    ''' begins with a space and holds {0} inside literal quotes, and nothing in this class
    ''' substitutes the {0}.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute(" -D DEMO -D NO_KEYBOARD -D NO_MOUSE ""{0}"" -lc")> _
    Public Property csinglecompile() As String
        Get
            Return CType(Me("csinglecompile"), String)
        End Get
        Set(ByVal value As String)
            Me("csinglecompile") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property iupgraded() As Boolean
        Get
            Return CType(Me("iupgraded"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("iupgraded") = value
        End Set
    End Property

    ''' <summary>
    ''' ccompiler and cdebugger default to absolute program paths; nothing here checks that those
    ''' files exist.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("C:\Program Files\Catalina\bin\catalina.exe")> _
    Public Property ccompiler() As String
        Get
            Return CType(Me("ccompiler"), String)
        End Get
        Set(ByVal value As String)
            Me("ccompiler") = value
        End Set
    End Property

    ''' <summary>
    ''' The $(...) and $word tokens are stored verbatim, and this class never expands them.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("-D $(platform) -x$(model) -M$(memsize) $options $includes -c $file -o $object")> _
    Public Property cprjcompile() As String
        Get
            Return CType(Me("cprjcompile"), String)
        End Get
        Set(ByVal value As String)
            Me("cprjcompile") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is one constant joined with &amp;, and the break falls inside $link_objects, so
    ''' the stored text holds that token unbroken.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("-D $(platform) -lc$(variant) -x$(model) -M$(memsize) $libdirs -o $exe_output $lin" & _
        "k_objects $link_options $libs")> _
    Public Property cprjlink() As String
        Get
            Return CType(Me("cprjlink"), String)
        End Get
        Set(ByVal value As String)
            Me("cprjlink") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property cfgstr() As String
        Get
            Return CType(Me("cfgstr"), String)
        End Get
        Set(ByVal value As String)
            Me("cfgstr") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property showconsole() As Boolean
        Get
            Return CType(Me("showconsole"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("showconsole") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("C:\Program Files\Catalina\bin\blackcat.exe")> _
    Public Property cdebugger() As String
        Get
            Return CType(Me("cdebugger"), String)
        End Get
        Set(ByVal value As String)
            Me("cdebugger") = value
        End Set
    End Property
End Class

End Namespace

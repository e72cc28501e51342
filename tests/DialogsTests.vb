Imports System.IO
Imports System.Reflection

''' <summary>
''' Plug-ins, command line, help and update addresses, probe gains, error dialogs and the
''' registration check. The host's viewer (MONO_HELP_VIEWER for Help.ShowHelp, and "notepad",
''' which openurl falls back to when no browser opens the address) is a script that logs what it
''' is handed.
''' </summary>
Public Class DialogsTests
    Implements IDisposable

    ''' <summary>Records the messages instead of showing them (MessageBox and ErrMsg are modal).</summary>
    Friend Class quietExt
        Inherits MExtData
        ''' <summary>
        ''' Every text passed to msg or errmsg lands here in order, so a test can check that a step
        ''' showed nothing (Assert.Empty) or exactly one message (Assert.Single).
        ''' </summary>
        Public said As New List(Of String)
        Public Overrides Sub msg(ByVal str As String)
            said.Add(str)
        End Sub
        ''' <summary>
        ''' Only the explanation text is kept; the exception itself is dropped.
        ''' </summary>
        Public Overrides Function errmsg(ByVal ex As Exception, ByVal exp As String) As Boolean
            said.Add(exp)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A GUID-named directory per test instance keeps tests from sharing files; Dispose deletes it
    ''' with everything inside.
    ''' </summary>
    Private ReadOnly tmp As String = Path.Combine(Path.GetTempPath(), "dlgtest" & Guid.NewGuid.ToString("N"))
    Private ReadOnly shownLog As String
    Private ReadOnly oldExtd As ExtData
    Private ReadOnly q As New quietExt
    ''' <summary>
    ''' The library's settings object is fetched by reflection and shared by all tests, so each test
    ''' that changes a value puts it back in a Finally block.
    ''' </summary>
    Friend Shared ReadOnly settings As System.Configuration.ApplicationSettingsBase = CType(GetType(Plugins).Assembly.GetType("vplib.My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)

    Public Sub New()
        ' extd is saved before it is replaced by q, so Dispose can hand the previous one back.
        If extd Is Nothing Then vplib.Globals.init()
        oldExtd = extd
        Directory.CreateDirectory(Path.Combine(tmp, "bin"))
        shownLog = Path.Combine(tmp, "shown.log")
        Dim viewer As String = Path.Combine(tmp, "bin", "notepad")
        ' The script appends all its arguments as one line of shown.log, so each address or file
        ' handed to the viewer adds exactly one line.
        File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & shownLog & "'" & vbLf)
        ' WaitForExit makes sure the script is executable before any test can start the viewer.
        Process.Start("chmod", "+x " & viewer).WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        ' Putting tmp/bin first on PATH makes "notepad" resolve to the logging script rather than
        ' to any other program of that name.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(tmp, "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        q.appdir = tmp
        q.plugindir = Path.Combine(tmp, "plugin")
        Directory.CreateDirectory(q.plugindir)
        extd = q
    End Sub

    ''' <summary>
    ''' Restoring extd comes first, so the recursive delete of tmp runs with the original global
    ''' data back in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        extd = oldExtd
        Directory.Delete(tmp, True)
    End Sub

    ''' <summary>The lines handed to the viewer so far (it runs as its own process).</summary>
    Private Function shown(ByVal n As Integer) As String()
        ' Polls up to 101 times, 50 ms apart (about 5 s), until the log holds at least n lines,
        ' then returns whatever is there, which may be fewer lines, so a slow viewer fails the
        ' assertion instead of hanging the test.
        For i As Integer = 0 To 100
            If File.Exists(shownLog) AndAlso File.ReadAllLines(shownLog).Length >= n Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return If(File.Exists(shownLog), File.ReadAllLines(shownLog), New String() {})
    End Function

    Private Shared Function ctl(ByVal f As Form, ByVal name As String) As Control
        ' Find searches nested controls too; indexing (0) throws if no control of that name
        ' exists.
        Return f.Controls.Find(name, True)(0)
    End Function

    ''' <summary>A plug-in: any assembly under the plug-in extension (here fentanor.dll).</summary>
    Private Function plugin(ByVal fname As String) As String
        Dim p As String = Path.Combine(tmp, fname)
        ' Copying this library's own assembly gives a real assembly under any file name or
        ' extension.
        File.Copy(GetType(ExtData).Assembly.Location, p)
        Return p
    End Function

    <Fact>
    Public Sub PluginIsImportedListedShownAndRemoved()
        Dim src As String = plugin("scope.vpp")
        ' Importing copies the assembly into plugindir as its assembly name plus ".gen.dll" and
        ' opens the matching ".html" help page.
        Plugins.addNewComp(src)
        Dim name As String = GetType(ExtData).Assembly.GetName.Name & ".gen"
        Dim dll As String = Path.Combine(q.plugindir, name & ".dll")
        Dim help As String = Path.Combine(q.plugindir, name & ".html")
        Assert.True(File.Exists(dll))
        ' shown(1) waits for that single help line.
        Assert.Equal(New String() {help}, shown(1))
        Dim p As New Plugins
        Try
            p.Show()
            Dim pl As ListBox = CType(ctl(p, "pL"), ListBox)
            ' The list shows the plug-in by name without its extension.
            Assert.Equal(New Object() {name}, pl.Items.Cast(Of Object).ToArray)
            CType(ctl(p, "infoB"), Button).PerformClick()
            Assert.Equal(help, shown(2).Last)
            ' Removing moves the dll into the plplugindel subfolder instead of deleting it.
            CType(ctl(p, "delB"), Button).PerformClick()
            Assert.False(File.Exists(dll))
            Assert.True(File.Exists(Path.Combine(q.plugindir, "plplugindel", name & ".dll")))
            Assert.Equal(0, pl.Items.Count)
            Assert.Single(q.said)
        Finally
            p.Close()
        End Try
        ' A file that is not an assembly makes addNewComp throw vpex and leaves no file at the top
        ' of plugindir.
        File.WriteAllText(Path.Combine(tmp, "bad.vpp"), "no assembly")
        Assert.Throws(Of vpex)(Sub() Plugins.addNewComp(Path.Combine(tmp, "bad.vpp")))
        Assert.Empty(Directory.GetFiles(q.plugindir))
    End Sub

    <Fact>
    Public Sub CommandLineImportsPluginsAndKeepsTheFile()
        ' spinFname is shared, so its old value is put back in Finally whatever the asserts do.
        Dim oldFn As Object = settings("spinFname")
        Dim dll As String = Path.Combine(q.plugindir, GetType(ExtData).Assembly.GetName.Name & ".gen.dll")
        Try
            File.WriteAllText(Path.Combine(tmp, "bad.vph"), "no assembly")
            Dim spin As String = Path.Combine(tmp, "my.spin")
            ' The first argument is the program's path; the plug-in with an upper-case extension
            ' is still imported.
            fileio.parseCommandLine(New String() {"prog.exe", Path.Combine(tmp, "bad.vph"), plugin("SCOPE.VPH"), spin})
            Assert.True(File.Exists(dll))
            Assert.Equal(spin, settings("spinFname"))
            Assert.True(doedit)
            ' A second launch hands its arguments (without the program's path) to the running copy.
            File.Delete(dll) : settings("spinFname") = oldFn : doedit = False
            ' The starter program is loaded from its build output, found by a path relative to
            ' this test's base directory.
            Dim starter As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../starter/src/bin/Debug/net48/starter.exe"))
            Dim app As Object = Activator.CreateInstance(starter.GetType("starter.Singlecon"))
            Dim e As New ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({plugin("again.vph"), spin}), False)
            app.GetType.GetMethod("OnStartupNextInstance", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, New Object() {e})
            Assert.True(File.Exists(dll))
            Assert.Equal(spin, settings("spinFname"))
            Assert.True(doedit)
            ' Each launch's plug-in shows its help page.
            Assert.Equal(2, shown(2).Count(Function(l) l.EndsWith(".html")))
        Finally
            settings("spinFname") = oldFn
            doedit = False
        End Try
    End Sub

    <Fact>
    Public Sub HelpAndUpdateAddressesCarryTheVersion()
        ' getURL fills {0} with the page name.
        q.weburl = "http://vendor.example/propscope/{0}"
        getURL("quickstart.htm")
        Assert.Equal(String.Format(q.weburl, "quickstart.htm"), shown(1).Last)
        Plugins.downloadnew()
        Assert.Equal("http://vendor.example/voltpaper.htm", shown(2).Last)
        ' The main window's group manager item: the groups page for this version.
        Dim v As Version = GetType(propscope).Assembly.GetName.Version
        Using p As New propscope
            CType(p.MainMenuStrip.Items("HelpMenu"), ToolStripMenuItem).DropDownItems("CheckForUpdatesToolStripMenuItem").PerformClick()
        End Using
        Assert.Equal(String.Format("http://www.vendor.example/groups.php?ver={0}.{1}.{2}", v.Major, v.Minor, v.Build), shown(3).Last)
        ' No message recorded means none of the three openings reported an error.
        Assert.Empty(q.said)
    End Sub

    <Fact>
    Public Sub ProbeDialogStoresTheGains()
        Dim old() As Object = {settings("pgain1"), settings("pgain2")}
        Dim p As New manageprobes
        Try
            p.Show()
            ' The boxes are taken in Controls order: the first shows pgain1, the second pgain2.
            Dim boxes() As TextBox = p.Controls.OfType(Of TextBox).ToArray
            Assert.Equal(New String() {old(0).ToString, old(1).ToString}, boxes.Select(Function(b) b.Text).ToArray)
            boxes(0).Text = "10" : boxes(1).Text = "0.5"
            ' Cancel must leave both gains as they were; Accept then stores the texts as the
            ' doubles 10.0 and 0.5.
            CType(p.CancelButton, Button).PerformClick()
            Assert.Equal(old, New Object() {settings("pgain1"), settings("pgain2")})
            CType(p.AcceptButton, Button).PerformClick()
            Assert.Equal(New Object() {10.0, 0.5}, New Object() {settings("pgain1"), settings("pgain2")})
        Finally
            p.Close()
            ' Saving after restoring keeps the persisted settings at their old values.
            settings("pgain1") = old(0) : settings("pgain2") = old(1)
            settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub ErrorDialogButtonsGiveIgnoreRestartExit()
        ' Both error forms are held to the same button names and results: OK gives Ignore, Restart
        ' gives OK, Exit gives Abort.
        For Each make As Func(Of Form) In New Func(Of Form)() {Function() New ErrMsg, Function() New UserErrMsg}
            For Each b In {New With {.name = "OK_Button", .r = DialogResult.Ignore}, New With {.name = "RestartB", .r = DialogResult.OK}, New With {.name = "ExitB", .r = DialogResult.Abort}}
                ' A fresh form for each button, since a click may close the form.
                Dim f As Form = make()
                f.Show()
                CType(ctl(f, b.name), Button).PerformClick()
                Assert.Equal(b.r, f.DialogResult)
                f.Dispose()
            Next
        Next
    End Sub

    <Fact>
    Public Sub RegistrationRefusesEveryStoredCode()
        Dim old() As Object = {settings("codeReg"), settings("emailReg")}
        Try
            ' The list includes the empty code, short codes, an all-zero pattern and whatever code
            ' was stored before; none may count as registered.
            For Each code As String In {"", "t", "T1234", "0000-0000-0000", CStr(old(0))}
                settings("codeReg") = code
                settings("emailReg") = "user@example.com"
                Assert.False(Register.amIregistered)
                Assert.False(Register.evalOrRegistered)
                ' The about text must not show the email whenever registration fails.
                Assert.DoesNotContain("user@example.com", Register.rgstrgetAbout)
            Next
        Finally
            settings("codeReg") = old(0) : settings("emailReg") = old(1)
        End Try
    End Sub

    <Fact>
    Public Sub SavedSettingsReadBackWithTheirDefaults()
        ' Save then Reload round-trips the settings through their store before the two values are
        ' checked.
        settings.Save()
        settings.Reload()
        Assert.Equal("AUTO", settings("port"))
        Assert.Equal(1000000, settings("baud"))
    End Sub

    <Fact>
    Public Sub AboutShowsTheShippedLogo()
        ' The logo is loaded from the starter project's visual folder, found relative to the
        ' test's base directory.
        q.visdir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../starter/src/visual")
        Using a As New About
            a.Show()
            ' LogoPictureBox is not public, so it is read by reflection.
            Dim logo As PictureBox = a.GetType.GetProperty("LogoPictureBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(a)
            Assert.NotNull(logo.Image)
        End Using
    End Sub
End Class

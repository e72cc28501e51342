Imports System.IO
Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Dialogs and widgets of the library: the vision plug-in's settings page, preferences, the
''' property sheet and its dialog, the view's saved defaults and full-screen click, and the DDE
''' test payload.
''' </summary>
Public Class widgetsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own uniquely named temp folder, which serves as the app, view
    ''' and plug-in directory and is deleted in Dispose.
    ''' </summary>
    Private ReadOnly tmp As String = Path.Combine(Path.GetTempPath(), "widgettest" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Holds the global extd found at construction so that Dispose can put it back after the tests
    ''' swap in q.
    ''' </summary>
    Private ReadOnly oldExtd As ExtData
    Private ReadOnly q As New DialogsTests.quietExt

    ''' <summary>
    ''' Globals.init runs only if no extd exists yet. The current extd is then saved, and q, pointed
    ''' at the temp folder, becomes the global one for the test.
    ''' </summary>
    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
        oldExtd = extd
        Directory.CreateDirectory(tmp)
        q.appdir = tmp
        q.visdir = tmp
        q.plugindir = tmp
        extd = q
        For Each t As Type In {GetType(cBoxesV), GetType(verticalbarV)}
            ' Each widget type is registered under its own type key, read by creating one
            ' instance, so views that use cboxes and verticalbar can load.
            widgetl(CType(Activator.CreateInstance(t), wc).type) = t
        Next
    End Sub

    ''' <summary>
    ''' Restores the saved extd before removing the temp folder and everything in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        extd = oldExtd
        Directory.Delete(tmp, True)
    End Sub

    ''' <summary>
    ''' Searches all nested children and returns the first match. A missing name throws because the
    ''' result array is empty.
    ''' </summary>
    Private Shared Function ctl(ByVal f As Control, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub raise(ByVal c As Control, ByVal handler As String, ByVal e As EventArgs)
        ' Control's On* methods are protected, so they are invoked through reflection. The handler
        ' must name a Control instance method that takes exactly one argument.
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    <Fact>
    Public Sub VisionSettingsKeepCameraAndTakeColourPresets()
        Dim bg As New OpenCVBgnd(True)
        ' Without the native library the worker reports and ends.
        bg.t.Join(5000)
        ' Two groups ("Common" and "Colour") each get a control list and a cfg array. The second
        ' array has six entries, and its index 3 is checked after the swatch click.
        bg.cfgLayout = {"Common,", "Colour,hue"}
        bg.ctrll.Clear()
        bg.ctrll.Add(New List(Of ctrlList))
        bg.ctrll.Add(New List(Of ctrlList) From {New ctrlList("range", "hue", "50,0,255", "3", ""),
                                                 New ctrlList("color", "preset", "", "3 4", "")})
        bg.cfg = {New String() {}, New String() {"0", "0", "0", "0", "0", "0"}}
        bg.source = "file:7"
        ' Registered under OCVname so the OpenCV control picks up this background. The Finally
        ' block removes it again.
        extd.obj(OCVname) = bg
        Dim f As New Form
        Try
            Dim cv As New OpenCV
            f.Controls.Add(cv)
            f.Show()
            ' Lets the form finish showing before the controls are read.
            Application.DoEvents()
            ' A camera source shows its camera text whole and is kept as it was.
            Assert.Equal("7", ctl(cv, "camT").Text)
            Assert.Equal("file:7", bg.source)

            ' The red swatch sets the hue scroll bar beside it.
            Dim tabs As TabControl = ctl(cv, "Tabs")
            ' Index 1 is the "Colour" group from cfgLayout.
            tabs.SelectedIndex = 1
            Dim red As PictureBox = tabs.SelectedTab.Controls.OfType(Of PictureBox).First(Function(p) CStr(p.Tag) = "color:0")
            raise(red, "OnClick", EventArgs.Empty)
            Dim bar As HScrollBar = tabs.SelectedTab.Controls.OfType(Of HScrollBar).First
            Assert.Equal(170, bar.Value)
            Assert.Equal("170", bg.cfg(1)(3))
        Finally
            f.Dispose()
            extd.obj.Remove(OCVname)
        End Try
    End Sub

    <Fact>
    Public Sub PreferencesDefaultsListTheFoldersOnce()
        DialogsTests.settings("otherfirmware") = "fw1|fw2"
        ' The program's main window (the status bar serves another form).
        Dim oldmf As Form = mf
        ' A fresh main window stands in during the test, and the earlier one is restored in
        ' Finally.
        mf = New Form
        Try
            Using p As New PreferencesC
                p.Show()
                Dim folders As ListBox = ctl(p, "folderL")
                Assert.Equal({"fw1", "fw2"}, folders.Items.Cast(Of String).ToArray)
                CType(ctl(p, "defaultB"), Button).PerformClick()
                ' After defaultB, the list must match the setting exactly, with each folder once
                ' and no duplicates from the first fill.
                Assert.Equal(CStr(DialogsTests.settings("otherfirmware")).Split("|"c), folders.Items.Cast(Of String).ToArray)
            End Using
        Finally
            mf.Dispose()
            mf = oldmf
        End Try
    End Sub

    <Fact>
    Public Sub PropertySheetEditsTheClickedRowWhenSorted()
        Dim pr As New Properties
        pr.addnv("a", "true", "bool")
        pr.addnv("b", "x", "")
        ' Row b is not boolean, so only a and c can be toggled.
        pr.addnv("c", "true", "bool")
        Using f As New Form
            f.Controls.Add(pr)
            pr.done()
            f.Show()
            Dim dg As DataGridView = ctl(pr, "dg")
            ' A descending sort puts c in row 0. Editing row 0 must then change c in the backing
            ' table pr.l, not a, which was added first.
            dg.Sort(dg.Columns(0), ListSortDirection.Descending)
            Assert.Equal("c", dg(0, 0).Value.ToString)
            dg.CurrentCell = dg(1, 0)
            ' Starting an edit on the value cell of a boolean row flips it, as the two checks on
            ' pr.l show.
            dg.BeginEdit(False)
            Assert.Equal("false", pr.l.Select("Path = 'c'")(0)(1).ToString)
            Assert.Equal("true", pr.l.Select("Path = 'a'")(0)(1).ToString)
        End Using
    End Sub

    <Fact>
    Public Sub PropertyDialogButtonsStayInsideAShortDialog()
        ' Four entries give the dialog four rows.
        extd.cfg("pd") = New Dictionary(Of String, String) From {{"a", "1"}, {"b", "2"}, {"c", "3"}, {"d", "4"}}
        Try
            Using d As New PropDial("pd", "a,b,c,d")
                d.p.done()
                d.Show()
                Assert.True(d.ClientSize.Height < 277)
                For Each n As String In {"Button1", "cancelb"}
                    Dim b As Control = d.Controls(n)
                    ' On failure the message names the button and its Top.
                    Assert.True(b.Top >= 0 AndAlso b.Bottom <= d.ClientSize.Height, n & " at " & b.Top)
                Next
            End Using
        Finally
            extd.cfg.Remove("pd")
        End Try
    End Sub

    <Fact>
    Public Sub DdeTestPayloadCarriesItsBytes()
        Dim s As String = New aviseC().do1
        ' The checks expect values to restart at 1 after 255 and the character at index 24000 to
        ' be 0.
        Assert.Equal(24001, s.Length)
        Assert.Equal(1, AscW(s(0)))
        Assert.Equal(255, AscW(s(254)))
        Assert.Equal(1, AscW(s(255)))
        Assert.Equal(0, AscW(s(24000)))
    End Sub

    <Fact>
    Public Sub WidgetDefaultsAreSavedOnceAndReverted()
        ' Starts from an empty defaults file, so no widget type has a saved default.
        File.WriteAllText(Path.Combine(tmp, "dfstr.xml"), "<allwidgets></allwidgets>")
        Dim wb As WidgetBgnd = ScopeViewTests.load("<cboxes nam=""v"" rect=""0,0,400,300""><verticalbar nam=""b1"" rect=""0,0,10,50"" pts=""0 0,10 50""/></cboxes>")
        Dim b1 As wc = wb.widgets.gChild(0)
        extd.curctrl = b1
        Try
            ' No default saved for this type yet: nothing to revert to.
            wb.setDefault()
            Assert.Same(b1, extd.curctrl)

            wb.AddToDefault()
            ' Saving twice must still leave exactly one b1 element in the file.
            wb.AddToDefault()
            Dim dom As New xmldocument2
            dom.Loadfile(Path.Combine(tmp, "dfstr.xml"))
            Dim saved As Integer = 0
            For Each x As Xml.XmlElement In dom.GetElementsByTagName(b1.type)
                If x.GetAttribute("nam") = "b1" Then saved += 1
            Next
            Assert.Equal(1, saved)

            wb.setDefault()
            ' Once a default exists, setDefault replaces the current widget with a new instance
            ' that keeps the name b1.
            Assert.NotSame(b1, extd.curctrl)
            Assert.Equal("b1", extd.curctrl.name)
        Finally
            extd.curctrl = Nothing
            extd.ctrll.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub FullScreenEmptyClickIsDone()
        Dim oldmf As Form = mf
        ' A main window is created only if none exists. The old value, possibly Nothing, is put
        ' back afterwards.
        If mf Is Nothing Then mf = New Form
        Dim wb As WidgetBgnd = ScopeViewTests.load("<cboxes nam=""v"" rect=""0,0,400,300""></cboxes>")
        Dim done As Integer = 0
        AddHandler wb.Done, Sub() done += 1
        Using fs As New FullScreen
            Try
                wb.Parent = fs
                fs.Show()
                ' With no hovered widget, the click at (5,5) lands on empty space and must raise
                ' Done exactly once.
                extd.hovctrl = Nothing
                raise(wb, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                Assert.Equal(1, done)
            Finally
                mf = oldmf
            End Try
        End Using
    End Sub
End Class

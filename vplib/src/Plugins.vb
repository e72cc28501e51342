' Manages plug-in assemblies kept in the plug-in folder as files ending in "gen.dll". addNewComp
' copies an assembly in under its assembly name with that suffix. listPlugins and addmenu build
' entries from the same file pattern by cutting off ".dll". The info, menu and delete actions add
' ".html" or ".dll" back to an entry to reach its help page or its file. Adding and removing both
' end with restartclean.
Imports System.Windows.Forms
Imports System.IO
Imports fentanor
Public Class Plugins
    ''' <summary>
    ''' Removes a plug-in by first copying it to the plplugindel folder and then deleting it. If the
    ''' copy fails, the method only calls restartclean and returns, so the file stays. If the delete
    ''' fails, the error is reported, but restartclean and the list refresh still run, so the list
    ''' shows what remains on disk.
    ''' </summary>
    Private Sub removePlugin(ByVal pluginFile As String)
        Try
            ' A copy is kept in the sub folder the message names; if it cannot be made, nothing is removed.
            Dim deldir As String = pcmb(extd.plugindir, "plplugindel")
            Directory.CreateDirectory(deldir)
            File.Copy(pluginFile, pcmb(deldir, Path.GetFileName(pluginFile)), True)
        Catch ex As Exception
            restartclean()
            Return
        End Try
        extd.msg("Plugin Removed, moved to plplugindel sub dir")

        Try
            File.Delete(pluginFile)
        Catch ex As Exception
            extd.errmsg(ex, "Delete Plugin Failure")
        End Try
        restartclean()
        listPlugins()
    End Sub
    ''' <summary>
    ''' Imports a plug-in from any path. The stored name comes from the assembly metadata, not from
    ''' file_name, so a renamed file still lands under its assembly name. A file that is not an
    ''' assembly raises vpex with the load error as the inner exception.
    ''' </summary>
    Public Shared Sub addNewComp(ByVal file_name As String)

        Dim genf As String
        Dim ld As New List(Of String)
        Dim pluginfn As String

        pluginfn = String.Empty

        Try
            ' The plug-in is an assembly under another extension; its assembly name gives the file name.
            pluginfn = Reflection.AssemblyName.GetAssemblyName(file_name).Name & ".dll"
        Catch ex As Exception

            Throw New vpex("Plugin file failed to import", ex)
        End Try
        If pluginfn = String.Empty Then
            Throw New vpex("Plugin file failed to import", Nothing)
        End If
        pluginfn = pcmb(extd.plugindir, pluginfn)
        ' This drops the last three characters. For example, "x.dll" gives "x.", so the copy
        ' becomes "x.gen.dll" and the help file "x.gen.html", as the dialog lists and shows it.
        genf = pluginfn.Substring(0, Len(pluginfn) - 3)


        Try
            File.Copy(file_name, genf & "gen.dll", True)
            IO.File.SetAttributes(genf & "gen.dll", IO.FileAttributes.Normal)
        Catch ex As Exception

        End Try
        Help.ShowHelp(mf, genf & "gen.html")


        restartclean()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub infoB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles infoB.Click
        If (pL.SelectedItem Is Nothing) Then
            Return
        End If

        Dim pfn As String = pL.SelectedItem.ToString()
        Help.ShowHelp(Me, pcmb(extd.plugindir, pfn & ".html"))

    End Sub

    Public Shared Sub downloadnew()
        getURL("http://vendor.example/voltpaper.htm")
    End Sub

    Private Sub addB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addB.Click
        downloadnew()
    End Sub

    Private Sub delB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delB.Click
        If (pL.SelectedItem Is Nothing) Then
            Return
        End If
        ' List entries look like "x.gen", so adding ".dll" rebuilds the file name that listPlugins
        ' stripped.
        removePlugin(pcmb(extd.plugindir, pL.SelectedItem.ToString() & ".dll"))
    End Sub

    Private Sub Plugins_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        listPlugins()
    End Sub

    Private Sub listPlugins()
        Dim pfn As String
        Dim di As New DirectoryInfo(extd.plugindir)
        Dim rgFiles() As FileInfo
        Try
            ' If the folder cannot be read, the list is left as it was, because Clear comes only
            ' after this step.
            rgFiles = di.GetFiles("*gen.dll")
        Catch ex As Exception
            Return
        End Try

        pL.Items.Clear()

        For Each fi As FileInfo In rgFiles
            Try
                pfn = fi.Name
                ' Cutting four characters removes ".dll", so "x.gen.dll" becomes "x.gen", which
                ' infoB_Click turns into "x.gen.html".
                pfn = pfn.Substring(0, Len(pfn) - 4)
                pL.Items.Add(pfn)
            Catch ex As Exception
                errTrace(ex)
            End Try
        Next
        If pL.Items.Count > 0 Then
            pL.SelectedIndex = 0
        End If
    End Sub

    Public Shared Sub addmenu()
        Dim pfn As String
        Dim rgFiles() As FileInfo
        Try
            Dim di As New DirectoryInfo(extd.plugindir)
            rgFiles = di.GetFiles("*gen.dll")
        Catch
            Return
        End Try
        Dim menuItems As ToolStripItemCollection

        If mf Is mfvp Then
            menuItems = mfvp.pluginMenu.DropDownItems
        Else
            menuItems = mpscope.pluginMenu.DropDownItems
        End If

        ' This counts down so that RemoveAt does not shift the items still to be removed. The
        ' first three items, indices 0 to 2, are kept, and everything after them is rebuilt from
        ' the folder.
        For i As Integer = menuItems.Count - 1 To 3 Step -1
            menuItems.RemoveAt(i)
        Next

        For Each fi As FileInfo In rgFiles

            Try
                pfn = fi.Name
                pfn = pfn.Substring(0, Len(pfn) - 4)
                ' Every entry shares showinfo as its click handler, which finds the help page from
                ' the clicked item's ToString, the name given here.
                menuItems.Add(pfn, Nothing, AddressOf showinfo)
            Catch ex As Exception
                errTrace(ex)
            End Try

        Next
    End Sub

    Public Shared Sub showinfo(ByVal sender As Object, ByVal e As EventArgs)
        Dim pfn As String = sender.ToString()
        Help.ShowHelp(mf, pcmb(extd.plugindir, pfn & ".html"))
    End Sub
End Class

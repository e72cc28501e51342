' Welcome tab that lets the user pick a firmware folder and a firmware file, then load, debug or
' view it, and also opens help links and the preferences dialog. fillFolders fills the folder
' combo from extd's folder list, and folderChanged rescans the chosen folder with extd.findApplets
' before initfirmcont rebuilds the firmware list view. Choosing an item writes its file name to
' extd.selfile, which the load and debug buttons then act on. The doinit flag is shared by the
' constructor, enterTab, fillFolders, resized and folderChanged, so a combo refill or resize does
' not set off a rescan partway through.
Imports fentanor

Public Class WelViewPort


	Sub New(ByVal s As Size, ByVal mode As Integer)


		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' The image is loaded once here and is drawn by PaintScreen on every repaint.
		backgrimg = Image.FromFile(Globals.pcmb(extd.visdir, "welcome.png"))
		Me.Size = s
		fillFolders()
		doinit = True
	End Sub

	
	''' <summary>
	''' On each entry to the tab, initfirmcont builds the list from the current data, and then
	''' folderChanged rescans the selected folder and builds it again.
	''' </summary>
	Public Overrides Sub enterTab()
		Me.ParentForm.AcceptButton = loadb
		doinit = True
		fillFolders()
		initfirmcont()
		folderChanged(Nothing, Nothing)

		firmwareChoose.Focus()
	End Sub


	Public Overrides Sub closeTab()
		' Saves the folder combo position, not the firmware selection.
		My.Settings.firmwaren = folderL.SelectedIndex
		My.Settings.Save()
	End Sub

	Private backgrimg As Image
	Dim descmax As Integer
	''' <summary>
	''' Setting a selection raises this event with nothing selected, so the empty case is skipped
	''' and extd.selfile keeps its value.
	''' </summary>
	Private Sub firmwareSelected(ByVal a As Object, ByVal b As EventArgs) Handles firmwareChoose.SelectedIndexChanged
		If firmwareChoose.SelectedIndices.Count = 0 Then
			Return

		End If
		extd.selfile = CStr(firmwareChoose.SelectedItems(0).Tag)
	End Sub


	''' <summary>
	''' The busy flag keeps a double-click and the Load button from starting a load while one is
	''' already running.
	''' </summary>
	Private Sub loadClick(ByVal a As Object, ByVal b As EventArgs) Handles loadb.Click, firmwareChoose.DoubleClick
		If busy Then Return
		busy = True
		Globals.mfvp.LoadRam_Click(Nothing, Nothing)
		busy = False

	End Sub

	Private busy As Boolean
	Private Sub debugClick(ByVal a As Object, ByVal b As EventArgs) Handles dbgB.Click

		' Does nothing unless initfirmcont left a selected file that exists on disk.
		If extd.selfile = String.Empty Or busy Then
			Return
		End If
		busy = True
		CType(extd.obj("com8"), ExtData.doer).dothis(16, Nothing)
		busy = False
	End Sub

	Private Sub doview(ByVal a As Object, ByVal b As EventArgs) Handles viewB.Click

		Globals.gtabs.SelectedIndex = 1
	End Sub

	Dim lastshort As Integer
	Dim doinit As Boolean

	''' <summary>
	''' Clear also removes the columns, so both columns are added again before the items.
	''' </summary>
	Private Sub initfirmcont()

		Dim i As Integer
		Dim cnt As Integer
		Dim pos As Integer
		Dim li As ListViewItem
		Dim list As ListView
		list = Me.firmwareChoose

		list.SuspendLayout()
		list.BeginUpdate()
		Try
			list.Clear()
			namemax = 0
			descmax = 0
			list.Columns.Add(StringTable.GetString(1354180448))
			list.Columns.Add(StringTable.GetString(1354180475))
			Me.firmwareChoose.SmallImageList = New ImageList
			cnt = 0
			' Each firmware entry adds exactly one list item, so pos, and therefore cnt, also
			' indexes extd.firmwareL.
			For Each fw As ExtData.firmwareData In extd.firmwareL
				li = New ListViewItem(fw.names)
				li.SubItems.Add(fw.descs)
				li.Tag = fw.fname
				

				' The image counter i goes up only for entries that have a picture, so every
				' ImageIndex matches a position in the fresh ImageList.
				If (Not fw.picI Is Nothing) Then

					Me.firmwareChoose.SmallImageList.Images.Add(fw.picI)
					li.ImageIndex = i
					i += 1
				End If
				list.Items.Add(li)
				' If no entry matches the previous selection, cnt stays 0 and the first item is
				' selected.
				If fw.fname = extd.selfile Then
					cnt = pos
				End If
				Dim ls As Integer = CInt(Globals.globalgfx.MeasureString(fw.names, list.Font).Width)
				If ls > namemax Then namemax = ls
				ls = CInt(Globals.globalgfx.MeasureString(fw.descs, list.Font).Width)
				If ls > descmax Then descmax = ls
				pos += 1
			Next


			' The 80 pixels make room for the icon and padding. For example, a widest name of 150
			' gives a column of 230, and anything of 320 or more gives the cap of 400.
			namemax = Math.Min(400, namemax + 80)
			descmax = Math.Min(1000, descmax + 80)

			list.Columns(0).Width = namemax
			' The description column takes the remaining width, minus 30 pixels for the scrollbar
			' and border.
			list.Columns(1).Width = list.Width - list.Columns(0).Width - 30
			list.SelectedIndices.Clear()
			If list.Items.Count > 0 Then
				extd.selfile = extd.firmwareL(cnt).fname
				list.Items(cnt).EnsureVisible()
				list.Items(cnt).Selected = True
				list.Items(cnt).Focused = True
			End If
			' A missing file clears the selection, so debugClick and cprop then do nothing.
			If Not System.IO.File.Exists(extd.selfile) Then
				extd.selfile = String.Empty
			End If

		Finally
			list.EndUpdate()
			list.ResumeLayout()
		End Try
		list = Nothing

	End Sub
	Dim namemax As Integer
	Private Sub linkclick(ByVal a As Object, ByVal b As LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked, LinkLabel2.LinkClicked, LinkLabel3.LinkClicked, LinkLabel6.LinkClicked, LinkLabel5.LinkClicked, LinkLabel1.LinkClicked, LinkLabel7.LinkClicked, LinkLabel8.LinkClicked, LinkLabel9.LinkClicked
		Dim l As LinkLabel
		l = DirectCast(a, LinkLabel)
		Dim s As String = l.Text
		Dim url As String = "."
		Try
			' The label text is lower-cased and used as the key. Preferences opens a modal dialog,
			' and Globals.restartclean runs after it closes.
			If s.ToLower = "preferences" Then
				Globals.firstView()
				Dim prefs As New PreferencesC
				prefs.ShowDialog()
				Globals.restartclean()
				Return
			End If
			' Label text that matches no case leaves url as ".".
			Select Case s.ToLower
				Case "spin tutorial"
					url = Globals.pcmb(extd.appdir, "VPE_QSG.pdf")
				Case "license"
					url = String.Format(extd.weburl, "license.htm")
				Case "revision history"
					url = Globals.pcmb(extd.appdir, "VPEDOC.htm")
				Case "propeller blog"
					url = String.Format(extd.weburl, "propeller blog")
				Case "propeller board"
					url = String.Format(extd.weburl, "propellerboard.htm")
				Case "propeller documentation"
					url = "reference.html"
				Case "propeller forums"
					url = "http://forums.parallax.com"
				Case "propeller chip"
					url = String.Format(extd.weburl, "quickstart.htm")
			End Select

			Process.Start(url)
			Exit Sub
		Catch ex As Exception
			extd.msg("Browser cannot be launched to " & s & " " & url & StringTable.GetString(1354180062))
		End Try
	End Sub


	Private Sub PaintScreen(ByVal a As Object, ByVal b As PaintEventArgs) Handles Me.Paint
		' Anchors the image to the top-right corner, so it follows the right edge as the control
		' is resized.
		b.Graphics.DrawImage(backgrimg, Me.Width - backgrimg.Width, 0, _
		  backgrimg.Width, backgrimg.Height)
	End Sub


	Private Sub resized(ByVal a As Object, ByVal b As EventArgs) Handles Me.Resize
		If doinit Then updatefirm()
	End Sub


	Private Sub updatefirm()
		Dim list As ListView
		list = Me.firmwareChoose
		' The column count check skips the resize before initfirmcont has added any columns.
		If list.Columns.Count > 0 Then list.Columns(1).Width = _
		  list.Width - list.Columns(0).Width - 30
		list = Nothing
		' The combo paths are shortened again so they fit the new width.
		fillFolders()


	End Sub

	Private Sub fillFolders()
		Dim combo As ComboBox
		Dim changed As Boolean
		combo = Me.folderL
		Using bm As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bm)
			' This estimates how many characters fit the combo. For example, a width of 240 with
			' an "A" 12 pixels wide gives 240*8/12 = 160, and the result is never below 10.
			lastshort = Math.Max(10, CInt(combo.Width * 8 / _
			  g.MeasureString("A", combo.Font).Width))
		End Using

		Dim linesData As New List(Of String)
		Dim strLine As String
		Dim folderIdx As Integer
		' newfirmdir returns the index of the current folder in extd.firmdirlong, which is then
		' used as the combo selection.
		folderIdx = extd.newfirmdir(extd.firmdir)


		For Each folder As String In extd.firmdirlong
			strLine = extd.makeFileShort(folder, lastshort)
			linesData.Add(strLine)

		Next

		changed = False
		' The combo is rebuilt only when its text differs, so an unchanged list keeps its items as
		' they are.
		If combo.Items.Count <> linesData.Count Then
			changed = True
		Else
			For tind As Integer = 0 To linesData.Count - 1
				If combo.Items(tind).ToString <> linesData(tind) Then
					changed = True
				End If
			Next
		End If
		' doinit stays False while the combo is refilled, so folderChanged and the Resize handler return
		' early instead of rescanning the folder and rebuilding the list in the middle of this
		' update.
		doinit = False
		Try
			If changed Then
				combo.SuspendLayout()
				combo.Items.Clear()
				combo.Items.AddRange(linesData.ToArray)

				combo.ResumeLayout()
			End If

			' The Catch swallows any exception from setting the index, such as folderIdx lying outside
			' the item range.
			combo.SelectedIndex = folderIdx

		Catch

		End Try
		doinit = True

		combo = Nothing
	End Sub



	Private Sub addFirms(ByVal a As Object, ByVal b As EventArgs) Handles Button1.Click
		Dim dlg As New FolderBrowserDialog
		Dim path As String
		With dlg
			.RootFolder = Environment.SpecialFolder.Desktop
			.SelectedPath = extd.appdir
			.Description = "Select directory with Firmware"
			If .ShowDialog <> Windows.Forms.DialogResult.OK Then
				Return
			End If
			path = .SelectedPath
			' The trailing separator is removed so the same folder is not stored once with it and
			' once without it.
			If path(Len(path) - 1) = "\" Then
				path = path.Substring(0, Len(path) - 1)
			End If
			extd.newfirmdir(path)
			fillFolders()
			folderChanged(Nothing, Nothing)
		End With

	End Sub

	Private Sub folderChanged(ByVal a As Object, ByVal b As EventArgs) Handles folderL.SelectedIndexChanged
		If Not doinit Then
			Return
		End If
		' The combo items come from extd.firmdirlong in the same order, so the selected index maps
		' straight to the full path.
		extd.firmdir = extd.firmdirlong(Me.folderL.SelectedIndex)
		extd.findApplets()
		initfirmcont()
	End Sub

	Private Sub showNotes(ByVal a As Object, ByVal b As EventArgs) Handles LinkLabel10.LinkClicked
		Dim notes As New rtfview
		' The viewer is shown without blocking, so several notes windows can be open at once.
		notes.loadrtf(Globals.pcmb(extd.visdir, "notes.txt"))
		notes.Show()
		notes.Focus()
	End Sub

	Private Sub cprop(ByVal a As Object, ByVal b As EventArgs)
		If extd.selfile = String.Empty Then
			Return
		End If
		Dim holds As String = String.Empty
		Dim ce As ExtData.CompileErr

		ce = (extd.getSpinDocs(extd.selfile, holds))
		' Any non-empty error string compares greater than String.Empty, so every compile error is
		' reported here.
		If ce.Error > String.Empty Then
			extd.msg(String.Format("Error compiling {0}{1}{2}" & vbLf, ce.ScrFile, vbLf, ce.Error))
			Return

		End If

	End Sub

	Private Sub LinkLabel10_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel10.LinkClicked

	End Sub
End Class

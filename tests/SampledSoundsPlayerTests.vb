' Drives the form as Main joins it: real buttons, the Edit box, and keys through OnKeyDown.
Public Class SampledSoundsPlayerTests
	Implements IDisposable

	''' <summary>
	''' Each test gets its own form and its own folder under the temp path, because xUnit builds a
	''' new instance of the class for every test; Dispose deletes the folder recursively along with
	''' every kit and map written into it.
	''' </summary>
	Private ReadOnly Player As New SampledSoundsPlayer()
	Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

	Public Sub New()
		' Showing the form and pumping messages creates its handle and layout, so controls,
		' ActiveControl and the grid's column widths are real before the first assertion.
		Player.Show()
		Application.DoEvents()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Player.Close()
		Directory.Delete(Folder, True)
	End Sub

	' A kit folder whose Sounds folder holds the given files.
	Private Function MakeKit(ByVal kit As String, ByVal files As String()) As String
		' CreateDirectory also makes any missing parents, giving Folder\kit\Sounds. Empty files
		' are enough, because the media player checks only File.Exists before it starts playing.
		Directory.CreateDirectory(Path.Combine(Folder, kit, "Sounds"))
		For Each file In files
			System.IO.File.WriteAllText(Path.Combine(Folder, kit, "Sounds", file), "")
		Next
		Return Path.Combine(Folder, kit)
	End Function

	' Loads a map, written with its schema, from a new kit.
	Private Sub Load(ByVal kit As String, ByVal files As String(), ByVal ParamArray rows As String()())
		Dim map As New DataSet()
		Dim table = map.Tables.Add("SoundsList")
		' All three columns are strings, and each row array fills them in this order: name, file,
		' key.
		For Each column In {"Sound Name", "Sound Filename", "Key"}
			table.Columns.Add(column)
		Next
		For Each row In rows
			table.Rows.Add(row)
		Next
		' The map sits beside its Sounds folder, for example Folder\drums\drums.xml, and the
		' form's title comes from this file name.
		Dim file = Path.Combine(MakeKit(kit, files), kit & ".xml")
		map.WriteXml(file, XmlWriteMode.WriteSchema)
		Choose("btnLoad", file)
	End Sub

	' Under Mono the file dialog is a form of its own: a timer types the name into it and accepts it,
	' then accepts any message that follows. It opens in the file's folder, as Mono's choice, the last
	' folder used, may be gone.
	Private Sub Choose(ByVal button As String, ByVal file As String)
		For Each dialog In {"dlgOpen", "dlgSave"}
			' Both dialogs are set because Choose serves both Load and Save. The properties are
			' non-public, so reflection reaches them.
			CType(GetType(SampledSoundsPlayer).GetProperty(dialog, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Player), FileDialog).InitialDirectory = Path.GetDirectoryName(file)
		Next
		Using timer As New Timer With {.Interval = 100}
			' Each tick runs on the UI thread inside the dialog's modal loop. It finds the last
			' visible form other than the player, types the full path into its editable combo box
			' and clicks its AcceptButton. Since the timer keeps ticking, a message box shown
			' after the dialog is accepted the same way.
			AddHandler timer.Tick, Sub()
				Dim shown = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f IsNot Player AndAlso f.Visible)
				If shown Is Nothing Then Return
				Dim name = shown.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
				If name IsNot Nothing Then name.Text = file
				CType(shown.AcceptButton, Button).PerformClick()
			End Sub
			timer.Start()
			' PerformClick returns only after the dialog and any following message have closed, so
			' the timer is disposed only after that.
			Find(Of Button)(button).PerformClick()
		End Using
		' Pumping messages runs callbacks posted through the SynchronizationContext, such as the
		' players' PlayStateChange events, before the test reads any statuses.
		Application.DoEvents()
	End Sub

	Private Sub Press(ByVal key As Keys)
		' OnKeyDown is protected, so it is found with NonPublic. Invoke dispatches virtually, so
		' the form's override runs. Modifiers travel in KeyData, as in Keys.A Or Keys.Shift.
		GetType(Form).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Player, {New KeyEventArgs(key)})
		Application.DoEvents()
	End Sub

	Private Sub Edit(ByVal checked As Boolean)
		' Setting Checked raises CheckedChanged, which switches Edit on or off in the form.
		Find(Of CheckBox)("chkEdit").Checked = checked
		Application.DoEvents()
	End Sub

	Private Function Find(Of T As Control)(ByVal name As String) As T
		Return CType(Player.Controls(name), T)
	End Function

	Private Function Columns() As IEnumerable(Of DataGridColumnStyle)
		Return Find(Of DataGrid)("dgSounds").TableStyles(0).GridColumnStyles.Cast(Of DataGridColumnStyle)()
	End Function

	Private Function Rows() As DataRowView()
		' A DataView lists current rows by default, so a row marked deleted no longer appears
		' here.
		Return CType(Find(Of DataGrid)("dgSounds").DataSource, DataView).Cast(Of DataRowView)().ToArray()
	End Function

	Private Function Statuses() As String()
		' A DBNull status gives "", so a row without a sound reads as blank.
		Return Rows().Select(Function(r) r("Status").ToString()).ToArray()
	End Function

	Private Function Sounds() As String()
		' The cast needs a RunningSound in every row, so this holds only outside Edit.
		Return Rows().Select(Function(r) CType(r("Status"), RunningSound).SoundFilename).ToArray()
	End Function

	<Fact> Public Sub StartsWithOnlyLoadEnabled()
		Assert.Equal("Sampled Sounds Player", Player.Text)
		Assert.True(Find(Of Button)("btnLoad").Enabled)
		Assert.False(Find(Of CheckBox)("chkEdit").Enabled)
		Assert.False(Find(Of Button)("btnSave").Enabled)
		Assert.Same(Find(Of Button)("btnLoad"), Player.ActiveControl)
	End Sub

	<Fact> Public Sub LoadGivesEachRowAPlayerOnItsSoundAndAMissingOneStaysSilent()
		Dim notAMap = Path.Combine(Folder, "notamap.xml")
		' The file has no SoundsList table, so Edit stays disabled and pressing A must do nothing.
		System.IO.File.WriteAllText(notAMap, "<NewDataSet />")
		Choose("btnLoad", notAMap)
		Assert.False(Find(Of CheckBox)("chkEdit").Enabled)
		Press(Keys.A)
		Load("drums", {"kick.wav"}, {"Kick", "kick.wav", "A"}, {"Snare", "snare.wav", "S"})
		Assert.Equal("drums.xml - Sampled Sounds Player", Player.Text)
		Assert.True(Find(Of CheckBox)("chkEdit").Enabled)
		Assert.Equal({"Sound Name", "Sound Filename", "Key", "Status"}, Columns().Select(Function(c) c.HeaderText))
		Assert.Equal({"kick.wav", "snare.wav"}, Sounds())
		' snare.wav is missing, so S stays silent while A plays.
		Press(Keys.S)
		Press(Keys.A)
		Assert.Equal({"► ", ""}, Statuses())
	End Sub

	<Fact> Public Sub KeysPlayPauseLoopAndStop()
		Load("drums", {"kick.wav"}, {"Kick", "kick.wav", "A"})
		Press(Keys.A)
		Assert.Equal("► ", Statuses()(0))
		Press(Keys.A)
		Assert.Equal("# ", Statuses()(0))
		Press(Keys.A)
		' The third A resumes play, Shift+A adds the loop mark, and Control+A stops the sound but
		' keeps the loop.
		Press(Keys.A Or Keys.Shift)
		Assert.Equal("► ∞", Statuses()(0))
		Press(Keys.A Or Keys.Control)
		Assert.Equal("∞", Statuses()(0))
	End Sub

	<Fact> Public Sub EditUnloadsPlayersAndLeavingItRebuildsThemFromTheRows()
		Load("drums", {"kick.wav", "snare.wav"}, {"Kick", "kick.wav", "A"})
		Edit(True)
		Assert.False(Find(Of Button)("btnLoad").Enabled)
		Assert.True(Find(Of Button)("btnSave").Enabled)
		Assert.False(Find(Of DataGrid)("dgSounds").ReadOnly)
		Assert.True(IsDBNull(Rows()(0)("Status")))
		Rows()(0)("Sound Filename") = "snare.wav"
		' A null file name still gets a RunningSound when Edit ends, with an empty SoundFilename,
		' so H stays silent.
		CType(Find(Of DataGrid)("dgSounds").DataSource, DataView).Table.Rows.Add("Hat", Nothing, "H")
		Edit(False)
		Assert.True(Find(Of DataGrid)("dgSounds").ReadOnly)
		Assert.Equal({"snare.wav", ""}, Sounds())
		Press(Keys.H)
		Press(Keys.A)
		Assert.Equal({"► ", ""}, Statuses())
	End Sub

	<Fact> Public Sub SaveWritesTheMapAndPlaysFromItsFolder()
		' The drums kit has no sounds, but the map is saved into the live kit, which has kick.wav.
		' A plays only because sounds are resolved from the saved map's folder.
		Load("drums", {}, {"Kick", "kick.wav", "A"})
		Dim file = Path.Combine(MakeKit("live", {"kick.wav"}), "saved.xml")
		Edit(True)
		Choose("btnSave", file)
		Assert.Equal("saved.xml - Sampled Sounds Player", Player.Text)
		Assert.False(Find(Of CheckBox)("chkEdit").Checked)
		Dim saved As New DataSet()
		saved.ReadXml(file, XmlReadMode.ReadSchema)
		Dim table = saved.Tables("SoundsList")
		Assert.Equal({"Sound Name", "Sound Filename", "Key"}, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
		Assert.Equal({"Kick", "kick.wav", "A"}, table.Rows(0).ItemArray)
		Press(Keys.A)
		Assert.Equal("► ", Statuses()(0))
	End Sub

	<Fact> Public Sub LoadingAnotherMapClosesTheOldPlayers()
		Load("drums", {"kick.wav"}, {"Kick", "kick.wav", "A"})
		Press(Keys.A)
		Dim old = CType(Rows()(0)("Status"), RunningSound)
		Dim broken = Path.Combine(Folder, "broken.xml")
		System.IO.File.WriteAllText(broken, "<NewDataSet>")
		' A map that fails to parse leaves the old title, rows and playing sound untouched, and
		' the timer accepts the error message.
		Choose("btnLoad", broken)
		Assert.Equal("drums.xml - Sampled Sounds Player", Player.Text)
		Assert.Equal("► ", Statuses()(0))
		Load("bells", {"bell.wav"}, {"Bell", "bell.wav", "B"})
		Assert.Equal(WMPPlayState.wmppsUndefined, old.Player.playState)
		Assert.Equal("bells.xml - Sampled Sounds Player", Player.Text)
		Assert.Equal({"bell.wav"}, Sounds())
	End Sub

	<Fact> Public Sub ResizingSizesTheColumnsToTheGrid()
		Load("drums", {}, {"Kick", "kick.wav", "A"})
		Dim before = Columns().Select(Function(c) c.Width).ToArray()
		Player.Width += 100
		Application.DoEvents()
		' The 100 extra pixels are split evenly, 50 each, between the two name columns. Key and
		' Status stay at fixed widths of 26 and 39.
		Assert.Equal({before(0) + 50, before(1) + 50, 26, 39}, Columns().Select(Function(c) c.Width))
	End Sub

	<Fact> Public Sub KeysPlayTheFirstRowHoldingTheirCharacter()
		Load("drums", {"a.wav", "b.wav", "q.wav"}, {"One", "a.wav", "A"}, {"Two", "b.wav", "A"}, {"Quote", "q.wav", "'"})
		Press(Keys.Z)
		Assert.Equal({"", "", ""}, Statuses())
		Press(Keys.A)
		' Keys.Right has the value 39, which is the character code of the apostrophe, so it plays
		' the Quote row. A plays only the first of the two rows keyed A.
		Press(Keys.Right)
		Assert.Equal({"► ", "", "► "}, Statuses())
	End Sub

	<Fact> Public Sub ShiftClearingLoopStopsOnlyAPausedSound()
		Load("drums", {"a.wav", "b.wav"}, {"One", "a.wav", "A"}, {"Two", "b.wav", "B"})
		For Each key In {Keys.A, Keys.B}
			Press(key)
			Press(key Or Keys.Shift)
		Next
		Press(Keys.B)
		' Clearing the loop leaves the playing sound A playing, but it stops the paused sound B,
		' so B's status turns blank.
		Press(Keys.A Or Keys.Shift)
		Press(Keys.B Or Keys.Shift)
		Assert.Equal({"► ", ""}, Statuses())
	End Sub

	<Fact> Public Sub EditIgnoresKeysAndSkipsADeletedRow()
		' No sound plays, so no player's state change commits the deletion before Edit is entered again.
		Load("drums", {}, {"One", "a.wav", "A"}, {"Two", "b.wav", "B"})
		Edit(True)
		' A key handled here would fail on the unloaded player.
		Press(Keys.A)
		' Delete only marks the row deleted, so leaving Edit builds a player only for the
		' remaining row.
		Rows()(0).Delete()
		Edit(False)
		Assert.Equal({"b.wav"}, Sounds())
		Edit(True)
		Assert.True(IsDBNull(Rows()(0)("Status")))
	End Sub

End Class

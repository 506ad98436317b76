Option Explicit On
Option Strict On

Imports WMPLib

Public Class SampledSoundsPlayer

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		' Mono's DataGrid throws when it loses the focus before it has a data source.
		btnLoad.Select()
	End Sub

	' Shared main
	<System.STAThread()> Public Shared Sub Main()
		Application.Run(New SampledSoundsPlayer())
	End Sub

	Dim dsSounds As DataSet
	Dim dtSounds As DataTable
	Private SoundsMapFullFilename As String
	Private SoundsMapFilename As String
	Private SoundsMapPath As String

	' --------------------------------------------------------------------------------
	'	Load a SoundMap file
	'
	' --------------------------------------------------------------------------------
	Private Sub btnLoad_Click( _
	 ByVal sender As System.Object, _
	 ByVal e As System.EventArgs _
	 ) Handles btnLoad.Click
		dlgOpen.Title = "Open a SoundsMap file..."
		dlgOpen.Filter = "SoundsMap files (*.xml)|*.xml|All files (*.*)|*.*"

		If dlgOpen.ShowDialog() = DialogResult.OK Then
			' The chosen map is read before anything changes, so a file that can't be read or holds
			' no SoundsList table is refused and the current map, its players and keys stay as they were.
			Dim dsChosen As New DataSet
			Try
				dsChosen.ReadXml(dlgOpen.FileName, XmlReadMode.ReadSchema)
				If dsChosen.Tables("SoundsList") Is Nothing Then Throw New DataException("No SoundsList table was found.")
			Catch ex As Exception
				MessageBox.Show(ex.Message, dlgOpen.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End Try
			SoundsMapFullFilename = dlgOpen.FileName
			SoundsMapFilename = SoundsMapFullFilename.Substring(SoundsMapFullFilename.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)
			SoundsMapPath = SoundsMapFullFilename.Substring(0, SoundsMapFullFilename.LastIndexOf(System.IO.Path.DirectorySeparatorChar))

			' Only the first load finds dsSounds empty, so the resize and key handlers are
			' attached once. Later loads must release the old players first.
			If dsSounds Is Nothing Then
				AddHandler dgSounds.Resize, AddressOf dgSounds_Resize
				AddHandler KeyDown, AddressOf SampledSoundsPlayer_KeyDown

				chkEdit.Enabled = True
			Else
				' This must run before LoadSoundsMap replaces dtSounds, because it walks the
				' rows of the current table.
				StopAndUnloadPlayers()
			End If

			LoadSoundsMap(SoundsMapFullFilename)
			LoadPlayers()

			GC.Collect()

			Me.Text = SoundsMapFilename & " - Sampled Sounds Player"
			dgSounds_Resize(Nothing, Nothing)
		End If
	End Sub

	' --------------------------------------------------------------------------------
	'	Load SoundsMap info from xml
	'
	' --------------------------------------------------------------------------------
	Private Sub LoadSoundsMap(ByVal SoundsMapFullFilename As String)
		dsSounds = New DataSet
		' The file must carry its own schema with a SoundsList table holding Key and "Sound
		' Filename" columns. CreateGridStyle sizes columns by position, so their order
		' matters.
		dsSounds.ReadXml(SoundsMapFullFilename, XmlReadMode.ReadSchema)

		dtSounds = dsSounds.Tables("SoundsList")
		Dim RunningSoundsColumn As DataColumn = New DataColumn("Status", System.Type.GetType("SampledSoundsPlayer.RunningSound"))
		RunningSoundsColumn.DefaultValue = Nothing
		dtSounds.Columns.Add(RunningSoundsColumn)

		dgSounds.DataSource = dtSounds.DefaultView
		' Mono's DataGrid doesn't repaint when the table is committed, which the Status text relies on.
		AddHandler dtSounds.DefaultView.ListChanged, Sub(sender, e) dgSounds.Invalidate()
	End Sub

	' --------------------------------------------------------------------------------
	'	Setup DataGrid styles
	'
	' --------------------------------------------------------------------------------
	Private Sub dgSounds_Resize( _
	 ByVal sender As Object, _
	 ByVal e As System.EventArgs _
	 )

		' This assumes exactly one style is present. The designer adds one and each call swaps
		' it, so an empty collection would throw here.
		dgSounds.TableStyles.RemoveAt(0)
		dgSounds.TableStyles.Add(CreateGridStyle())
	End Sub

	' --------------------------------------------------------------------------------
	'	Setup DataGrid header names and column width
	'
	'	Dynamically obtains column names.
	' --------------------------------------------------------------------------------
	Private Function CreateGridStyle() As DataGridTableStyle
		Dim gridStyle As DataGridTableStyle
		Dim dc As DataColumn
		Dim i As Integer
		Dim TextBoxColumn As DataGridTextBoxColumn

		gridStyle = New DataGridTableStyle()
		gridStyle.HeaderFont = New Font("Arial", 8)
		gridStyle.MappingName = dtSounds.TableName

		For i = 0 To dtSounds.Columns.Count - 1
			dc = dtSounds.Columns(i)
			TextBoxColumn = New DataGridTextBoxColumn()

			TextBoxColumn.MappingName = dc.ColumnName
			TextBoxColumn.HeaderText = dc.ColumnName

			Select Case i
				Case 0
					' The two name columns split the space left after the fixed widths. At a
					' grid width of 444 each gets CInt(161.5) = 162.
					TextBoxColumn.Width = CInt((dgSounds.Width - 56 - 26 - 39) * 50 / 100)
				Case 1
					TextBoxColumn.Width = CInt((dgSounds.Width - 56 - 26 - 39) * 50 / 100)
				Case 2
					TextBoxColumn.Width = 26
				' Status is added last, so it is column 3. It is blank while its value is
				' DBNull.
				Case 3
					TextBoxColumn.Width = 39
					TextBoxColumn.ReadOnly = True
					TextBoxColumn.NullText = ""

			End Select

			gridStyle.GridColumnStyles.Add(TextBoxColumn)
		Next
		Return gridStyle
	End Function

	' --------------------------------------------------------------------------------
	'	Catch keys pressed
	'
	'	Manage sampled sounds Play/Loop
	' --------------------------------------------------------------------------------
	Private Sub SampledSoundsPlayer_KeyDown( _
	 ByVal sender As Object, _
	 ByVal e As System.Windows.Forms.KeyEventArgs _
	 )
		'	Get the string corresponding to the key pressed by the user...
		Dim keyPressed As String = Chr(e.KeyCode)
		'	... and look for it in the sounds array
		Dim drSelectedSounds() As DataRow
		' Chr turns the key code into its character, so Keys.A gives "A" and letter keys must
		' be stored in upper case. Quotes are doubled to keep the filter valid, and only the
		' first matching row is used.
		drSelectedSounds = dtSounds.Select("Key='" & keyPressed.Replace("'", "''") & "'")

		'	If selection turns in not having found a record with the key pressed...
		If drSelectedSounds.Length = 0 Then
			'	do nothing
		Else
			Dim currentSound As RunningSound
			currentSound = CType(drSelectedSounds(0)("Status"), RunningSound)

			'	SHIFT-KEY toggles loop mode
			If e.Shift = True Then
				If currentSound.Player.settings.getMode("LOOP") = True Then
					currentSound.Player.settings.setMode("LOOP", False)
					' Clearing loop on a paused sound also stops it, so the next press starts
					' from the beginning.
					If currentSound.Player.playState = WMPPlayState.wmppsPaused Then
						currentSound.PlayerControls.stop()
					End If
				Else
					currentSound.Player.settings.setMode("LOOP", True)
				End If
				' Loop mode lives in the player, not the row. This commit prompts the grid to
				' refresh the Status text.
				dtSounds.AcceptChanges()
			Else
				'	CONTROL-KEY stops the sound
				If e.Control = True Then
					currentSound.PlayerControls.stop()
				Else
					'	KEY starts or pauses it
					If (currentSound.Player.playState = WMPPlayState.wmppsReady) Or (currentSound.Player.playState = WMPPlayState.wmppsStopped) Or (currentSound.Player.playState = WMPPlayState.wmppsPaused) Then
						currentSound.PlayerControls.play()
					Else
						' A press during loading is ignored rather than pausing a sound that
						' has not started.
						If (currentSound.Player.playState <> WMPPlayState.wmppsTransitioning) Then
							currentSound.PlayerControls.pause()
						End If
					End If
				End If
			End If
		End If
	End Sub

	' --------------------------------------------------------------------------------
	' Set form functionality according to edit mode status
	' --------------------------------------------------------------------------------
	Private Sub chkEdit_CheckedChanged( _
	 ByVal sender As Object, _
	 ByVal e As System.EventArgs _
	 ) Handles chkEdit.CheckedChanged
		btnLoad.Enabled = Not chkEdit.Checked
		btnSave.Enabled = chkEdit.Checked
		dgSounds.ReadOnly = Not chkEdit.Checked
		If chkEdit.Checked = True Then
			' While editing, keys do not play sounds and players are unloaded. Leaving edit
			' mode builds fresh players from the edited file names.
			RemoveHandler KeyDown, AddressOf SampledSoundsPlayer_KeyDown
			StopAndUnloadPlayers()
			' Mono's DataGrid makes room for its new row only on a reset, which this commit raises.
			dtSounds.AcceptChanges()
		Else
			LoadPlayers()
			AddHandler KeyDown, AddressOf SampledSoundsPlayer_KeyDown
		End If
	End Sub

	' --------------------------------------------------------------------------------
	'	Stop and unload all running players
	' --------------------------------------------------------------------------------
	Private Sub StopAndUnloadPlayers()
		Dim dr As DataRow
		' Every row but a deleted one must hold a RunningSound here; a DBNull Status fails the cast.
		' Deleted rows stay in the table until it is committed, and their fields can't be read.
		For Each dr In dtSounds.Rows
			If dr.RowState = DataRowState.Deleted Then Continue For
			Dim currentSound As RunningSound
			currentSound = CType(dr("Status"), RunningSound)
			currentSound.Player.settings.setMode("LOOP", False)
			currentSound.PlayerControls.stop()
			currentSound.Player.close()
			' The grid shows the cleared Status as blank until LoadPlayers fills it again.
			dr("Status") = DBNull.Value
		Next
	End Sub

	' --------------------------------------------------------------------------------
	'	Create a new RunningSoundsPlayer for every record
	'
	' --------------------------------------------------------------------------------
	Private Sub LoadPlayers()
		Dim dr As DataRow
		For Each dr In dtSounds.Rows
			' Deleted rows are skipped because reading a deleted row's fields throws.
			If dr.RowState <> DataRowState.Deleted Then dr("Status") = New RunningSound(dr, SoundsMapPath)
		Next
	End Sub

	' --------------------------------------------------------------------------------
	' Save a SoundsMap file
	' --------------------------------------------------------------------------------
	Private Sub btnSave_Click( _
	 ByVal sender As System.Object, _
	 ByVal e As System.EventArgs _
	 ) Handles btnSave.Click
		dlgSave.Title = "Save current SoundsMap file as..."
		dlgSave.Filter = "SoundsMap files (*.xml)|*.xml|All files (*.*)|*.*"

		If dlgSave.ShowDialog() = DialogResult.OK Then
			SoundsMapFullFilename = dlgSave.FileName
			SoundsMapFilename = SoundsMapFullFilename.Substring(SoundsMapFullFilename.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)
			' For "D:\kits\drums.xml" the name is "drums.xml" and the path is "D:\kits".
			' Sounds are then looked for under "D:\kits\Sounds".
			SoundsMapPath = SoundsMapFullFilename.Substring(0, SoundsMapFullFilename.LastIndexOf(System.IO.Path.DirectorySeparatorChar))

			' Temporarily create a new dataset with a single table
			Dim SoundMapDataSet As New DataSet
			' The copy lets Status be dropped from the saved file without touching the live
			' table.
			SoundMapDataSet.Tables.Add(dsSounds.Tables("SoundsList").Copy)
			' Remove column "Status" from the temporary table
			SoundMapDataSet.Tables("SoundsList").Columns.Remove("Status")
			' Write xml to disk
			SoundMapDataSet.WriteXml(SoundsMapFullFilename, XmlWriteMode.WriteSchema)

			Me.Text = SoundsMapFilename & " - Sampled Sounds Player"
			' Unchecking raises CheckedChanged, which reloads players from the new folder and
			' re-enables keys.
			chkEdit.Checked = False
			' Under Mono the disabled Save button would keep the focus and swallow the keys.
			chkEdit.Select()
		End If
	End Sub

End Class

''' <summary>
''' One player per row, stored in its Status column. Its text is what the grid shows.
''' </summary>
Public Class RunningSound
	Private mHostingDataRow As DataRow
	Private WithEvents mPlayer As WindowsMediaPlayerClass
	Private mSoundFilename As String
	Private mPlayerControls As IWMPControls

	ReadOnly Property SoundFilename() As String
		Get
			Return Me.mSoundFilename
		End Get
	End Property
	ReadOnly Property Player() As WindowsMediaPlayerClass
		Get
			Return Me.mPlayer
		End Get
	End Property
	ReadOnly Property PlayerControls() As IWMPControls
		Get
			Return Me.mPlayer.controls
		End Get
	End Property
	''' <summary>
	''' Paused gives "# " and playing gives "► ", with "∞" appended when looping. A looping
	''' playing sound shows "► ∞".
	''' </summary>
	Public Overrides Function ToString() As String
		Dim s As String
		Select Case mPlayer.playState
			Case WMPLib.WMPPlayState.wmppsPaused
				s = "# "
			Case WMPLib.WMPPlayState.wmppsPlaying
				s = "► "
			Case Else
				s = ""
		End Select
		If mPlayer.settings.getMode("LOOP") = True Then s &= "∞"
		Return s
	End Function

	' --------------------------------------------------------------------------------
	'	Constructor
	' --------------------------------------------------------------------------------
	Public Sub New( _
	 ByVal drDatarow As DataRow, _
	 ByVal SoundsMapPath As String _
	)
		' Assign link to the hosting record
		Me.mHostingDataRow = drDatarow

		' A row with no file name, such as one just added in Edit, gets a player with no media.
		Me.mSoundFilename = Me.mHostingDataRow("Sound Filename").ToString()
		' Create player
		Me.mPlayer = New WindowsMediaPlayerClass
		Me.mPlayer.URL = SoundsMapPath & "\Sounds\" & Me.mSoundFilename
		' The player starts as soon as URL is set, so it is stopped here to stay silent until
		' its key is pressed.
		Me.mPlayer.controls.stop()
		Me.mPlayer.settings.setMode("LOOP", False)
		AddHandler Me.mPlayer.PlayStateChange, AddressOf mPlayer_PlayStateChange
		' Create reference to player (main) controls
		Me.mPlayerControls = Me.mPlayer.controls
	End Sub

	' --------------------------------------------------------------------------------
	' Keep the current settings
	' --------------------------------------------------------------------------------
	Private Sub mPlayer_PlayStateChange(ByVal NewState As Integer)
		' Committing the table on every state change keeps the grid's Status text current.
		Me.mHostingDataRow.Table.AcceptChanges()
	End Sub

End Class

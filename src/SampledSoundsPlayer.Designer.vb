Option Explicit On
Option Strict On

Partial Class SampledSoundsPlayer
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents dgSounds As System.Windows.Forms.DataGrid
	Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents chkEdit As System.Windows.Forms.CheckBox
	Friend WithEvents btnLoad As System.Windows.Forms.Button
	Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SampledSoundsPlayer))
		Me.dgSounds = New System.Windows.Forms.DataGrid()
		Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
		Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn()
		Me.chkEdit = New System.Windows.Forms.CheckBox()
		Me.btnSave = New System.Windows.Forms.Button()
		Me.btnLoad = New System.Windows.Forms.Button()
		Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
		Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
		CType(Me.dgSounds, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'dgSounds
		'
		Me.dgSounds.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or (System.Windows.Forms.AnchorStyles.Left Or (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)))
		Me.dgSounds.CaptionFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.dgSounds.CaptionVisible = False
		Me.dgSounds.DataMember = ""
		Me.dgSounds.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.dgSounds.HeaderFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.dgSounds.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.dgSounds.Location = New System.Drawing.Point(12, 32)
		Me.dgSounds.Name = "dgSounds"
		Me.dgSounds.ReadOnly = True
		Me.dgSounds.Size = New System.Drawing.Size(444, 264)
		Me.dgSounds.TabIndex = 0
		Me.dgSounds.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
		'
		'DataGridTableStyle1
		'
		Me.DataGridTableStyle1.DataGrid = Me.dgSounds
		Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridTextBoxColumn1, Me.DataGridTextBoxColumn2, Me.DataGridTextBoxColumn3})
		Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.DataGridTableStyle1.MappingName = ""
		'
		'DataGridTextBoxColumn1
		'
		Me.DataGridTextBoxColumn1.Format = ""
		Me.DataGridTextBoxColumn1.FormatInfo = Nothing
		Me.DataGridTextBoxColumn1.MappingName = ""
		Me.DataGridTextBoxColumn1.Width = 75
		'
		'DataGridTextBoxColumn2
		'
		Me.DataGridTextBoxColumn2.Format = ""
		Me.DataGridTextBoxColumn2.FormatInfo = Nothing
		Me.DataGridTextBoxColumn2.MappingName = ""
		Me.DataGridTextBoxColumn2.Width = 75
		'
		'DataGridTextBoxColumn3
		'
		Me.DataGridTextBoxColumn3.Format = ""
		Me.DataGridTextBoxColumn3.FormatInfo = Nothing
		Me.DataGridTextBoxColumn3.MappingName = ""
		Me.DataGridTextBoxColumn3.Width = 75
		'
		'chkEdit
		'
		Me.chkEdit.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.chkEdit.Enabled = False
		Me.chkEdit.Location = New System.Drawing.Point(348, 8)
		Me.chkEdit.Name = "chkEdit"
		Me.chkEdit.Size = New System.Drawing.Size(56, 20)
		Me.chkEdit.TabIndex = 1
		Me.chkEdit.Text = "Edit"
		'
		'btnSave
		'
		Me.btnSave.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.btnSave.Enabled = False
		Me.btnSave.Location = New System.Drawing.Point(396, 8)
		Me.btnSave.Name = "btnSave"
		Me.btnSave.Size = New System.Drawing.Size(60, 22)
		Me.btnSave.TabIndex = 2
		Me.btnSave.Text = "Save"
		'
		'btnLoad
		'
		Me.btnLoad.Location = New System.Drawing.Point(12, 8)
		Me.btnLoad.Name = "btnLoad"
		Me.btnLoad.Size = New System.Drawing.Size(60, 22)
		Me.btnLoad.TabIndex = 3
		Me.btnLoad.Text = "Load"
		'
		'SampledSoundsPlayer
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(468, 301)
		Me.Controls.Add(Me.btnLoad)
		Me.Controls.Add(Me.btnSave)
		Me.Controls.Add(Me.dgSounds)
		Me.Controls.Add(Me.chkEdit)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MinimumSize = New System.Drawing.Size(240, 180)
		Me.Name = "SampledSoundsPlayer"
		Me.Text = "Sampled Sounds Player"
		CType(Me.dgSounds, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class

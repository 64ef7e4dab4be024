
Partial Class GetAerialPhotoOnline
	Inherits System.Windows.Forms.Form
	
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose (disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose
			End If
		End If
		MyBase.Dispose (disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
#Region "Windows Form Elements"
	
	Private WithEvents m_cmdCancel As System.Windows.Forms.Button
	Private WithEvents m_cmdOK As System.Windows.Forms.Button
	Private WithEvents m_lblSearching As System.Windows.Forms.Label
	Private WithEvents m_cboTheme As System.Windows.Forms.ComboBox
	Private WithEvents m_gbSettings As System.Windows.Forms.GroupBox
	Private WithEvents m_lblTheme As System.Windows.Forms.Label
	Private WithEvents m_cboResolution As System.Windows.Forms.ComboBox
	Private WithEvents m_lblRez As System.Windows.Forms.Label
	Private WithEvents m_pnlImage As System.Windows.Forms.Panel
	Private WithEvents m_picImage As System.Windows.Forms.PictureBox
	Private WithEvents m_cmdSearch As System.Windows.Forms.Button
	Private WithEvents m_pbProgress As System.Windows.Forms.ProgressBar
	Private WithEvents m_lblCourtesyLabel As System.Windows.Forms.Label
	
#End Region
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
	Me.m_cmdCancel = New System.Windows.Forms.Button
	Me.m_cmdOK = New System.Windows.Forms.Button
	Me.m_lblSearching = New System.Windows.Forms.Label
	Me.m_cmdSearch = New System.Windows.Forms.Button
	Me.m_gbSettings = New System.Windows.Forms.GroupBox
	Me.m_cboResolution = New System.Windows.Forms.ComboBox
	Me.m_lblRez = New System.Windows.Forms.Label
	Me.m_cboTheme = New System.Windows.Forms.ComboBox
	Me.m_lblTheme = New System.Windows.Forms.Label
	Me.m_pnlImage = New System.Windows.Forms.Panel
	Me.m_picImage = New System.Windows.Forms.PictureBox
	Me.m_pbProgress = New System.Windows.Forms.ProgressBar
	Me.m_lblCourtesyLabel = New System.Windows.Forms.Label
	Me.m_gbSettings.SuspendLayout
	Me.m_pnlImage.SuspendLayout
	Me.SuspendLayout
	'
	'm_cmdCancel
	'
	Me.m_cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
	Me.m_cmdCancel.Location = New System.Drawing.Point(168, 248)
	Me.m_cmdCancel.Name = "m_cmdCancel"
	Me.m_cmdCancel.Size = New System.Drawing.Size(104, 32)
	Me.m_cmdCancel.TabIndex = 1
	Me.m_cmdCancel.Text = "Cancel"
	'
	'm_cmdOK
	'
	Me.m_cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_cmdOK.Enabled = False
	Me.m_cmdOK.Location = New System.Drawing.Point(272, 248)
	Me.m_cmdOK.Name = "m_cmdOK"
	Me.m_cmdOK.Size = New System.Drawing.Size(104, 32)
	Me.m_cmdOK.TabIndex = 2
	Me.m_cmdOK.Text = "OK"
	'
	'm_lblSearching
	'
	Me.m_lblSearching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_lblSearching.Location = New System.Drawing.Point(8, 248)
	Me.m_lblSearching.Name = "m_lblSearching"
	Me.m_lblSearching.Size = New System.Drawing.Size(152, 32)
	Me.m_lblSearching.TabIndex = 3
	Me.m_lblSearching.Text = "Please wait while we search for the photography data..."
	Me.m_lblSearching.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
	Me.m_lblSearching.Visible = False
	'
	'm_cmdSearch
	'
	Me.m_cmdSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_cmdSearch.Location = New System.Drawing.Point(8, 248)
	Me.m_cmdSearch.Name = "m_cmdSearch"
	Me.m_cmdSearch.Size = New System.Drawing.Size(152, 32)
	Me.m_cmdSearch.TabIndex = 4
	Me.m_cmdSearch.Text = "&Retrieve Image..."
	'
	'm_gbSettings
	'
	Me.m_gbSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_gbSettings.Controls.Add(Me.m_cboResolution)
	Me.m_gbSettings.Controls.Add(Me.m_lblRez)
	Me.m_gbSettings.Controls.Add(Me.m_cboTheme)
	Me.m_gbSettings.Controls.Add(Me.m_lblTheme)
	Me.m_gbSettings.Location = New System.Drawing.Point(8, 160)
	Me.m_gbSettings.Name = "m_gbSettings"
	Me.m_gbSettings.Size = New System.Drawing.Size(368, 80)
	Me.m_gbSettings.TabIndex = 5
	Me.m_gbSettings.TabStop = false
	Me.m_gbSettings.Text = "Settings"
	'
	'm_cboResolution
	'
	Me.m_cboResolution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_cboResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
	Me.m_cboResolution.Location = New System.Drawing.Point(104, 48)
	Me.m_cboResolution.Name = "m_cboResolution"
	Me.m_cboResolution.Size = New System.Drawing.Size(256, 21)
	Me.m_cboResolution.TabIndex = 3
	'
	'm_lblRez
	'
	Me.m_lblRez.Location = New System.Drawing.Point(16, 48)
	Me.m_lblRez.Name = "m_lblRez"
	Me.m_lblRez.Size = New System.Drawing.Size(80, 16)
	Me.m_lblRez.TabIndex = 2
	Me.m_lblRez.Text = "Re&solution:"
	Me.m_lblRez.TextAlign = System.Drawing.ContentAlignment.TopRight
	'
	'm_cboTheme
	'
	Me.m_cboTheme.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_cboTheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
	Me.m_cboTheme.Location = New System.Drawing.Point(104, 24)
	Me.m_cboTheme.Name = "m_cboTheme"
	Me.m_cboTheme.Size = New System.Drawing.Size(256, 21)
	Me.m_cboTheme.TabIndex = 1
	'
	'm_lblTheme
	'
	Me.m_lblTheme.Location = New System.Drawing.Point(16, 24)
	Me.m_lblTheme.Name = "m_lblTheme"
	Me.m_lblTheme.Size = New System.Drawing.Size(80, 16)
	Me.m_lblTheme.TabIndex = 0
	Me.m_lblTheme.Text = "&Theme:"
	Me.m_lblTheme.TextAlign = System.Drawing.ContentAlignment.TopRight
	'
	'm_pnlImage
	'
	Me.m_pnlImage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_pnlImage.AutoScroll = true
	Me.m_pnlImage.BackColor = System.Drawing.SystemColors.Window
	Me.m_pnlImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
	Me.m_pnlImage.Controls.Add(Me.m_picImage)
	Me.m_pnlImage.Location = New System.Drawing.Point(8, 8)
	Me.m_pnlImage.Name = "m_pnlImage"
	Me.m_pnlImage.Size = New System.Drawing.Size(368, 120)
	Me.m_pnlImage.TabIndex = 6
	'
	'm_picImage
	'
	Me.m_picImage.Location = New System.Drawing.Point(0, 0)
	Me.m_picImage.Name = "m_picImage"
	Me.m_picImage.Size = New System.Drawing.Size(8, 8)
	Me.m_picImage.TabIndex = 0
	Me.m_picImage.TabStop = false
	'
	'm_pbProgress
	'
	Me.m_pbProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_pbProgress.Location = New System.Drawing.Point(8, 248)
	Me.m_pbProgress.Name = "m_pbProgress"
	Me.m_pbProgress.Size = New System.Drawing.Size(152, 32)
	Me.m_pbProgress.TabIndex = 7
	Me.m_pbProgress.Visible = false
	'
	'm_lblCourtesyLabel
	'
	Me.m_lblCourtesyLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
	Me.m_lblCourtesyLabel.Location = New System.Drawing.Point(8, 136)
	Me.m_lblCourtesyLabel.Name = "m_lblCourtesyLabel"
	Me.m_lblCourtesyLabel.Size = New System.Drawing.Size(368, 16)
	Me.m_lblCourtesyLabel.TabIndex = 8
	Me.m_lblCourtesyLabel.Text = "All images are courtesy of the United States Geological Survey."
	Me.m_lblCourtesyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
	'
	'GetAerialPhotoOnline
	'
	Me.AcceptButton = Me.m_cmdOK
	Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
	Me.CancelButton = Me.m_cmdCancel
	Me.ClientSize = New System.Drawing.Size(384, 293)
	Me.Controls.Add(Me.m_lblCourtesyLabel)
	Me.Controls.Add(Me.m_pnlImage)
	Me.Controls.Add(Me.m_gbSettings)
	Me.Controls.Add(Me.m_cmdOK)
	Me.Controls.Add(Me.m_cmdCancel)
	Me.Controls.Add(Me.m_cmdSearch)
	Me.Controls.Add(Me.m_lblSearching)
	Me.Controls.Add(Me.m_pbProgress)
	Me.MinimizeBox = false
	Me.MinimumSize = New System.Drawing.Size(392, 320)
	Me.Name = "GetAerialPhotoOnline"
	Me.ShowInTaskbar = false
	Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
	Me.Text = "Get Image from TerraServer (tm)"
	Me.m_gbSettings.ResumeLayout(false)
	Me.m_pnlImage.ResumeLayout(false)
	Me.ResumeLayout(false)
End Sub
End Class

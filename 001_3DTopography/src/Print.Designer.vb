Partial Class Print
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
    Private WithEvents m_cboImgPos As System.Windows.Forms.ComboBox
    Private WithEvents m_cmdCancel As System.Windows.Forms.Button
    Private WithEvents m_cmdOK As System.Windows.Forms.Button
    Friend WithEvents m_refreshCmd As System.Windows.Forms.Button
    Private WithEvents m_doc As System.Drawing.Printing.PrintDocument
    Private WithEvents m_gbPrinter As System.Windows.Forms.GroupBox
    Private WithEvents m_layoutCmd As System.Windows.Forms.Button
    Private WithEvents m_sldImageSize As System.Windows.Forms.TrackBar
    Private WithEvents m_lblImgPosLbl As System.Windows.Forms.Label
    Private WithEvents m_cboTitleLoc As System.Windows.Forms.ComboBox
    Private WithEvents m_txtTitle As System.Windows.Forms.TextBox
    Private WithEvents m_printerLbl As System.Windows.Forms.Label
    Private WithEvents m_gbOptions As System.Windows.Forms.GroupBox
    Private WithEvents m_preview As System.Windows.Forms.PrintPreviewControl
    Private WithEvents m_choosePrinterCmd As System.Windows.Forms.Button
    Private WithEvents m_chkShowTitle As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Print))
        Me.m_gbOptions = New System.Windows.Forms.GroupBox
        Me.m_refreshCmd = New System.Windows.Forms.Button
        Me.m_layoutCmd = New System.Windows.Forms.Button
        Me.m_sldImageSize = New System.Windows.Forms.TrackBar
        Me.m_cboImgPos = New System.Windows.Forms.ComboBox
        Me.m_lblImgPosLbl = New System.Windows.Forms.Label
        Me.m_cboTitleLoc = New System.Windows.Forms.ComboBox
        Me.m_txtTitle = New System.Windows.Forms.TextBox
        Me.m_chkShowTitle = New System.Windows.Forms.CheckBox
        Me.m_preview = New System.Windows.Forms.PrintPreviewControl
        Me.m_doc = New System.Drawing.Printing.PrintDocument
        Me.m_gbPrinter = New System.Windows.Forms.GroupBox
        Me.m_choosePrinterCmd = New System.Windows.Forms.Button
        Me.m_printerLbl = New System.Windows.Forms.Label
        Me.m_cmdCancel = New System.Windows.Forms.Button
        Me.m_cmdOK = New System.Windows.Forms.Button
        Me.m_gbOptions.SuspendLayout()
        CType(Me.m_sldImageSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.m_gbPrinter.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_gbOptions
        '
        Me.m_gbOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_gbOptions.Controls.Add(Me.m_refreshCmd)
        Me.m_gbOptions.Controls.Add(Me.m_layoutCmd)
        Me.m_gbOptions.Controls.Add(Me.m_sldImageSize)
        Me.m_gbOptions.Controls.Add(Me.m_cboImgPos)
        Me.m_gbOptions.Controls.Add(Me.m_lblImgPosLbl)
        Me.m_gbOptions.Controls.Add(Me.m_cboTitleLoc)
        Me.m_gbOptions.Controls.Add(Me.m_txtTitle)
        Me.m_gbOptions.Controls.Add(Me.m_chkShowTitle)
        Me.m_gbOptions.Controls.Add(Me.m_preview)
        Me.m_gbOptions.Location = New System.Drawing.Point(8, 72)
        Me.m_gbOptions.Name = "m_gbOptions"
        Me.m_gbOptions.Size = New System.Drawing.Size(360, 240)
        Me.m_gbOptions.TabIndex = 1
        Me.m_gbOptions.TabStop = False
        Me.m_gbOptions.Text = "Options"
        '
        'm_refreshCmd
        '
        Me.m_refreshCmd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_refreshCmd.Location = New System.Drawing.Point(16, 200)
        Me.m_refreshCmd.Name = "m_refreshCmd"
        Me.m_refreshCmd.Size = New System.Drawing.Size(152, 32)
        Me.m_refreshCmd.TabIndex = 9
        Me.m_refreshCmd.Text = "&Refresh"
        '
        'm_layoutCmd
        '
        Me.m_layoutCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_layoutCmd.Location = New System.Drawing.Point(176, 24)
        Me.m_layoutCmd.Name = "m_layoutCmd"
        Me.m_layoutCmd.Size = New System.Drawing.Size(176, 24)
        Me.m_layoutCmd.TabIndex = 8
        Me.m_layoutCmd.Text = "&Layout..."
        '
        'm_sldImageSize
        '
        Me.m_sldImageSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_sldImageSize.Location = New System.Drawing.Point(200, 192)
        Me.m_sldImageSize.Maximum = 100
        Me.m_sldImageSize.Name = "m_sldImageSize"
        Me.m_sldImageSize.Size = New System.Drawing.Size(152, 45)
        Me.m_sldImageSize.TabIndex = 7
        Me.m_sldImageSize.TickFrequency = 10
        '
        'm_cboImgPos
        '
        Me.m_cboImgPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cboImgPos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cboImgPos.Items.AddRange(New Object() {"Top-Left", "Top-Middle", "Top-Right", "Center-Left", "Center-Middle", "Center-Right", "Bottom-Left", "Bottom-Middle", "Bottom-Right"})
        Me.m_cboImgPos.Location = New System.Drawing.Point(192, 160)
        Me.m_cboImgPos.Name = "m_cboImgPos"
        Me.m_cboImgPos.Size = New System.Drawing.Size(160, 21)
        Me.m_cboImgPos.TabIndex = 6
        '
        'm_lblImgPosLbl
        '
        Me.m_lblImgPosLbl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_lblImgPosLbl.Location = New System.Drawing.Point(176, 136)
        Me.m_lblImgPosLbl.Name = "m_lblImgPosLbl"
        Me.m_lblImgPosLbl.Size = New System.Drawing.Size(176, 16)
        Me.m_lblImgPosLbl.TabIndex = 5
        Me.m_lblImgPosLbl.Text = "Image &Position:"
        '
        'm_cboTitleLoc
        '
        Me.m_cboTitleLoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cboTitleLoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cboTitleLoc.Items.AddRange(New Object() {"Top-Left", "Top-Center", "Top-Right", "Bottom-Left", "Bottom-Center", "Bottom-Right"})
        Me.m_cboTitleLoc.Location = New System.Drawing.Point(192, 104)
        Me.m_cboTitleLoc.Name = "m_cboTitleLoc"
        Me.m_cboTitleLoc.Size = New System.Drawing.Size(160, 21)
        Me.m_cboTitleLoc.TabIndex = 4
        '
        'm_txtTitle
        '
        Me.m_txtTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtTitle.Location = New System.Drawing.Point(192, 80)
        Me.m_txtTitle.Name = "m_txtTitle"
        Me.m_txtTitle.Size = New System.Drawing.Size(160, 20)
        Me.m_txtTitle.TabIndex = 3
        Me.m_txtTitle.Text = "3D Topography"
        '
        'm_chkShowTitle
        '
        Me.m_chkShowTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_chkShowTitle.Checked = True
        Me.m_chkShowTitle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.m_chkShowTitle.Location = New System.Drawing.Point(176, 56)
        Me.m_chkShowTitle.Name = "m_chkShowTitle"
        Me.m_chkShowTitle.Size = New System.Drawing.Size(176, 16)
        Me.m_chkShowTitle.TabIndex = 2
        Me.m_chkShowTitle.Text = "Show &Title"
        '
        'm_preview
        '
        Me.m_preview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_preview.AutoZoom = False
        Me.m_preview.Location = New System.Drawing.Point(16, 24)
        Me.m_preview.Name = "m_preview"
        Me.m_preview.Size = New System.Drawing.Size(152, 168)
        Me.m_preview.TabIndex = 0
        Me.m_preview.UseAntiAlias = True
        Me.m_preview.Zoom = 0.1623529411764706
        '
        'm_doc
        '
        Me.m_doc.DocumentName = "3D Topography"
        '
        'm_gbPrinter
        '
        Me.m_gbPrinter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_gbPrinter.Controls.Add(Me.m_choosePrinterCmd)
        Me.m_gbPrinter.Controls.Add(Me.m_printerLbl)
        Me.m_gbPrinter.Location = New System.Drawing.Point(8, 8)
        Me.m_gbPrinter.Name = "m_gbPrinter"
        Me.m_gbPrinter.Size = New System.Drawing.Size(360, 56)
        Me.m_gbPrinter.TabIndex = 0
        Me.m_gbPrinter.TabStop = False
        Me.m_gbPrinter.Text = "Printer"
        '
        'm_choosePrinterCmd
        '
        Me.m_choosePrinterCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_choosePrinterCmd.Location = New System.Drawing.Point(272, 16)
        Me.m_choosePrinterCmd.Name = "m_choosePrinterCmd"
        Me.m_choosePrinterCmd.Size = New System.Drawing.Size(80, 24)
        Me.m_choosePrinterCmd.TabIndex = 1
        Me.m_choosePrinterCmd.Text = "&Choose..."
        '
        'm_printerLbl
        '
        Me.m_printerLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_printerLbl.Location = New System.Drawing.Point(16, 24)
        Me.m_printerLbl.Name = "m_printerLbl"
        Me.m_printerLbl.Size = New System.Drawing.Size(248, 16)
        Me.m_printerLbl.TabIndex = 0
        Me.m_printerLbl.Text = "Label1"
        '
        'm_cmdCancel
        '
        Me.m_cmdCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_cmdCancel.Location = New System.Drawing.Point(176, 320)
        Me.m_cmdCancel.Name = "m_cmdCancel"
        Me.m_cmdCancel.Size = New System.Drawing.Size(96, 32)
        Me.m_cmdCancel.TabIndex = 2
        Me.m_cmdCancel.Text = "Cancel"
        '
        'm_cmdOK
        '
        Me.m_cmdOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_cmdOK.Location = New System.Drawing.Point(272, 320)
        Me.m_cmdOK.Name = "m_cmdOK"
        Me.m_cmdOK.Size = New System.Drawing.Size(96, 32)
        Me.m_cmdOK.TabIndex = 3
        Me.m_cmdOK.Text = "OK"
        '
        'Print
        '
        Me.AcceptButton = Me.m_cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.m_cmdCancel
        Me.ClientSize = New System.Drawing.Size(376, 358)
        Me.Controls.Add(Me.m_cmdOK)
        Me.Controls.Add(Me.m_cmdCancel)
        Me.Controls.Add(Me.m_gbOptions)
        Me.Controls.Add(Me.m_gbPrinter)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(384, 392)
        Me.Name = "Print"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print"
        Me.m_gbOptions.ResumeLayout(False)
        CType(Me.m_sldImageSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.m_gbPrinter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class PickLineStyle
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The shown style is the caller's (currentStyle), so it is taken out before the controls are disposed.
            m_pnlConfigure.Controls.Clear()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PickLineStyle))
        Me.m_pbPreview = New System.Windows.Forms.PictureBox
        Me.m_cmdCancel = New System.Windows.Forms.Button
        Me.m_cmdOK = New System.Windows.Forms.Button
        Me.m_pnlConfigure = New System.Windows.Forms.Panel
        Me.m_lblStyle = New System.Windows.Forms.Label
        Me.m_cboStyle = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'm_pbPreview
        '
        Me.m_pbPreview.BackColor = System.Drawing.Color.White
        Me.m_pbPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.m_pbPreview.Location = New System.Drawing.Point(8, 8)
        Me.m_pbPreview.Name = "m_pbPreview"
        Me.m_pbPreview.Size = New System.Drawing.Size(80, 80)
        Me.m_pbPreview.TabIndex = 0
        Me.m_pbPreview.TabStop = False
        '
        'm_cmdCancel
        '
        Me.m_cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_cmdCancel.Location = New System.Drawing.Point(176, 96)
        Me.m_cmdCancel.Name = "m_cmdCancel"
        Me.m_cmdCancel.Size = New System.Drawing.Size(88, 32)
        Me.m_cmdCancel.TabIndex = 9
        Me.m_cmdCancel.Text = "Cancel"
        '
        'm_cmdOK
        '
        Me.m_cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_cmdOK.Location = New System.Drawing.Point(264, 96)
        Me.m_cmdOK.Name = "m_cmdOK"
        Me.m_cmdOK.Size = New System.Drawing.Size(88, 32)
        Me.m_cmdOK.TabIndex = 10
        Me.m_cmdOK.Text = "OK"
        '
        'm_pnlConfigure
        '
        Me.m_pnlConfigure.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_pnlConfigure.Location = New System.Drawing.Point(96, 40)
        Me.m_pnlConfigure.Name = "m_pnlConfigure"
        Me.m_pnlConfigure.Size = New System.Drawing.Size(254, 48)
        Me.m_pnlConfigure.TabIndex = 11
        '
        'm_lblStyle
        '
        Me.m_lblStyle.Location = New System.Drawing.Point(96, 8)
        Me.m_lblStyle.Name = "m_lblStyle"
        Me.m_lblStyle.Size = New System.Drawing.Size(72, 16)
        Me.m_lblStyle.TabIndex = 12
        Me.m_lblStyle.Text = "&Style:"
        Me.m_lblStyle.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_cboStyle
        '
        Me.m_cboStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cboStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cboStyle.Location = New System.Drawing.Point(176, 8)
        Me.m_cboStyle.Name = "m_cboStyle"
        Me.m_cboStyle.Size = New System.Drawing.Size(174, 21)
        Me.m_cboStyle.TabIndex = 13
        '
        'PickLineStyle
        '
        Me.AcceptButton = Me.m_cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.m_cmdCancel
        Me.ClientSize = New System.Drawing.Size(360, 134)
        Me.ControlBox = False
        Me.Controls.Add(Me.m_cboStyle)
        Me.Controls.Add(Me.m_lblStyle)
        Me.Controls.Add(Me.m_pnlConfigure)
        Me.Controls.Add(Me.m_cmdOK)
        Me.Controls.Add(Me.m_cmdCancel)
        Me.Controls.Add(Me.m_pbPreview)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(368, 168)
        Me.Name = "PickLineStyle"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choose Line Style"
        Me.ResumeLayout(False)

    End Sub
	Private WithEvents m_pbPreview As System.Windows.Forms.PictureBox
    Private WithEvents m_cmdCancel As System.Windows.Forms.Button
    Private WithEvents m_cmdOK As System.Windows.Forms.Button
    Private WithEvents m_pnlConfigure As System.Windows.Forms.Panel
    Private WithEvents m_lblStyle As System.Windows.Forms.Label
    Private WithEvents m_cboStyle As System.Windows.Forms.ComboBox
End Class

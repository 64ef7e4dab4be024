Partial Class SimpleTextureAligner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private WithEvents m_txtTopY As System.Windows.Forms.TextBox
    Private WithEvents m_cancelCmd As System.Windows.Forms.Button
    Private WithEvents m_okCmd As System.Windows.Forms.Button
    Private WithEvents m_Errors As System.Windows.Forms.ErrorProvider
    Private WithEvents m_topYLbl As System.Windows.Forms.Label
    Private WithEvents m_BottomYLbl As System.Windows.Forms.Label
    Private WithEvents m_leftXLbl As System.Windows.Forms.Label
    Private WithEvents m_rightXLbl As System.Windows.Forms.Label
    Private WithEvents m_txtBottomY As System.Windows.Forms.TextBox
    Private WithEvents m_txtLeftX As System.Windows.Forms.TextBox
    Private WithEvents m_txtRightX As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Build all of our components.
    ''' </summary>
    ''' <exclude />
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SimpleTextureAligner))
        Me.m_cancelCmd = New System.Windows.Forms.Button
        Me.m_okCmd = New System.Windows.Forms.Button
        Me.m_topYLbl = New System.Windows.Forms.Label
        Me.m_txtTopY = New System.Windows.Forms.TextBox
        Me.m_txtBottomY = New System.Windows.Forms.TextBox
        Me.m_BottomYLbl = New System.Windows.Forms.Label
        Me.m_txtLeftX = New System.Windows.Forms.TextBox
        Me.m_leftXLbl = New System.Windows.Forms.Label
        Me.m_txtRightX = New System.Windows.Forms.TextBox
        Me.m_rightXLbl = New System.Windows.Forms.Label
        Me.m_Errors = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'm_cancelCmd
        '
        Me.m_cancelCmd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_cancelCmd.Location = New System.Drawing.Point(136, 120)
        Me.m_cancelCmd.Name = "m_cancelCmd"
        Me.m_cancelCmd.Size = New System.Drawing.Size(96, 32)
        Me.m_cancelCmd.TabIndex = 0
        Me.m_cancelCmd.Text = "Cancel"
        '
        'm_okCmd
        '
        Me.m_okCmd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_okCmd.Location = New System.Drawing.Point(232, 120)
        Me.m_okCmd.Name = "m_okCmd"
        Me.m_okCmd.Size = New System.Drawing.Size(88, 32)
        Me.m_okCmd.TabIndex = 1
        Me.m_okCmd.Text = "OK"
        '
        'm_topYLbl
        '
        Me.m_topYLbl.Location = New System.Drawing.Point(8, 8)
        Me.m_topYLbl.Name = "m_topYLbl"
        Me.m_topYLbl.Size = New System.Drawing.Size(112, 16)
        Me.m_topYLbl.TabIndex = 2
        Me.m_topYLbl.Text = "&Top Y Coordinate:"
        Me.m_topYLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_txtTopY
        '
        Me.m_Errors.SetIconAlignment(Me.m_txtTopY, System.Windows.Forms.ErrorIconAlignment.TopLeft)
        Me.m_Errors.SetIconPadding(Me.m_txtTopY, 3)
        Me.m_txtTopY.Location = New System.Drawing.Point(136, 8)
        Me.m_txtTopY.Name = "m_txtTopY"
        Me.m_txtTopY.Size = New System.Drawing.Size(184, 20)
        Me.m_txtTopY.TabIndex = 3
        Me.m_txtTopY.Text = ""
        '
        'm_txtBottomY
        '
        Me.m_Errors.SetIconAlignment(Me.m_txtBottomY, System.Windows.Forms.ErrorIconAlignment.TopLeft)
        Me.m_Errors.SetIconPadding(Me.m_txtBottomY, 3)
        Me.m_txtBottomY.Location = New System.Drawing.Point(136, 32)
        Me.m_txtBottomY.Name = "m_txtBottomY"
        Me.m_txtBottomY.Size = New System.Drawing.Size(184, 20)
        Me.m_txtBottomY.TabIndex = 5
        Me.m_txtBottomY.Text = ""
        '
        'm_BottomYLbl
        '
        Me.m_BottomYLbl.Location = New System.Drawing.Point(8, 32)
        Me.m_BottomYLbl.Name = "m_BottomYLbl"
        Me.m_BottomYLbl.Size = New System.Drawing.Size(112, 16)
        Me.m_BottomYLbl.TabIndex = 4
        Me.m_BottomYLbl.Text = "&Bottom Y Coordinate:"
        Me.m_BottomYLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_txtLeftX
        '
        Me.m_Errors.SetIconAlignment(Me.m_txtLeftX, System.Windows.Forms.ErrorIconAlignment.TopLeft)
        Me.m_Errors.SetIconPadding(Me.m_txtLeftX, 3)
        Me.m_txtLeftX.Location = New System.Drawing.Point(136, 64)
        Me.m_txtLeftX.Name = "m_txtLeftX"
        Me.m_txtLeftX.Size = New System.Drawing.Size(184, 20)
        Me.m_txtLeftX.TabIndex = 7
        Me.m_txtLeftX.Text = ""
        '
        'm_leftXLbl
        '
        Me.m_leftXLbl.Location = New System.Drawing.Point(8, 64)
        Me.m_leftXLbl.Name = "m_leftXLbl"
        Me.m_leftXLbl.Size = New System.Drawing.Size(112, 16)
        Me.m_leftXLbl.TabIndex = 6
        Me.m_leftXLbl.Text = "&Left X Coordinate:"
        Me.m_leftXLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_txtRightX
        '
        Me.m_Errors.SetIconAlignment(Me.m_txtRightX, System.Windows.Forms.ErrorIconAlignment.TopLeft)
        Me.m_Errors.SetIconPadding(Me.m_txtRightX, 3)
        Me.m_txtRightX.Location = New System.Drawing.Point(136, 88)
        Me.m_txtRightX.Name = "m_txtRightX"
        Me.m_txtRightX.Size = New System.Drawing.Size(184, 20)
        Me.m_txtRightX.TabIndex = 9
        Me.m_txtRightX.Text = ""
        '
        'm_rightXLbl
        '
        Me.m_rightXLbl.Location = New System.Drawing.Point(8, 88)
        Me.m_rightXLbl.Name = "m_rightXLbl"
        Me.m_rightXLbl.Size = New System.Drawing.Size(112, 16)
        Me.m_rightXLbl.TabIndex = 8
        Me.m_rightXLbl.Text = "&Right X Coordinate:"
        Me.m_rightXLbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_Errors
        '
        Me.m_Errors.ContainerControl = Me
        '
        'SimpleTextureAligner
        '
        Me.AcceptButton = Me.m_okCmd
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.m_cancelCmd
        Me.ClientSize = New System.Drawing.Size(330, 158)
        Me.Controls.Add(Me.m_txtRightX)
        Me.Controls.Add(Me.m_txtLeftX)
        Me.Controls.Add(Me.m_txtBottomY)
        Me.Controls.Add(Me.m_txtTopY)
        Me.Controls.Add(Me.m_rightXLbl)
        Me.Controls.Add(Me.m_leftXLbl)
        Me.Controls.Add(Me.m_BottomYLbl)
        Me.Controls.Add(Me.m_topYLbl)
        Me.Controls.Add(Me.m_okCmd)
        Me.Controls.Add(Me.m_cancelCmd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SimpleTextureAligner"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SimpleTextureAligner"
        Me.ResumeLayout(False)

    End Sub
End Class

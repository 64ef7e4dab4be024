Partial Class OutlinedLineStyle
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Private WithEvents m_lblThickness As System.Windows.Forms.Label
    Private WithEvents m_txtThickness As System.Windows.Forms.NumericUpDown
    Private WithEvents m_lblBorder As System.Windows.Forms.Label
    Private WithEvents m_txtBorder As System.Windows.Forms.NumericUpDown

    Private WithEvents m_lblInnerColor As System.Windows.Forms.Label
    Private WithEvents m_cmdInnerColor As System.Windows.Forms.Button
    Private WithEvents m_lblBorderColor As System.Windows.Forms.Label
    Private WithEvents m_cmdBorderColor As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_lblThickness = New System.Windows.Forms.Label
        Me.m_txtThickness = New System.Windows.Forms.NumericUpDown
        Me.m_lblBorder = New System.Windows.Forms.Label
        Me.m_txtBorder = New System.Windows.Forms.NumericUpDown

        Me.m_lblInnerColor = New System.Windows.Forms.Label
        Me.m_cmdInnerColor = New System.Windows.Forms.Button
        Me.m_lblBorderColor = New System.Windows.Forms.Label
        Me.m_cmdBorderColor = New System.Windows.Forms.Button

        CType(Me.m_txtThickness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.m_txtBorder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_lblThickness
        '
        Me.m_lblThickness.Location = New System.Drawing.Point(0, 0)
        Me.m_lblThickness.Name = "m_lblThickness"
        Me.m_lblThickness.Size = New System.Drawing.Size(80, 16)
        Me.m_lblThickness.TabIndex = 2
        Me.m_lblThickness.Text = "&Thickness:"
        Me.m_lblThickness.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_txtThickness
        '
        Me.m_txtThickness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtThickness.Location = New System.Drawing.Point(88, 0)
        Me.m_txtThickness.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.m_txtThickness.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.m_txtThickness.Name = "m_txtThickness"
        Me.m_txtThickness.Size = New System.Drawing.Size(264, 20)
        Me.m_txtThickness.TabIndex = 3
        Me.m_txtThickness.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'm_lblBorder
        '
        Me.m_lblBorder.Location = New System.Drawing.Point(0, 24)
        Me.m_lblBorder.Name = "m_lblBorder"
        Me.m_lblBorder.Size = New System.Drawing.Size(80, 16)
        Me.m_lblBorder.TabIndex = 4
        Me.m_lblBorder.Text = "&Border:"
        Me.m_lblBorder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_txtBorder
        '
        Me.m_txtBorder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtBorder.Location = New System.Drawing.Point(88, 24)
        Me.m_txtBorder.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.m_txtBorder.Name = "m_txtBorder"
        Me.m_txtBorder.Size = New System.Drawing.Size(264, 20)
        Me.m_txtBorder.TabIndex = 5
        '
        'm_lblInnerColor
        '
        Me.m_lblInnerColor.Location = New System.Drawing.Point(0, 48)
        Me.m_lblInnerColor.Name = "m_lblInnerColor"
        Me.m_lblInnerColor.Size = New System.Drawing.Size(80, 16)
        Me.m_lblInnerColor.TabIndex = 6
        Me.m_lblInnerColor.Text = "&Inner Color:"
        Me.m_lblInnerColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_cmdInnerColor
        '
        Me.m_cmdInnerColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cmdInnerColor.BackColor = System.Drawing.Color.Red
        Me.m_cmdInnerColor.Location = New System.Drawing.Point(88, 48)
        Me.m_cmdInnerColor.Name = "m_cmdInnerColor"
        Me.m_cmdInnerColor.Size = New System.Drawing.Size(264, 20)
        Me.m_cmdInnerColor.TabIndex = 7
        '
        'm_lblBorderColor
        '
        Me.m_lblBorderColor.Location = New System.Drawing.Point(0, 72)
        Me.m_lblBorderColor.Name = "m_lblBorderColor"
        Me.m_lblBorderColor.Size = New System.Drawing.Size(80, 16)
        Me.m_lblBorderColor.TabIndex = 8
        Me.m_lblBorderColor.Text = "Border &Color:"
        Me.m_lblBorderColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'm_cmdBorderColor
        '
        Me.m_cmdBorderColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cmdBorderColor.BackColor = System.Drawing.Color.Black
        Me.m_cmdBorderColor.Location = New System.Drawing.Point(88, 72)
        Me.m_cmdBorderColor.Name = "m_cmdBorderColor"
        Me.m_cmdBorderColor.Size = New System.Drawing.Size(264, 20)
        Me.m_cmdBorderColor.TabIndex = 9
        '
        'OutlinedLineStyle
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.m_cmdBorderColor)
        Me.Controls.Add(Me.m_lblBorderColor)
        Me.Controls.Add(Me.m_cmdInnerColor)
        Me.Controls.Add(Me.m_lblInnerColor)
        Me.Controls.Add(Me.m_txtBorder)
        Me.Controls.Add(Me.m_lblBorder)
        Me.Controls.Add(Me.m_txtThickness)
        Me.Controls.Add(Me.m_lblThickness)
        Me.Name = "OutlinedLineStyle"
        Me.Size = New System.Drawing.Size(352, 208)
        CType(Me.m_txtThickness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.m_txtBorder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

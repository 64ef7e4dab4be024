Partial Public MustInherit Class LineStyleBase
  Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code"

  'UserControl overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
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
  Private WithEvents m_lblColor As System.Windows.Forms.Label
  Friend WithEvents m_cmdColor As System.Windows.Forms.Button
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.m_lblThickness = New System.Windows.Forms.Label()
    Me.m_txtThickness = New System.Windows.Forms.NumericUpDown()
    Me.m_lblColor = New System.Windows.Forms.Label()
    Me.m_cmdColor = New System.Windows.Forms.Button()
    CType(Me.m_txtThickness, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'm_lblThickness
    '
    Me.m_lblThickness.Location = New System.Drawing.Point(0, 0)
    Me.m_lblThickness.Name = "m_lblThickness"
    Me.m_lblThickness.Size = New System.Drawing.Size(96, 16)
    Me.m_lblThickness.TabIndex = 0
    Me.m_lblThickness.Text = "&Thickness:"
    Me.m_lblThickness.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'm_txtThickness
    '
    Me.m_txtThickness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.m_txtThickness.Location = New System.Drawing.Point(104, 0)
    Me.m_txtThickness.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
    Me.m_txtThickness.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.m_txtThickness.Name = "m_txtThickness"
    Me.m_txtThickness.Size = New System.Drawing.Size(152, 20)
    Me.m_txtThickness.TabIndex = 1
    Me.m_txtThickness.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'm_lblColor
    '
    Me.m_lblColor.Location = New System.Drawing.Point(0, 24)
    Me.m_lblColor.Name = "m_lblColor"
    Me.m_lblColor.Size = New System.Drawing.Size(96, 16)
    Me.m_lblColor.TabIndex = 2
    Me.m_lblColor.Text = "&Color:"
    Me.m_lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'm_cmdColor
    '
    Me.m_cmdColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.m_cmdColor.BackColor = System.Drawing.Color.Black
    Me.m_cmdColor.Location = New System.Drawing.Point(104, 24)
    Me.m_cmdColor.Name = "m_cmdColor"
    Me.m_cmdColor.Size = New System.Drawing.Size(152, 20)
    Me.m_cmdColor.TabIndex = 3
    '
    'LineStyleBase
    '
    Me.AutoScroll = True
    Me.Controls.Add(Me.m_cmdColor)
    Me.Controls.Add(Me.m_lblColor)
    Me.Controls.Add(Me.m_txtThickness)
    Me.Controls.Add(Me.m_lblThickness)
    Me.Name = "LineStyleBase"
    Me.Size = New System.Drawing.Size(256, 120)
    CType(Me.m_txtThickness, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class

Partial Class ColorSectionEntryControl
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
    Friend WithEvents m_pbColor As System.Windows.Forms.PictureBox
    Friend WithEvents m_lblValue As System.Windows.Forms.TextBox
    Friend WithEvents m_txtCaption As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_pbColor = New System.Windows.Forms.PictureBox
        Me.m_lblValue = New System.Windows.Forms.TextBox
        Me.m_txtCaption = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'm_pbColor
        '
        Me.m_pbColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.m_pbColor.Location = New System.Drawing.Point(0, 0)
        Me.m_pbColor.Name = "m_pbColor"
        Me.m_pbColor.Size = New System.Drawing.Size(40, 20)
        Me.m_pbColor.TabIndex = 0
        Me.m_pbColor.TabStop = False
        '
        'm_lblValue
        '
        Me.m_lblValue.BackColor = System.Drawing.SystemColors.Control
        Me.m_lblValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_lblValue.Location = New System.Drawing.Point(48, 0)
        Me.m_lblValue.Name = "m_lblValue"
        Me.m_lblValue.ReadOnly = True
        Me.m_lblValue.Size = New System.Drawing.Size(80, 20)
        Me.m_lblValue.TabIndex = 1
        '
        'm_txtCaption
        '
        Me.m_txtCaption.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_txtCaption.Location = New System.Drawing.Point(136, 0)
        Me.m_txtCaption.Name = "m_txtCaption"
        Me.m_txtCaption.Size = New System.Drawing.Size(78, 20)
        Me.m_txtCaption.TabIndex = 2
        Me.m_txtCaption.Text = ""
        '
        'ColorSectionEntryControl
        '
        Me.Controls.Add(Me.m_txtCaption)
        Me.Controls.Add(Me.m_lblValue)
        Me.Controls.Add(Me.m_pbColor)
        Me.Name = "ColorSectionEntryControl"
        Me.Size = New System.Drawing.Size(216, 24)
        Me.ResumeLayout(False)

    End Sub

End Class

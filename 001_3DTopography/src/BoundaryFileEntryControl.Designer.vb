Partial Class BoundaryFileEntryControl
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

    Friend WithEvents m_pbStyle As System.Windows.Forms.PictureBox
    Friend WithEvents m_txtFilename As System.Windows.Forms.TextBox
    Friend WithEvents m_txtCaption As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_pbStyle = New System.Windows.Forms.PictureBox
        Me.m_txtFilename = New System.Windows.Forms.TextBox
        Me.m_txtCaption = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'm_pbStyle
        '
        Me.m_pbStyle.BackColor = System.Drawing.Color.White
        Me.m_pbStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.m_pbStyle.Location = New System.Drawing.Point(0, 0)
        Me.m_pbStyle.Name = "m_pbStyle"
        Me.m_pbStyle.Size = New System.Drawing.Size(40, 20)
        Me.m_pbStyle.TabIndex = 0
        Me.m_pbStyle.TabStop = False
        '
        'm_txtFilename
        '
        Me.m_txtFilename.BackColor = System.Drawing.SystemColors.Control
        Me.m_txtFilename.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_txtFilename.Location = New System.Drawing.Point(48, 0)
        Me.m_txtFilename.Name = "m_txtFilename"
        Me.m_txtFilename.ReadOnly = True
        Me.m_txtFilename.Size = New System.Drawing.Size(80, 13)
        Me.m_txtFilename.TabIndex = 1
        Me.m_txtFilename.Text = ""
        '
        'm_txtCaption
        '
        Me.m_txtCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtCaption.Location = New System.Drawing.Point(136, 0)
        Me.m_txtCaption.Name = "m_txtCaption"
        Me.m_txtCaption.Size = New System.Drawing.Size(206, 20)
        Me.m_txtCaption.TabIndex = 2
        Me.m_txtCaption.Text = ""
        '
        'BoundaryFileEntryControl
        '
        Me.Controls.Add(Me.m_txtCaption)
        Me.Controls.Add(Me.m_txtFilename)
        Me.Controls.Add(Me.m_pbStyle)
        Me.Name = "BoundaryFileEntryControl"
        Me.Size = New System.Drawing.Size(344, 24)
        Me.ResumeLayout(False)

    End Sub

End Class

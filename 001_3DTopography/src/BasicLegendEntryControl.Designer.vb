Partial Class BasicLegendEntryControl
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
    Private WithEvents m_txtText As System.Windows.Forms.TextBox
    Private WithEvents m_chkVisible As System.Windows.Forms.CheckBox
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_chkVisible = New System.Windows.Forms.CheckBox
        Me.m_txtText = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'm_chkVisible
        '
        Me.m_chkVisible.Location = New System.Drawing.Point(0, 0)
        Me.m_chkVisible.Name = "m_chkVisible"
        Me.m_chkVisible.Size = New System.Drawing.Size(16, 24)
        Me.m_chkVisible.TabIndex = 0
        Me.m_chkVisible.Text = "CheckBox1"
        '
        'm_txtText
        '
        Me.m_txtText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtText.Location = New System.Drawing.Point(24, 0)
        Me.m_txtText.Name = "m_txtText"
        Me.m_txtText.Size = New System.Drawing.Size(216, 20)
        Me.m_txtText.TabIndex = 1
        Me.m_txtText.Text = ""
        '
        'BasicLegendEntryControl
        '
        Me.Controls.Add(Me.m_txtText)
        Me.Controls.Add(Me.m_chkVisible)
        Me.Name = "BasicLegendEntryControl"
        Me.Size = New System.Drawing.Size(240, 24)
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class ModifyVisibleLegendControl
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
    Friend WithEvents m_chkVisible As System.Windows.Forms.CheckBox
    Friend WithEvents m_lblCaption As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_chkVisible = New System.Windows.Forms.CheckBox
        Me.m_lblCaption = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'm_chkVisible
        '
        Me.m_chkVisible.Location = New System.Drawing.Point(0, 0)
        Me.m_chkVisible.Name = "m_chkVisible"
        Me.m_chkVisible.Size = New System.Drawing.Size(16, 24)
        Me.m_chkVisible.TabIndex = 0
        '
        'm_lblCaption
        '
        Me.m_lblCaption.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_lblCaption.BackColor = System.Drawing.SystemColors.Control
        Me.m_lblCaption.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.m_lblCaption.Location = New System.Drawing.Point(24, 8)
        Me.m_lblCaption.Name = "m_lblCaption"
        Me.m_lblCaption.ReadOnly = True
        Me.m_lblCaption.Size = New System.Drawing.Size(240, 13)
        Me.m_lblCaption.TabIndex = 1
        Me.m_lblCaption.Text = ""
        '
        'ModifyVisibleLegendControl
        '
        Me.Controls.Add(Me.m_lblCaption)
        Me.Controls.Add(Me.m_chkVisible)
        Me.Name = "ModifyVisibleLegendControl"
        Me.Size = New System.Drawing.Size(264, 24)
        Me.ResumeLayout(False)

    End Sub

End Class

Partial Class NumericalScroll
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
    Private WithEvents m_bigDown As System.Windows.Forms.Button
    Private WithEvents m_down As System.Windows.Forms.Button
    Private WithEvents m_val As System.Windows.Forms.TextBox
    Private WithEvents m_up As System.Windows.Forms.Button
    Private WithEvents m_bigUp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_bigDown = New System.Windows.Forms.Button
        Me.m_down = New System.Windows.Forms.Button
        Me.m_val = New System.Windows.Forms.TextBox
        Me.m_up = New System.Windows.Forms.Button
        Me.m_bigUp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'm_bigDown
        '
        Me.m_bigDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.m_bigDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_bigDown.Location = New System.Drawing.Point(0, 0)
        Me.m_bigDown.Name = "m_bigDown"
        Me.m_bigDown.Size = New System.Drawing.Size(24, 20)
        Me.m_bigDown.TabIndex = 0
        Me.m_bigDown.Text = "<"
        '
        'm_down
        '
        Me.m_down.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.m_down.Location = New System.Drawing.Point(24, 0)
        Me.m_down.Name = "m_down"
        Me.m_down.Size = New System.Drawing.Size(24, 20)
        Me.m_down.TabIndex = 1
        Me.m_down.Text = "<"
        '
        'm_val
        '
        Me.m_val.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.m_val.Location = New System.Drawing.Point(48, 0)
        Me.m_val.Name = "m_val"
        Me.m_val.Size = New System.Drawing.Size(80, 20)
        Me.m_val.TabIndex = 2
        Me.m_val.Text = "0"
        Me.m_val.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'm_up
        '
        Me.m_up.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_up.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.m_up.Location = New System.Drawing.Point(128, 0)
        Me.m_up.Name = "m_up"
        Me.m_up.Size = New System.Drawing.Size(24, 20)
        Me.m_up.TabIndex = 3
        Me.m_up.Text = ">"
        '
        'm_bigUp
        '
        Me.m_bigUp.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.m_bigUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.m_bigUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_bigUp.Location = New System.Drawing.Point(152, 0)
        Me.m_bigUp.Name = "m_bigUp"
        Me.m_bigUp.Size = New System.Drawing.Size(24, 20)
        Me.m_bigUp.TabIndex = 4
        Me.m_bigUp.Text = ">"
        '
        'NumericalScroll
        '
        Me.Controls.Add(Me.m_bigUp)
        Me.Controls.Add(Me.m_up)
        Me.Controls.Add(Me.m_val)
        Me.Controls.Add(Me.m_down)
        Me.Controls.Add(Me.m_bigDown)
        Me.Name = "NumericalScroll"
        Me.Size = New System.Drawing.Size(176, 24)
        Me.ResumeLayout(False)

    End Sub

End Class

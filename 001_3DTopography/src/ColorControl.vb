Public Class ColorControl
    Implements LegendEntry

    '--- delegate declarations ---
    Public Delegate Sub changedCallBack(ByVal sender As Object, ByVal args As EventArgs)
    Public Delegate Sub deletedCallBack(ByVal sender As Object, ByVal args As EventArgs)
    Public Delegate Sub legendChangedCallback(ByVal sender As Object, ByVal args As EventArgs)
    '---------

    '--- member items ---
    Private m_legendEdit As ColorSectionEntryControl
    Private m_value As Single
    Private m_color As Color = Color.Red
    Private WithEvents m_txtValue As TextBox
    Private WithEvents m_picColor As PictureBox
    Private WithEvents m_cmdDelete As Button
    Private m_enableDelete As Boolean = True
    Private m_legendText As String
    Private m_changedDelegate As changedCallBack
    Private m_deletedDelegate As deletedCallBack
    Private m_legendDelegate As legendChangedCallback
    Private m_ignoreEvents As Boolean = False
    Private m_autoChangeLegendText As Boolean = True
    '---------

    '--- constructor ---
    Public Sub New(Optional ByVal legendDelegate As legendChangedCallback = Nothing, _
                    Optional ByVal changedDelegate As changedCallBack = Nothing, _
                    Optional ByVal deletedDelegate As deletedCallBack = Nothing)
        Me.m_legendDelegate = legendDelegate
        Me.m_changedDelegate = changedDelegate
        Me.m_deletedDelegate = deletedDelegate
        ' Created here so refreshGUI in the setters always has a target, even before the row is
        ' placed in a container.
        Me.m_legendEdit = New ColorSectionEntryControl(Me)
    End Sub

    ''' <summary>
    ''' Compares the other value to this one, so sorting puts larger values first. With this value 5
    ''' and the other 10, 10.CompareTo(5) is 1, so this row sorts after the other. A null or
    ''' non-ColorControl argument throws.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        'sanity check
        If obj Is Nothing Then Throw New InvalidOperationException

        'get the color we are to compare to
        If Not (TypeOf obj Is ColorControl) Then Throw New System.InvalidOperationException

        'return the comparison of the values
        Return CType(obj, ColorControl).m_value.CompareTo(m_value)

    End Function
    '---------

    '--- member functions ---
    Public Sub addToContainer(ByVal container As Control)

        'sanity checks
        If Not (Me.m_txtValue Is Nothing) Or Not (Me.m_picColor Is Nothing) Or Not (Me.m_cmdDelete Is Nothing) Then Throw New InvalidOperationException

        'set the ignore events flag
        m_ignoreEvents = True

        'set up the delete button
        Me.m_cmdDelete = New Button
        ' A row can be in only one container at a time, and adding it twice throws. Setting Text
        ' and BackColor on the new controls fires their handlers; m_ignoreEvents, set above, stops
        ' them storing values or raising changed.
        Me.m_cmdDelete.Enabled = Me.m_enableDelete
        Me.m_cmdDelete.Text = "X"
        Me.m_cmdDelete.Size = New Size(21, 21)
        ' The row is laid out right to left: the 21-wide delete button at the right edge, the
        ' 42-wide swatch to its left, and the textbox filling the rest (width minus 63). In a
        ' 200-wide container the button is at 179, the swatch at 137, and the textbox is 137 wide.
        Me.m_cmdDelete.Location = New Point(container.Width - 21, 0)
        Me.m_cmdDelete.Anchor = AnchorStyles.Right Or AnchorStyles.Top

        'set up the color control
        Me.m_picColor = New PictureBox
        Me.m_picColor.BackColor = Me.m_color
        Me.m_picColor.BorderStyle = BorderStyle.Fixed3D
        Me.m_picColor.Size = New Size(42, 21)
        ' The single-integer Point constructor takes X from the low 16 bits and Y from the high
        ' 16, so Y is 0 here.
        Me.m_picColor.Location = New Point(m_cmdDelete.Left - 42)
        Me.m_picColor.Anchor = AnchorStyles.Right Or AnchorStyles.Top

        'set up the value textbox
        Me.m_txtValue = New TextBox
        Me.m_txtValue.Text = Me.m_value.ToString
        Me.m_txtValue.Size = New Size(container.Width - 63, 21)
        Me.m_txtValue.Location = New Point(0, 0)
        Me.m_txtValue.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top

        'add the controls to the container
        container.Controls.AddRange(New Control() {Me.m_txtValue, Me.m_picColor, Me.m_cmdDelete})

        'set events flag
        m_ignoreEvents = False

    End Sub

    ''' <summary>
    ''' Throws if the row is not in a container. The fields are cleared afterwards, so the row can
    ''' be added again.
    ''' </summary>
    Public Sub removeFromContainer(ByVal container As Control)

        'sanity check
        If Me.m_txtValue Is Nothing Or Me.m_picColor Is Nothing Or Me.m_cmdDelete Is Nothing Then Throw New InvalidOperationException

        'set the visible flag of the controls to false
        Me.m_txtValue.Visible = False
        Me.m_picColor.Visible = False
        Me.m_cmdDelete.Visible = False

        'remove the controls from the list and the container
        container.Controls.Remove(Me.m_txtValue)
        container.Controls.Remove(Me.m_picColor)
        container.Controls.Remove(Me.m_cmdDelete)

        'dispose of the controls
        Me.m_txtValue.Dispose()
        Me.m_picColor.Dispose()
        Me.m_cmdDelete.Dispose()

        'set to null
        Me.m_txtValue = Nothing
        Me.m_picColor = Nothing
        Me.m_cmdDelete = Nothing

        'collect garbage
        System.GC.Collect()

    End Sub
    '---------

    '--- properties ---
    Public ReadOnly Property height() As Integer
        Get

            'sanity check
            If Me.m_txtValue Is Nothing Then Throw New InvalidOperationException

            ' Only valid while the row is in a container.
            Return Me.m_txtValue.Height
        End Get
    End Property

    Public Property top() As Integer
        Get

            'sanity check
            If Me.m_txtValue Is Nothing Then Throw New InvalidOperationException

            Return Me.m_txtValue.Top
        End Get
        Set(ByVal Value As Integer)

            'sanity check
            If Me.m_txtValue Is Nothing Then Throw New InvalidOperationException

            Me.m_txtValue.Top = Value
            Me.m_picColor.Top = Value
            Me.m_cmdDelete.Top = Value
        End Set
    End Property

    Public Property enableDelete() As Boolean
        Get
            Return m_enableDelete
        End Get
        Set(ByVal Value As Boolean)
            m_enableDelete = Value
            ' May be set before addToContainer; the stored flag is applied when the button is
            ' created.
            If Not (m_cmdDelete Is Nothing) Then
                m_cmdDelete.Enabled = Value
            End If
        End Set
    End Property

    Public Property value() As Single
        Get
            Return m_value
        End Get
        Set(ByVal Value As Single)
            ' Order matters: store, refresh the legend editor, tell the owner (which may re-sort),
            ' then push the value into the textbox through update. The owner is told even when the
            ' value is unchanged.
            m_value = Value

            m_legendEdit.refreshGUI()

            changed()
            update()
        End Set
    End Property

    Public Property color() As Color
        Get
            Return m_color
        End Get
        Set(ByVal Value As Color)
            m_color = Value

            m_legendEdit.refreshGUI()

            changed()
            update()
        End Set
    End Property
    '---------

    '--- member functions ---
    Private Sub changed()
        If Not (m_changedDelegate Is Nothing) Then
            m_changedDelegate(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs under m_ignoreEvents so the TextChanged and BackColorChanged handlers neither store the
    ''' value back nor raise changed again.
    ''' </summary>
    Private Sub update()

        'set ignore events flag
        m_ignoreEvents = True

        'update the color and the value
        If Not m_txtValue Is Nothing Then
            Me.m_txtValue.Text = m_value.ToString
        End If
        If Not m_picColor Is Nothing Then
            Me.m_picColor.BackColor = m_color
        End If

        'clear ignore events flag
        m_ignoreEvents = False

    End Sub
    '---------

    '--- member handlers ---
    Private Sub m_cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_cmdDelete.Click

        'invoke the callback delegate if we can
        If Not m_ignoreEvents And Not m_deletedDelegate Is Nothing Then
            'call the delete function
            m_deletedDelegate(Me, Nothing)
        End If

    End Sub

    Private Sub m_picColor_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_picColor.BackColorChanged

        'store the new value
        If Not m_ignoreEvents Then
            ' A colour picked in the dialog reaches m_color this way: the dialog result is written
            ' to BackColor and handled here.
            m_color = m_picColor.BackColor
            m_legendEdit.refreshGUI()

            changed()
        End If

    End Sub

    Private Sub m_picColor_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_picColor.DoubleClick

        'make a color chooser dialog box
        If Not m_ignoreEvents Then
            Dim c As New SWColorChooser.ColorPicker
            c.color = m_picColor.BackColor

            'invoke the dialog
            If c.showDialog() = DialogResult.OK Then
                ' Only an OK result changes the colour.
                m_picColor.BackColor = c.color
            End If
        End If

    End Sub

    ''' <summary>
    ''' Invalid text only marks the box red; m_value keeps its last valid value.
    ''' </summary>
    Private Sub m_txtValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtValue.TextChanged
        'check if the string is a single by putting on the background of the textbox
        If IsSingle(m_txtValue.Text) Then

            'input is valid, set background to white and text to black
            m_txtValue.BackColor = SystemColors.Window
            m_txtValue.ForeColor = SystemColors.WindowText

            'set the value if we are not setting via an update
            If Not m_ignoreEvents Then
                ' Text written by update is only validated, not stored again. A typed value
                ' re-sorts the list through the owner, so the row may move while typing.
                m_value = Me.m_txtValue.Text
                m_legendEdit.refreshGUI()
                Me.changed()
            End If
        Else
            'invalid input, set background to red and text to white
            m_txtValue.BackColor = Color.Red
            m_txtValue.ForeColor = Color.White
        End If
    End Sub
    '---------

    '--- LegendEntry functions ---
    Public Sub draw(ByVal region As System.Drawing.Rectangle, ByVal g As System.Drawing.Graphics, ByVal l As Legend) Implements LegendEntry.draw

        'set the drawing rectangle
        With l.drawSettings
            ' The sample is centred vertically using integer division: a region top of 10 and
            ' height of 30 with a sample height of 12 give a top of 19. The caption starts at the
            ' region top and is not centred.
            Dim colorRect As Rectangle = New Rectangle(region.Left, _
                                                        region.Top + (region.Height \ 2) - (.sampleSize.Height \ 2), _
                                                        .sampleSize.Width, _
                                                        .sampleSize.Height)

            'draw the color rectangle
            Using fillBrush As New SolidBrush(Me.m_color)
                g.FillRectangle(fillBrush, colorRect)
            End Using
            Using borderPen As New Pen(.sampleBorderColor)
                g.DrawRectangle(borderPen, colorRect)
            End Using

            'draw the associated string right after the colored rectangle
            g.DrawString(Me.legendString, .smallFont, Brushes.Black, region.Left + .sampleSize.Width + .padding, region.Top)
        End With

    End Sub

    ''' <summary>
    ''' Width is sample width, padding and text width rounded up; height is the larger of sample and
    ''' text. A 16 by 12 sample, padding 4 and text of 50.3 by 13.2 give 70 by 14.
    ''' </summary>
    Public Overloads ReadOnly Property minimumSize(ByVal g As System.Drawing.Graphics, ByVal l As Legend) As System.Drawing.Size Implements LegendEntry.minimumSize
        Get

            'calculate the minimum size of this item
            With l.drawSettings
                Dim thisSize As Size
                With g.MeasureString(Me.legendString, .smallFont)
                    thisSize = New Size(Math.Ceiling(.Width), Math.Ceiling(.Height))
                End With

                'set the minimum size
                Dim setSize As New Size(.sampleSize.Width + .padding + thisSize.Width, Math.Max(.sampleSize.Height, thisSize.Height))

                Return setSize
            End With

        End Get
    End Property

    Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
        Get
            Return "Coloring"
        End Get
    End Property

    Public Property autoDraw() As Boolean
        Get
            Return m_autoChangeLegendText
        End Get
        Set(ByVal Value As Boolean)
            'automatic value
            m_autoChangeLegendText = Value

            'refresh the gui if need be
            m_legendEdit.refreshGUI()
        End Set
    End Property

    Public Property legendString() As String
        Get
            'if we have automatic string, set it here
            If m_autoChangeLegendText Then
                ' While automatic, the getter rewrites the stored text from the value with
                ' thousands separators and three decimals, so 1234.5 gives "1,234.500".
                m_legendText = Format(m_value, "#,##0.000")
            End If

            'return the legend text
            Return m_legendText
        End Get
        Set(ByVal Value As String)
            'set the legend text
            m_legendText = Value
            ' Any assignment turns automatic text off; set autoDraw afterwards to turn it back on.
            m_autoChangeLegendText = False

            'update the gui
            m_legendEdit.refreshGUI()

            'fire off the changed call
            If Not m_legendDelegate Is Nothing Then
                ' Only the setter raises the legend callback; automatic text follows value changes
                ' through the changed callback instead.
                m_legendDelegate(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
        Get
            Return m_legendEdit
        End Get
    End Property

    Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
        Get
            Return True
        End Get
    End Property
    '---------

End Class

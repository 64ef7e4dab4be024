Public Class PickLineStyle
    Inherits System.Windows.Forms.Form


#Region "Code to manage a list of all (prototype) line styles"
    ' Note that I could set the array initially when I declare it but
    ' then these LineStyle objects would forever be around taking up
    ' memory.  I'd like to wait until I actually need it and then create
    ' on the fly.  If people don't use it no need to take up memory creating
    ' it.
    Private Shared ms_styles As New ArrayList

    ''' <summary>
    ''' Registers the default prototypes once, before any shared member is used. The order here is
    ''' the order of the style combo, and styles(0), the first choice in a new dialog, is
    ''' NormalLineStyle.
    ''' </summary>
    Shared Sub New()
        addStyle(New NormalLineStyle)
        addStyle(New DottedLineStyle)
        addStyle(New DashedLineStyle)
        addStyle(New DashDottedLineStyle)
        addStyle(New DashDotDottedLineStyle)
        addStyle(New OutlinedLineStyle)
    End Sub

    ' Registers a line style.  Line styles must by registered
    ' before they can be constructed.  This is done automatically
    ' for all the default line styles.
    Public Shared Sub addStyle(ByVal style As LineStyle)
        If style Is Nothing Then Throw New ArgumentNullException
        ' Duplicate types are not rejected. Lookups by type (restoreStyle, selectPrototype) use
        ' the first registered instance of a type.
        ms_styles.Add(style)
    End Sub

    ' Returns an array of LineStyles which can be done
    Public Shared ReadOnly Property styles() As LineStyle()
        Get
            ' ToArray builds a new array, so changing the returned array does not change the
            ' registry.
            Return DirectCast(ms_styles.ToArray(GetType(LineStyle)), LineStyle())
        End Get
    End Property

    ' Returns a LineStyle object of the appropriate type with the 
    ' specified Snapshot information applied
    Public Shared Function restoreStyle(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        If snapshot Is Nothing Then Throw New ArgumentNullException
        Dim style As LineStyle
        For Each style In ms_styles
            ' Matches the exact runtime type, not subclasses. Nothing is returned when no
            ' prototype of that type is registered.
            If style.GetType.Equals(snapshot.parentType) Then
                restoreStyle = style.procreate(snapshot)
                Exit Function
            End If
        Next
        Return Nothing
    End Function

    ' Returns a LineStyle object of the appropriate type with the
    ' specifed Template information appled
    Public Shared Function restoreStyle(ByVal template As LineStyle.TemplateString) As LineStyle
        If template Is Nothing Then Throw New ArgumentNullException
        Dim style As LineStyle
        For Each style In ms_styles
            ' Compares the namespace-qualified type name without regard to case, so
            ' "LineStyles.DottedLineStyle" matches "lineStyles.dottedlinestyle".
            If style.GetType.ToString.ToLower = template.typeName.ToLower Then
                restoreStyle = style.procreate(template)
                Exit Function
            End If
        Next
        Return Nothing
    End Function
#End Region


    Public Sub New(Optional ByVal dialogOwner As System.Windows.Forms.Form = Nothing)
        MyBase.New()

        InitializeComponent()

        If dialogOwner Is Nothing Then
            ' With no owner given, the dialog itself is handed to the configuration controls.
            m_owner = Me
        Else
            m_owner = dialogOwner
        End If

        ' Sized once to the 80x80 preview box. The box is not anchored, so its size stays fixed
        ' when the dialog resizes.
        m_preview = New Bitmap(m_pbPreview.Width, m_pbPreview.Height)
        m_pbPreview.Image = m_preview

        ' Setup the style selection box
        m_cboStyle.Items.Clear()
        m_cboStyle.Items.AddRange(ms_styles.ToArray)
        ' A fresh instance made from the first registered prototype becomes the first current style.
        currentStyle = styles(0).procreate

    End Sub

    Private WithEvents m_curStyle As LineStyle

    ' The user can switch between these two using the style selector box
    ' So when they pick an entirely different style the case can be 
    ' handled internally (by calling CurrentStyle)
    Public Property currentStyle() As LineStyle
        Get
            Return m_curStyle
        End Get
        Set(ByVal newStyle As LineStyle)
            If newStyle Is Nothing Then Throw New ArgumentNullException
            ' A style of an unregistered type is added to the registry and the combo so it can be
            ' selected.
            checkExists(newStyle)

            ' Out with the old (contol...)
            If Not m_curStyle Is Nothing Then clearConfig()

            ' In with the new
            m_curStyle = newStyle
            setupConfig()
            preview()

            ' Must run after m_curStyle is set. The SelectedIndexChanged this raises then sees
            ' matching types in styleChange and leaves the style alone.
            selectPrototype(m_curStyle)
        End Set
    End Property

    ' Sets the combo the the specified style
    ' Makes no changes if it is already set
    Private Sub selectPrototype(ByVal style As LineStyle)
        Dim i As Integer
        Dim styleType As Type = style.GetType
        For i = 0 To m_cboStyle.Items.Count - 1
            If m_cboStyle.Items(i).GetType.Equals(styleType) Then
                ' Returning early avoids raising SelectedIndexChanged again.
                If m_cboStyle.SelectedIndex = i Then Exit Sub
                m_cboStyle.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

    ' Makes sure this style is a member of the known styles!
    Private Sub checkExists(ByVal style As LineStyle)
        Dim styleType As Type = style.GetType
        Dim temp As LineStyle
        For Each temp In ms_styles
            If temp.GetType.Equals(styleType) Then Exit Sub ' Already there
        Next

        ' Add it to the list
        ms_styles.Add(style)
        ' Later dialogs fill their combos from ms_styles, so they will list this style too.
        m_cboStyle.Items.Add(style)
    End Sub

    ' Erases the settings from the current configurator control
    Private Sub clearConfig()
        While m_pnlConfigure.Controls.Count > 0
            m_pnlConfigure.Controls(0).Dispose()
        End While
    End Sub

    ' Readies the style's configurator control
    Private Sub setupConfig()
        ' Passes the dialog's column layout so the configurator lines up with the label and combo.
        ' With the designer sizes this gives 72 and 176 - 96 = 80.
        m_curStyle.configCol1Width = m_lblStyle.Width
        m_curStyle.configCol2Left = m_cboStyle.Left - m_lblStyle.Left
        Dim configControl As Control = m_curStyle.configurationControl(m_owner)
        configControl.Dock = DockStyle.Fill
        m_pnlConfigure.Controls.Add(configControl)
    End Sub

    Private m_owner As Form
    Private m_preview As Bitmap
    ' Displays the current style in the preview window
    Private Sub preview()
        If m_curStyle Is Nothing Then Exit Sub

        ' Make sure we get the freshest rendition of our style
        With m_pbPreview
            ' The image is detached while the bitmap is redrawn and then reassigned, so the box
            ' shows the new drawing.
            .Image = Nothing

            Dim g As Graphics = Graphics.FromImage(m_preview)
            g.Clear(Color.White)
            ' Draws a diagonal from the top-left corner to the bottom-right corner of the box.
            m_curStyle.drawLine(g, New PointF(0, 0), New PointF(.Width, .Height))
            g.Dispose()
            g = Nothing
            .Image = m_preview
        End With
    End Sub

    Private Sub repaint(ByVal sender As Object, ByVal args As PaintEventArgs)
        preview()
    End Sub

    Private Sub styleChange(ByVal sender As Object, ByVal args As EventArgs) Handles m_cboStyle.SelectedIndexChanged
        ' Only a change of type replaces the style. The new instance comes from the parameterless
        ' procreate, so it has that type's default settings, not the old ones.
        If Not m_cboStyle.SelectedItem.GetType.Equals(m_curStyle.GetType) Then
            currentStyle = DirectCast(m_cboStyle.SelectedItem, LineStyle).procreate
        End If
    End Sub

    ' A property of the current style has been changed
    Private Sub styleConfigChanged(ByVal sender As Object, ByVal args As EventArgs) Handles m_curStyle.settingsChanged
        ' WithEvents moves this handler to each new m_curStyle, so only the current style triggers
        ' a redraw.
        preview()
    End Sub

End Class

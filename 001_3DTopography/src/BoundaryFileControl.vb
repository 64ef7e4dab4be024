Option Strict On
Option Explicit On
Imports System.Drawing

''' <summary>
''' One boundary file: its loaded lines, line style and legend caption, plus a panel row made of a
''' filename box, a style preview and a delete button. The row exists only between addToContainer
''' and removeFromContainer, while the data lives as long as the object.
''' </summary>
Public Class BoundaryFileControl
    Implements LegendEntry
    Implements IComparable
    Private WithEvents m_picColor As Windows.Forms.PictureBox
    Private WithEvents m_cmdDelete As Windows.Forms.Button
    Private m_lblFilename As Windows.Forms.TextBox
    Private m_legendEdit As BoundaryFileEntryControl

    Private m_style As LineStyles.LineStyle
    Private m_filename As String
    ''' <summary>
    ''' Lines read from the file in geographic coordinates; draw converts them to pixels on every
    ''' call.
    ''' </summary>
    Private m_data As New ArrayList

    Private m_legendCaption As String
    ''' <summary>
    ''' While True, the caption follows fileTitle. Any explicit caption turns this off for good.
    ''' </summary>
    Private m_autoChangeLegendCaption As Boolean = True

    Private m_changedDelegate As changedCallback
    Private m_deletedDelegate As deletedCallback
    Private m_legendDelegate As legendChangeCallback

    ' Whether we should ignore events.  We don't want stuff to occur while we're
    ' rearranging ourselves for example!
    Private m_ignoreEvents As Boolean = False

    ' Whether we are restoring, in which case we're part of a snapshot and not
    ' linked to some larger BoundaryFileList.  (Because of the way this works,
    ' further modifications and snapshots of us are no different from normal.)
    Private m_fromSaved As Boolean

    ' Owner of any LineStyles that we might spawn.
    Private m_owner As Windows.Forms.Form

    ' This class is not quite "stateful"... but it almost is.  You can apply
    ' a snapshot to a previously undefined BoundaryFileControl.  The big advantage
    ' of doing this kind of bullshit is that it is not necessary to add an "empty"
    ' BoundaryFileControl to the screen for restoring purposes.
    <Serializable()> Public Class Snapshot
        Private m_filename As String
        Private m_lineStyle As LineStyles.LineStyle.Snapshot
        Private m_data As ArrayList
        Private m_legendString As String
        Private m_autoMakeString As Boolean

        ' Make a new Snapshot of a BoundaryFileControl
        Public Sub New(ByVal bfc As BoundaryFileControl)
            m_filename = bfc.filename
            m_lineStyle = bfc.m_style.getSnapshot
            ' The line list is shared with the control rather than copied, so restoring never
            ' reads the file again.
            m_data = bfc.m_data
            m_legendString = bfc.m_legendCaption
            m_autoMakeString = bfc.m_autoChangeLegendCaption
        End Sub

        ' Apply a Snapshot to an existing BoundaryFileControl
        Public Sub applyTo(ByVal control As BoundaryFileControl)
            ' Marks the control as restored, which adds " (Saved)" to its filename box.
            control.m_fromSaved = True

            control.m_filename = m_filename
            control.m_style = LineStyles.PickLineStyle.restoreStyle(m_lineStyle)
            control.m_data = m_data
            control.m_legendCaption = m_legendString
            control.m_autoChangeLegendCaption = m_autoMakeString
        End Sub
    End Class

    Public Delegate Sub changedCallback(ByVal sender As Object, ByVal args As EventArgs)
    Public Delegate Sub deletedCallback(ByVal sender As Object, ByVal args As EventArgs)
    Public Delegate Sub legendChangeCallback(ByVal sender As Object, ByVal args As EventArgs)

    Public Sub New(ByVal snapshot As Snapshot, ByVal owner As Windows.Forms.Form, _
        Optional ByVal legendDelegate As legendChangeCallback = Nothing, _
        Optional ByVal changedDelegate As changedCallback = Nothing, _
        Optional ByVal deletedDelegate As deletedCallback = Nothing)

        ' Only the snapshot and the owner are checked. Any delegate may be Nothing, in which case
        ' that notification is skipped.
        If snapshot Is Nothing Or owner Is Nothing Then Throw New ArgumentNullException

        m_owner = owner

        ' Restore the current file control to the snapshot state
        snapshot.applyTo(Me)

        ' Set the callback delegates
        m_legendDelegate = legendDelegate
        m_changedDelegate = changedDelegate
        m_deletedDelegate = deletedDelegate

        ' Then make the legendEdit.
        m_legendEdit = New BoundaryFileEntryControl(Me)
    End Sub

    Public Sub New(ByVal filename As String, ByVal style As LineStyles.LineStyle, ByVal legendOverrideString As String, ByVal owner As Windows.Forms.Form, _
        Optional ByVal legendDelegate As legendChangeCallback = Nothing, _
        Optional ByVal changedDelegate As changedCallback = Nothing, _
        Optional ByVal deletedDelegate As deletedCallback = Nothing)

        ' The chained constructor reads the file first. The override caption is applied afterwards
        ' and pins the caption so it no longer follows the filename.
        Me.New(filename, style, owner, legendDelegate, changedDelegate, deletedDelegate)

        m_legendCaption = legendOverrideString
        m_autoChangeLegendCaption = False
    End Sub

    Public Sub New(ByVal filename As String, ByVal owner As Windows.Forms.Form, _
        Optional ByVal legendDelegate As legendChangeCallback = Nothing, _
        Optional ByVal changedDelegate As changedCallback = Nothing, _
        Optional ByVal deletedDelegate As deletedCallback = Nothing)

        Me.New(filename, LineStyles.PickLineStyle.styles(0).procreate, owner, legendDelegate, changedDelegate, deletedDelegate)
    End Sub

    ' Return whether we were invoked to restore a previous snapshot.
    Public ReadOnly Property fromSaved() As Boolean
        Get
            Return m_fromSaved
        End Get
    End Property

    Public Sub New(ByVal filename As String, ByVal style As LineStyles.LineStyle, ByVal owner As Windows.Forms.Form, _
        Optional ByVal legendDelegate As legendChangeCallback = Nothing, _
        Optional ByVal changedDelegate As changedCallback = Nothing, _
        Optional ByVal deletedDelegate As deletedCallback = Nothing)
        If owner Is Nothing Then Throw New ArgumentNullException

        m_owner = owner

        ' Initialize basic elements
        m_style = style
        m_filename = filename

        ' Set the callback delegates
        m_legendDelegate = legendDelegate
        m_changedDelegate = changedDelegate
        m_deletedDelegate = deletedDelegate

        ' Then make the legendEdit.
        m_legendEdit = New BoundaryFileEntryControl(Me)

        ' Load the boundary file data
        Dim stream As New BoundaryFileStream(filename)
        Dim line As LineStream.Line
        ' Reads until getNext returns Nothing. A file with no lines leaves m_data empty, and draw
        ' then draws nothing.
        Do
            line = stream.getNext
            If Not line Is Nothing Then m_data.Add(line)
        Loop Until line Is Nothing
    End Sub

    ' Add the visual representation of the BoundaryFileControl to a given container, and dock it
    ' so that it will expand with the container.
    Public Sub addToContainer(ByVal container As Windows.Forms.Control)
        ' If we already have visual representation, ABEND!
        If Not m_lblFilename Is Nothing Or Not m_picColor Is Nothing Or Not m_cmdDelete Is Nothing Then Throw New InvalidOperationException

        m_ignoreEvents = True   ' Ignore events during control of the widgets.

        ' Create and format the delete button.
        m_cmdDelete = New Windows.Forms.Button
        m_cmdDelete.Text = "X"
        m_cmdDelete.Size = New System.Drawing.Size(21, 21)
        ' For example, in a 200-wide container the delete button sits at x 179 and the preview at
        ' 137, and the filename box spans 0 to 137.
        m_cmdDelete.Location = New System.Drawing.Point(container.Width - 21, 0)
        m_cmdDelete.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right

        ' Create and format the line preview box.
        m_picColor = New Windows.Forms.PictureBox
        m_picColor.BackColor = Color.White
        m_picColor.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        m_picColor.Size = New System.Drawing.Size(42, 21)
        ' The single-integer Point constructor takes x from the low 16 bits and y from the high 16
        ' bits, so a value from 0 to 65535 gives (value, 0).
        m_picColor.Location = New System.Drawing.Point(m_cmdDelete.Left - 42)
        m_picColor.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right

        ' This function makes and sets the image in the picture box.
        makePreview()

        ' Create and format the filename display.
        m_lblFilename = New Windows.Forms.TextBox
        If m_fromSaved Then
            m_lblFilename.Text = m_filename & " (Saved)"
        Else
            m_lblFilename.Text = m_filename
        End If
        m_lblFilename.BackColor = SystemColors.Control
        m_lblFilename.BorderStyle = Windows.Forms.BorderStyle.None
        m_lblFilename.ReadOnly = True
        ' Leaves 63 pixels on the right for the 42-wide preview and the 21-wide delete button.
        m_lblFilename.Size = New System.Drawing.Size(container.Width - 21 * 3, 21)
        m_lblFilename.Location = New System.Drawing.Point(0, 0)
        m_lblFilename.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right

        ' Add the three elements of the filename chooser to the container
        container.Controls.AddRange(New Windows.Forms.Control() {m_lblFilename, m_picColor, m_cmdDelete})

        m_ignoreEvents = False
    End Sub

    ' Remove all visual representation of the BoundaryFileControl from a given container.
    Public Sub removeFromContainer(ByVal container As Windows.Forms.Control)
        ' Throws unless the widgets are currently shown.
        If m_lblFilename Is Nothing Or m_picColor Is Nothing Or m_cmdDelete Is Nothing Then Throw New InvalidOperationException

        ' Remove the existing visual representation from the BoundaryModChooser

        m_lblFilename.Visible = False
        m_picColor.Visible = False
        m_cmdDelete.Visible = False

        container.Controls.Remove(m_lblFilename)
        container.Controls.Remove(m_picColor)
        container.Controls.Remove(m_cmdDelete)

        ' Cleared so addToContainer may run again; height and top throw until it does.
        m_lblFilename = Nothing
        m_picColor = Nothing
        m_cmdDelete = Nothing
    End Sub

    ' Return the one-line height of this control.  It is anticipated that the 
    ' caller will provide a certain amount of vertical spacing between controls.
    Public ReadOnly Property height() As Integer
        Get
            ' All three widgets are created and cleared together, so checking one stands for all.
            ' The value returned is the preview height, 21.
            If m_lblFilename Is Nothing Then Throw New InvalidOperationException

            Return m_picColor.Height
        End Get
    End Property

    ' Set/get the top of the filename chooser.
    Public Property top() As Integer
        Get
            If m_lblFilename Is Nothing Then Throw New InvalidOperationException

            Return m_lblFilename.Top
        End Get
        Set(ByVal Value As Integer)
            If m_lblFilename Is Nothing Then Throw New InvalidOperationException

            m_lblFilename.Top = Value
            m_picColor.Top = Value
            m_cmdDelete.Top = Value
        End Set
    End Property

    ' Function: public property filename
    ' Abstract: Returns what file is being used for this BoundaryFileControl.  Read-only!
    Public ReadOnly Property filename() As String
        Get
            Return m_filename
        End Get
    End Property

    ' Function: public property style()
    ' Abstract: Gets or sets the LineStyle used for drawing this BoundaryFileControl.
    Public Property style() As LineStyles.LineStyle
        Get
            Return m_style
        End Get
        Set(ByVal Value As LineStyles.LineStyle)
            m_style = Value
            ' The preview is redrawn only while the row is shown; the new style still applies to
            ' the map.
            If Not m_picColor Is Nothing Then makePreview()
            ' Notifies the list even while m_ignoreEvents is set.
            changed()
        End Set
    End Property

    ' Tell the BoundaryFileList that the styling for this BoundaryFileControl
    ' has changed.  Caller must check for the m_ignoreEvents.
    Private Sub changed()
        m_legendEdit.refreshGUI()
        If Not m_changedDelegate Is Nothing Then m_changedDelegate(Me, Nothing)
    End Sub

    ' Function: private sub m_cmdDelete_Click(Object,EventArgs) handles m_cmdDelete.Click
    ' Abstract: Handle the user pressing the "X" button next to the boundary file path.
    Private Sub m_cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_cmdDelete.Click
        If Not m_ignoreEvents And Not m_deletedDelegate Is Nothing Then m_deletedDelegate(Me, Nothing)
    End Sub

    ' Function: private sub m_picColor_DoubleClick(Object,EventArgs) handles m_picColor.DoubleClick
    ' Abstract: Let user change color of line on the map.
    Private Sub m_picColor_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_picColor.DoubleClick
        If m_ignoreEvents Then Exit Sub

        Dim styler As New LineStyles.PickLineStyle(Nothing)
        styler.currentStyle = LineStyles.PickLineStyle.restoreStyle(m_style.getSnapshot)
        If styler.ShowDialog(m_owner) = Windows.Forms.DialogResult.OK Then
            ' The style is replaced only on OK; cancelling leaves both the line and the preview
            ' unchanged.
            m_style = styler.currentStyle
            makePreview()
            changed()
        End If
        styler.Dispose()
    End Sub

    Public Sub draw(ByVal region As Rectangle, ByVal g As Graphics, ByVal l As Legend) Implements LegendEntry.draw
        Dim ds As Legend.DrawingSettings = l.drawSettings

        ' Centres the sample line in the sample area: a sample height of 10 at region.Y 40 gives
        ' 45.
        Dim midY As Single = region.Y + ds.sampleSize.Height / 2.0F

        m_style.drawLine(g, New PointF(region.X, midY), New PointF(region.X + ds.sampleSize.Width, midY))
        g.DrawString(Me.legendString, ds.smallFont, Brushes.Black, _
            region.Left + ds.sampleSize.Width + ds.padding, region.Top)
    End Sub

    ' Function: public property minimumSize()
    ' Abstract: Tell the caller what the minimum size of our LineStyle example + our caption is.
    Public ReadOnly Property minimumSize(ByVal g As Graphics, ByVal l As Legend) As System.Drawing.Size Implements LegendEntry.minimumSize
        Get
            Dim textSize As SizeF = g.MeasureString(Me.legendString, l.drawSettings.smallFont)
            ' Rounded up so the caption is not clipped: a 57.2 by 13.1 text needs 58 by 14.
            Dim captionSize As New Size(CInt(Math.Ceiling(textSize.Width)), CInt(Math.Ceiling(textSize.Height)))

            With l.drawSettings
                ' Sample, padding and caption sit side by side: a 30 by 10 sample, padding of 5
                ' and a 58 by 14 caption give 93 by 14.
                Return New Size( _
                                .sampleSize.Width + .padding + captionSize.Width, _
                                Math.Max(.sampleSize.Height, captionSize.Height))
            End With
        End Get
    End Property

    ' Function: public property sectionName
    ' Abstract: Tell the parent object what the section name is.
    Public ReadOnly Property sectionName() As String Implements LegendEntry.sectionName
        Get
            Return "Boundary Files"
        End Get
    End Property

    ' Function: public function compareTo(Object)
    ' Abstract: Let us be alphabetically sortable.
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Nothing throws, and this control sorts before an object of any other type. The
        ' comparison is culture-sensitive on fileTitle, so files of the same name in different
        ' folders compare equal.
        If obj Is Nothing Then Throw New InvalidOperationException
        If Not TypeOf obj Is BoundaryFileControl Then Return -1
        Return Me.fileTitle.CompareTo(DirectCast(obj, BoundaryFileControl).fileTitle)
    End Function

    ' Function: public property fileTitle
    ' Abstract: Return a nicer "key" for this line, minus the crap at the end.
    Public ReadOnly Property fileTitle() As String
        Get
            ' C:\maps\roads.bna gives roads.
            Return IO.Path.GetFileNameWithoutExtension(m_filename)
        End Get
    End Property

    ' Function: public readonly property overrideString
    ' Abstract: Return the override string if we have one, otherwise "".
    Public ReadOnly Property overrideString() As String
        Get
            ' An override set to "" returns the same value as having no override.
            If m_autoChangeLegendCaption Then
                Return ""
            Else
                Return m_legendCaption
            End If
        End Get
    End Property

    ' Function: public property legendString
    ' Abstract: Used to either set or get the legend string.
    Public Property legendString() As String
        Get
            ' Refreshed on each read so that the cached caption tracks the filename while
            ' automatic.
            If m_autoChangeLegendCaption Then
                m_legendCaption = fileTitle
            End If

            Return m_legendCaption
        End Get
        Set(ByVal Value As String)
            m_legendCaption = Value
            ' Even a value equal to fileTitle stops automatic captions.
            m_autoChangeLegendCaption = False
            ' The legend editor is refreshed before listeners hear of the change.
            m_legendEdit.refreshGUI()
            If Not m_legendDelegate Is Nothing Then m_legendDelegate(Me, New EventArgs)
        End Set
    End Property

    ' Function: private sub makePreview()
    ' Abstract: Create a Bitmap for the color-selecting image box.
    '           Just repeating size_changed code, as it is imaginable that 
    '           we shrink or grow this boiler plate code in the future.
    Private Sub makePreview()
        ' Make the bitmap to draw upon, with the same dimensions as the image box.
        Dim previewBitmap As New Bitmap(m_picColor.Width, m_picColor.Height - 3)
        Dim g As Graphics = Graphics.FromImage(previewBitmap)

        ' For example, a 42 by 21 preview gives a 42 by 18 bitmap with the line drawn at y 9.
        Dim halfHeight As Single = previewBitmap.Height / 2.0F

        g.Clear(Color.White)
        m_style.drawLine(g, New PointF(0, halfHeight), New PointF(previewBitmap.Width, halfHeight))
        g.Dispose()

        Dim oldImage As Image = m_picColor.Image
        m_picColor.Image = previewBitmap
        If Not oldImage Is Nothing Then oldImage.Dispose()
    End Sub

    ' Function: public sub draw(Graphics, GeoTexture)
    ' Abstract: Draw all lines of the boundary file onto the map in pixel coordinates.
    Public Sub draw(ByVal g As System.Drawing.Graphics, ByVal texture As GeoTexture.GeoTexture)
        Dim loc As Point, c As Integer, line As LineStream.Line

        For Each line In m_data
            With line
                ' MAKE SURE YOU CONVERT TO PIXELS!
                Dim points() As PointF = line.points
                For c = 0 To points.Length - 1
                    ' geo2pixel returns a Point, so each vertex lands on a whole pixel.
                    loc = texture.geo2pixel(points(c))
                    points(c) = New PointF(loc.X, loc.Y)
                Next

                m_style.drawLines(g, points)
            End With
        Next
    End Sub

    ' returns editControl, visible
    ' For our purposes, we always return true and the BoundaryList handles widget control.
    Public ReadOnly Property editControl() As System.Windows.Forms.Control Implements LegendEntry.editControl
        Get
            Return m_legendEdit
        End Get
    End Property

    Public ReadOnly Property visible() As Boolean Implements LegendEntry.visible
        Get
            ' Always True; showing and hiding the row is left to BoundaryFileList.
            Return True
        End Get
    End Property
End Class

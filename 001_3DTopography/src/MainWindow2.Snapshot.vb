' Captures the main window's state as a serializable Snapshot made of per-area elements. Each
' element reads its controls or data when it is constructed and writes them back through restore,
' and Snapshot restores the elements in capture order after a version check. Grid and coloring
' point data are copied into self-contained streams, SavedPointData and SavedPoints, so a restored
' snapshot can be displayed without its source files. The file also defines template settings and
' classes. A setting is either bound to a live window, reporting its current value, or built from
' template text to apply later. A class lists its settings and, through makeNew, yields a fixed
' class with preRestore and postRestore hooks.
Option Explicit On 

Imports System.String
Imports System.Runtime.InteropServices
Imports BasicComponents
Imports System.Math
Imports System.Drawing.Bitmap
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Image
Imports System.Windows.Forms.Form
Imports System.Drawing.Font
Imports System.Drawing.Color
Imports DEMDataFileClass
Imports BoundaryObject
Imports mbiSWColorChooser.ColorGradient
Imports mbiSWColorChooser.ColorPaletteUI
Imports HardwareAccelerationTest
Imports TechSupLogClass
Imports LineStyles
Imports Templates

Partial Public Class MainWindow2
  Inherits System.Windows.Forms.Form

  Implements BasicViewProvider.ParameterProvider, _
             Compass.OrientationProvider, _
             LightingControl, _
             ProgressReporter.Display, CellStream, Templates.TemplateEnabled, Templates.TemplateBuilder 'Allows it to be aware of Lighting changes


  ' When introducing a new snapshot element or adding a new setting to an old one, make sure
  '  you increment this version number!!
  <Serializable()> _
  Private Class Snapshot
    ''' <summary>
    ''' restore compares the stored m_version against this constant and refuses any snapshot whose
    ''' number differs.
    ''' </summary>
    Public Const Version As Integer = 1

    ''' <summary>
    ''' The version is serialized with the element list, so a snapshot read back from storage still
    ''' carries the number it was built under.
    ''' </summary>
    Private m_version As Integer
    Private m_elements As ArrayList
    Public Sub New(ByVal window As MainWindow2)
      m_version = 1
      m_elements = New ArrayList

      ' Elements are restored in this same order. The grid data is therefore loaded before the
      ' view, lighting, coloring and boundary settings are written back, and the redraw mode is
      ' set last.
      m_elements.Add(New Legend(window))
      m_elements.Add(New Display(window))
      m_elements.Add(New GridFile(window))
      m_elements.Add(New View(window))
      m_elements.Add(New Lighting(window))
      m_elements.Add(New Coloring(window))
      m_elements.Add(New BoundaryFiles(window))
      m_elements.Add(New ImageOverlay(window))
      m_elements.Add(New Redraw(window))
    End Sub
    Public Sub restore(ByVal window As MainWindow2)
      ' The check runs before any element is touched, so a mismatched snapshot throws and leaves
      ' the window unchanged.
      If m_version <> Version Then
        Throw New IncorrectVersionException(m_version, Version)
      End If
      Dim cur As Element
      For Each cur In m_elements
        cur.restore(window)
      Next
    End Sub

    Public Class IncorrectVersionException
      Inherits Exception

      Public Sub New(ByVal version As Integer, ByVal realVersion As Integer)
        ' For example, a stored version of 2 checked against Version 1 gives "... The correct
        ' version is 1, and the file was defined with version 2."
        MyBase.New("The file being loaded has the incorrect version defined.  The correct version is " & realVersion & _
                   ", and the file was defined with version " & version & ".")
      End Sub

    End Class

#Region "Snapshot Elements"

    ''' <summary>
    ''' Each element captures its part of the window in its constructor and writes that part back
    ''' onto the given window in restore.
    ''' </summary>
    Private Interface [Element]

      Sub restore(ByVal window As MainWindow2)

    End Interface
#Region "Legend Settings"
    <Serializable()> _
    Private Class Legend
      Implements [Element]

      ''' <summary>
      ''' m_grdData is assigned the window's visible grid cell list object itself. The remaining
      ''' fields copy class-level values read through the ImageOverlayCell and ColorDataFileCell
      ''' type names rather than through the window.
      ''' </summary>
      Private m_grdData As ArrayList
      Private m_sectionNames As String
      Private m_imageVisible As Boolean
      Private m_imageCaption As String
      Private m_dataVisible As Boolean
      Private m_dataCaption As String
      Public Sub New(ByVal window As MainWindow2)
        m_grdData = window.m_visibleGridCells
        m_sectionNames = _3DTopography.Legend.sectionRemapTemplateString
        m_imageVisible = ImageOverlayCell.staticVisible
        m_imageCaption = ImageOverlayCell.staticCaption
        m_dataVisible = ColorDataFileCell.staticVisible
        m_dataCaption = ColorDataFileCell.staticCaption
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        window.m_visibleGridCells = m_grdData
        _3DTopography.Legend.sectionRemapTemplateString = m_sectionNames
        ImageOverlayCell.staticVisible = m_imageVisible
        ImageOverlayCell.staticCaption = m_imageCaption
        ColorDataFileCell.staticVisible = m_dataVisible
        ColorDataFileCell.staticCaption = m_dataCaption
      End Sub
    End Class
#End Region
#Region "Display Settings"
    <Serializable()> _
    Private Class Display
      Implements [Element]

      <Serializable()> _
      Private Enum RenderingOptions
        Surface
        Wireframe
        Point
      End Enum
      Private m_compassOn As Boolean
      Private m_compassOpt As Integer
      Private m_legendOn As Boolean
      Private m_legendOpt As Integer
      Private m_imageFrameOn As Boolean
      Private m_renderingOpt As RenderingOptions
      ''' <summary>
      ''' The rendering mode is read by priority: normal surface first, then wireframe, and any
      ''' other state is stored as points.
      ''' </summary>
      Public Sub New(ByVal form As MainWindow2)
        With form
          m_compassOn = .m_displayCompassOpt.Checked
          m_compassOpt = .m_displayCompassPosOpt.SelectedIndex
          m_legendOn = .m_displayLegendOpt.Checked
          m_legendOpt = .m_displayLegendPosOpt.SelectedIndex
          m_imageFrameOn = .m_displayFrameOpt.Checked
          If .m_displayNormalOpt.Checked Then
            m_renderingOpt = RenderingOptions.Surface
          ElseIf .m_displayWireframeOpt.Checked Then
            m_renderingOpt = RenderingOptions.Wireframe
          Else
            m_renderingOpt = RenderingOptions.Point
          End If
        End With
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        With window
          .m_displayCompassOpt.Checked = m_compassOn
          .m_displayCompassPosOpt.SelectedIndex = Me.m_compassOpt
          .m_displayLegendOpt.Checked = Me.m_legendOn
          .m_displayLegendPosOpt.SelectedIndex = Me.m_legendOpt
          .m_displayFrameOpt.Checked = Me.m_imageFrameOn
          ' Only the option matching the saved mode is set to checked. Unchecking the other
          ' rendering options depends on how those controls are grouped.
          Select Case Me.m_renderingOpt
            Case RenderingOptions.Point : window.m_displayPointsOpt.Checked = True
            Case RenderingOptions.Surface : window.m_displayNormalOpt.Checked = True
            Case RenderingOptions.Wireframe : window.m_displayWireframeOpt.Checked = True
          End Select
        End With
      End Sub

    End Class
#End Region
#Region "GridFile settings"

    '<Summary>This class is used to store GridFiles to history. in a serializable object
    ' This allows it to be loaded and displayed but not modified in any way.</Summary>
    <Serializable()> _
    Public Class SavedPointData
      Implements OrthogonalPointStream

      ''' <summary>
      ''' Copies the buffer's dimensions, axis positions and z values into plain arrays, so the
      ''' saved grid no longer depends on the PointBuffer. For example, a 2 x 3 buffer yields 2 row
      ''' Y values, 3 column X values and a 2 x 3 array of heights.
      ''' </summary>
      Public Sub New(ByVal buffer As PointBuffer)
        With buffer
          m_region = .region
          m_rows = .numRows
          m_cols = .numColumns
          ReDim m_colX(m_cols - 1)
          ReDim m_rowY(m_rows - 1)
          ReDim m_data(m_rows - 1, m_cols - 1)
          Dim r As Integer
          Dim c As Integer
          For r = 0 To m_rows - 1
            m_rowY(r) = .rowY(r)
            For c = 0 To m_cols - 1
              ' Column X positions are taken only while reading the first row. With zero rows the
              ' loop never runs and no positions are copied.
              If r = 0 Then m_colX(c) = .colX(c)
              m_data(r, c) = .point(r, c).z
            Next
          Next
        End With
      End Sub
      ' Replicate all of the public functions from the parent class
      Private m_colX() As Single
      Private m_rowY() As Single
      Private m_rows As Integer
      Private m_cols As Integer
      Private m_data(,) As Single
      Private m_region As TwoDGeom.Rectangle
      Private m_curRow As Integer
      Private m_curCol As Integer

      ''' <summary>
      ''' No bounds check is made, so a column outside 0 to numCols - 1 raises the array's index
      ''' exception.
      ''' </summary>
      Public Function col2X(ByVal col As Integer) As Single Implements OrthogonalPointStream.col2X
        Return m_colX(col)
      End Function
      Public ReadOnly Property numCols() As Integer Implements OrthogonalPointStream.numCols
        Get
          Return m_cols
        End Get
      End Property
      Public ReadOnly Property numRows() As Integer Implements OrthogonalPointStream.numRows
        Get
          Return m_rows
        End Get
      End Property
      Public Function row2Y(ByVal row As Integer) As Single Implements OrthogonalPointStream.row2Y
        Return m_rowY(row)
      End Function

      ''' <summary>
      ''' The method does a linear scan using -1 as a "no candidate yet" marker, since a real
      ''' distance is never negative. With colX = {0, 10, 20}, x = 14 gives distances 14, 4 and 6,
      ''' so column 1 is returned. x = 5 ties columns 0 and 1 at 5, and the strict &lt; keeps column
      ''' 0. With no columns the result is 0.
      ''' </summary>
      Public Function x2NearestCol(ByVal x As Single) As Integer Implements OrthogonalPointStream.x2NearestCol
        Dim minCol As Integer
        Dim minDelta As Single = -1
        Dim col As Integer
        Dim curDelta As Single
        For col = 0 To m_cols - 1
          curDelta = Abs(x - m_colX(col))
          If minDelta = -1 Or curDelta < minDelta Then
            minCol = col
            minDelta = curDelta
          End If
        Next
        Return minCol
      End Function
      ''' <summary>
      ''' Works the same way as x2NearestCol but over the row Y positions: the first nearest row
      ''' wins ties, and the result is 0 when there are no rows.
      ''' </summary>
      Public Function y2NearestRow(ByVal y As Single) As Integer Implements OrthogonalPointStream.y2NearestRow
        Dim minRow As Integer
        Dim minDelta As Single = -1
        Dim row As Integer
        Dim curDelta As Single
        For row = 0 To m_rows - 1
          curDelta = Abs(y - m_rowY(row))
          If minDelta = -1 Or curDelta < minDelta Then
            minRow = row
            minDelta = curDelta
          End If
        Next
        Return minRow
      End Function
      ''' <summary>
      ''' Walks the grid row by row. For a 2 x 3 grid, calls one to three return row 0 at columns 0,
      ''' 1 and 2, and calls four to six return row 1. After that m_curRow is 2, so every later call
      ''' returns Nothing, because the cursor is never rewound.
      ''' </summary>
      Public Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
        If m_curRow >= m_rows Then Return Nothing
        Dim retval As PointStream.Point3D
        retval = New PointStream.Point3D(m_colX(m_curCol), m_rowY(m_curRow), m_data(m_curRow, m_curCol))
        m_curCol += 1
        If m_curCol >= m_cols Then
          m_curCol = 0
          m_curRow += 1
        End If
        Return retval
      End Function
      Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
        Get
          Return m_region
        End Get
      End Property


    End Class
    <Serializable()> _
    Public Class [GridFile]
      Implements [Element]

      Private m_data As SavedPointData
      Public Sub New(ByVal form As MainWindow2)
        ' Copies the window's current point buffer at capture time, so later edits to the grid do
        ' not change the snapshot.
        m_data = New SavedPointData(form.m_points)
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        ' The saved grid is loaded under the label "(Saved)" instead of a file name.
        window.loadPoints(m_data, "(Saved)")
      End Sub
    End Class
#End Region
#Region "View Settings"
    <Serializable()> _
    Private Class View
      Implements [Element]

      Private m_xPos As Single
      Private m_yPos As Single
      Private m_width As Single
      Private m_height As Single
      Private m_depth As Single
      Private m_lock As Boolean
      Private m_pitch As Single
      Private m_roll As Single
      Public Sub New(ByVal form As MainWindow2)
        With form
          m_xPos = .m_viewXShift.value
          m_yPos = .m_viewYShift.value
          m_width = .m_viewWidth.value
          m_height = .m_viewHeight.value
          m_depth = .m_viewDepth.value
          m_pitch = .m_viewPitch.value
          m_roll = .m_viewRoll.value
          m_lock = .m_viewLockAspectOpt.Checked
        End With
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        With window
          ' The aspect lock is turned off before the dimensions are written, so each saved width,
          ' height and depth is applied as stored. The lock then takes its saved value.
          .m_viewLockAspectOpt.Checked = False
          .m_viewXShift.value = m_xPos
          .m_viewYShift.value = m_yPos
          .m_viewWidth.value = m_width
          .m_viewHeight.value = m_height
          .m_viewDepth.value = m_depth
          .m_viewPitch.value = m_pitch
          .m_viewRoll.value = m_roll
          .m_viewLockAspectOpt.Checked = m_lock
        End With
      End Sub
    End Class
#End Region
#Region "Lighting Settings"
    <Serializable()> _
    Private Class Lighting
      Implements [Element]

      <Serializable()> _
      Private Enum Position
        West
        NorthWest
        North
        NorthEast
        East
        [In]
      End Enum
      Private m_lightsOn As Boolean
      Private m_lightColor As System.Drawing.Color
      Private m_ambientColor As System.Drawing.Color
      Private m_pos As Position
      Public Sub New(ByVal form As MainWindow2)
        With form
          m_lightsOn = .m_lightOption.Checked
          m_lightColor = .m_lightColor.BackColor
          m_ambientColor = .m_lightAmbient.BackColor
          ' The light position is read by priority West, NorthWest, North, NorthEast, East. If
          ' none of these is checked, it is stored as In.
          If .m_lightW.Checked Then
            m_pos = Position.West
          ElseIf .m_lightNW.Checked Then
            m_pos = Position.NorthWest
          ElseIf .m_lightN.Checked Then
            m_pos = Position.North
          ElseIf .m_lightNE.Checked Then
            m_pos = Position.NorthEast
          ElseIf .m_lightE.Checked Then
            m_pos = Position.East
          Else
            m_pos = Position.[In]
          End If
        End With
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        With window
          .m_lightOption.Checked = Me.m_lightsOn
          .m_lightColor.BackColor = Me.m_lightColor
          .m_lightAmbient.BackColor = Me.m_ambientColor
          ' Only the option matching the saved position is set to checked. The light color and
          ' ambient color are written first, whatever the position.
          Select Case Me.m_pos
            Case Position.East : .m_lightE.Checked = True
            Case Position.[In] : .m_lightIn.Checked = True
            Case Position.North : .m_lightN.Checked = True
            Case Position.NorthEast : .m_lightNE.Checked = True
            Case Position.NorthWest : .m_lightNW.Checked = True
            Case Position.West : .m_lightW.Checked = True
          End Select
        End With
      End Sub
    End Class
#End Region
#Region "Coloration Settings"
    <Serializable()> _
    Private Class SavedPoints
      Implements PointStream

      Private m_points As ArrayList
      Private m_curPoint As Integer
      Private m_region As TwoDGeom.Rectangle
      ''' <summary>
      ''' Drains a fresh stream over the wrapper until it returns Nothing and keeps every point in
      ''' order. The saved coloring data therefore replays without the underlying file.
      ''' </summary>
      Public Sub New(ByVal pfw As PointFileWrapper)
        m_points = New ArrayList
        Dim cur As PointStream.Point3D
        Dim stream As New PointFileWrapper.Stream(pfw)
        m_region = stream.region
        Do
          cur = stream.nextPoint
          If Not cur Is Nothing Then m_points.Add(cur)
        Loop While Not cur Is Nothing
      End Sub
      ''' <summary>
      ''' m_curPoint only moves forward, so each SavedPoints instance replays its list once. After
      ''' the last point, every call returns Nothing.
      ''' </summary>
      Public Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
        If m_curPoint >= m_points.Count Then Return Nothing
        m_curPoint += 1
        Return m_points(m_curPoint - 1)
      End Function
      Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
        Get
          Return m_region
        End Get
      End Property


    End Class
    <Serializable()> _
    Private Class Coloring
      Implements [Element]

      Private m_scheme As Integer
      Private m_singleColor As System.Drawing.Color
      Private m_data As SavedPoints
      Private m_coloring As ColorList.Snapshot
      Public Sub New(ByVal form As MainWindow2)
        With form
          m_scheme = .m_colorSchemeOpt.SelectedIndex
          m_singleColor = .m_colorSchemeColorPic.BackColor
          ' Only scheme indexes 3 and 4 copy the data-file colorer's points. For every other
          ' scheme m_data stays Nothing, and restore skips the data file.
          If m_scheme = 3 Or m_scheme = 4 Then
            m_data = New SavedPoints(form.m_colorer)
          End If
          m_coloring = New ColorList.Snapshot(.m_colorList)
        End With
      End Sub
      ''' <summary>
      ''' The single color and the color list are written before the scheme index is selected.
      ''' Whatever responds to the selection then finds those values already in place. The saved
      ''' data-file colorer is set up last.
      ''' </summary>
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        With window
          .m_colorSchemeColorPic.BackColor = Me.m_singleColor
          Me.m_coloring.restoreTo(.m_colorList)
          .m_colorSchemeOpt.SelectedIndex = Me.m_scheme
          If Not Me.m_data Is Nothing Then
            window.setupDataFileColorer(Me.m_data, "(Saved)")
          End If
        End With
      End Sub
    End Class
    <Serializable()> _
    Private Class BoundaryFiles
      Implements [Element]

      Private m_snapshot As BoundaryFileList.Snapshot
      Public Sub New(ByVal form As MainWindow2)
        ' The boundary list's own Snapshot type captures the list, and restoreTo writes it back
        ' onto the window's list.
        m_snapshot = New BoundaryFileList.Snapshot(form.m_boundaryList)
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        m_snapshot.restoreTo(window.m_boundaryList)
      End Sub
    End Class
#End Region
#Region "Image Overlay Settings"
    <Serializable()> _
    Private Class ImageOverlay
      Implements [Element]

      Private m_data As Bitmap
      Private m_calibrationData As Object
      Public Sub New(ByVal form As MainWindow2)
        ' When the window has no texturer, both fields stay Nothing, and the snapshot records "no
        ' overlay".
        If Not form.m_texturer Is Nothing Then
          m_data = form.m_texturer.bitmap
          m_calibrationData = form.m_texturer.calibrationData
        End If
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        ' A snapshot taken without an overlay clears any texture present at restore time, instead
        ' of leaving it in place.
        If m_data Is Nothing Then
          window.clearTexture(True)
        Else
          window.applyTexturer(m_data, m_calibrationData)
        End If
      End Sub
    End Class
#End Region
#Region "Redraw Options"
    <Serializable()> _
    Private Class Redraw
      Implements [Element]

      <Serializable()> _
      Private Enum Modes
        Manually
        Quick
        Always
      End Enum
      Private m_mode As Modes
      Public Sub New(ByVal form As MainWindow2)
        With form
          ' The mode is read by priority Always, then the auto option stored as Quick. Anything
          ' else is stored as Manually.
          If .m_redrawAlwaysOpt.Checked Then
            m_mode = Modes.Always
          ElseIf .m_redrawAutoOpt.Checked Then
            m_mode = Modes.Quick
          Else
            m_mode = Modes.Manually
          End If
        End With
      End Sub
      Public Sub restore(ByVal window As MainWindow2) Implements [Element].restore
        With window
          Select Case m_mode
            Case Modes.Always : .m_redrawAlwaysOpt.Checked = True
            Case Modes.Manually : .m_redrawManualOpt.Checked = True
            Case Modes.Quick : .m_redrawAutoOpt.Checked = True
          End Select
        End With
      End Sub
    End Class
#End Region
#End Region


  End Class

#Region "Window template settings"

  ''' <summary>
  ''' Adds nameMatch to WindowSetting, so a setting can report whether a given name refers to it.
  ''' </summary>
  Private Interface SelfNamedWindowSetting
    Inherits MainWindow2.WindowSetting

    Function nameMatch(ByVal name As String) As Boolean
  End Interface
  ''' <summary>
  ''' applyTo writes a setting onto a window. makeNew builds another setting of the same kind from
  ''' template text.
  ''' </summary>
  Private Interface WindowSetting
    Inherits Templates.TemplateSetting

    Sub applyTo(ByVal window As MainWindow2)
    Function makeNew(ByVal data As String) As MainWindow2.WindowSetting
  End Interface

  Partial Private Class ImageOverlaySetting
    Implements MainWindow2.WindowSetting

    Public Sub applyTo(ByVal window As MainWindow2) Implements MainWindow2.WindowSetting.applyTo
      ' "(none)" is matched after trimming and uppercasing, so " (None) " also clears the texture.
      ' A name that is not "(none)" and not an existing file only shows a warning and leaves the
      ' overlay unchanged.
      If m_filename.Trim.ToUpper = "(NONE)" Then
        window.clearTexture(True)
      ElseIf IO.File.Exists(m_filename) Then
        window.applyTexturer(m_filename)
      Else
        MsgBox("The image overlay """ & m_filename & """ specified by the template cannot be found.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation)
      End If
    End Sub
    Public Function makeNew(ByVal data As String) As MainWindow2.WindowSetting Implements MainWindow2.WindowSetting.makeNew
      Return New ImageOverlaySetting(data)
    End Function
    Public ReadOnly Property name() As String Implements TemplateSetting.name
      Get
        Return section_image
      End Get
    End Property
    Public ReadOnly Property value() As String Implements Templates.TemplateSetting.value
      Get
        ' An instance without a source window reports the file name it was built with.
        If m_source Is Nothing Then Return m_filename
        ' An overlay labeled "(saved)", compared ignoring case, has no file name to record, so the
        ' template stores "(None)". Applying that template later clears the texture.
        If m_source.m_textureFileLbl.Text.ToLower = "(saved)" Then Return "(None)"
        Return m_source.m_textureFileLbl.Text
      End Get
    End Property

  End Class
  Private Class RedrawSetting
    Implements MainWindow2.WindowSetting

    ''' <summary>
    ''' Bound to a live window. value then reports the currently checked redraw option, and m_value
    ''' stays Nothing.
    ''' </summary>
    Public Sub New(ByVal source As MainWindow2)
      m_source = source
    End Sub
    ''' <summary>
    ''' Built from template text. The value is trimmed and uppercased, so " always " is stored as
    ''' "ALWAYS".
    ''' </summary>
    Public Sub New(ByVal value As String)
      m_value = value.Trim.ToUpper
    End Sub
#Disable Warning BC42105, BC42106
    Private m_source As MainWindow2
#Enable Warning BC42105, BC42106
    Private m_value As String
    Public Sub applyTo(ByVal window As MainWindow2) Implements WindowSetting.applyTo
      ' Any value other than MANUALLY or ALWAYS selects the auto option. This includes "QUICK",
      ' which value writes for that option, and it also includes unknown text.
      Select Case m_value
        Case "MANUALLY" : window.m_redrawManualOpt.Checked = True
        Case "ALWAYS" : window.m_redrawAlwaysOpt.Checked = True
        Case Else : window.m_redrawAutoOpt.Checked = True
      End Select
    End Sub
    Public Function makeNew(ByVal data As String) As WindowSetting Implements WindowSetting.makeNew
      Return New RedrawSetting(data)
    End Function

    Public ReadOnly Property name() As String Implements TemplateSetting.name
      Get
        Return "Option"
      End Get
    End Property
    Public ReadOnly Property value() As String Implements TemplateSetting.value
      Get
        If m_source Is Nothing Then Return m_value
        ' Options are checked in the order Always, Quick, Manually. If none is checked, Nothing is
        ' returned.
        If m_source.m_redrawAlwaysOpt.Checked Then Return "ALWAYS"
        If m_source.m_redrawAutoOpt.Checked Then Return "QUICK"
        If m_source.m_redrawManualOpt.Checked Then Return "MANUALLY"
        Return Nothing
      End Get
    End Property

  End Class

  ''' <summary>
  ''' makeNew turns a list of parsed settings into a fixed WindowClass that is tied to the same
  ''' source window.
  ''' </summary>
  Private Interface WindowClassBase
    Inherits Templates.TemplateClass
    Function makeNew(ByVal settings() As Templates.TemplateSetting) As MainWindow2.WindowClass

  End Interface
  Private Class ColorClass
    Implements MainWindow2.WindowClassBase

    ''' <summary>
    ''' The first three settings are always the scheme, data file and single color. Entries after
    ''' them come from the live color list.
    ''' </summary>
    Public Sub New(ByVal source As MainWindow2)
      m_source = source
      m_basicSettings.Add(New ColoringSchemeSetting(source))
      m_basicSettings.Add(New ColorDataFileSetting(source))
      m_basicSettings.Add(New SingleColorSetting(source))
    End Sub
    Private m_source As MainWindow2
    Private m_basicSettings As New ArrayList

    Private Class StaticColorClass
      Implements MainWindow2.WindowClass

      ''' <summary>
      ''' Holds a fixed copy of the settings passed in. Unlike ColorClass, its count does not follow
      ''' the window's color list.
      ''' </summary>
      Public Sub New(ByVal base As MainWindow2, ByVal settings() As TemplateSetting)
        m_base = base
        m_data.AddRange(settings)
      End Sub
      Private m_data As New ArrayList
      Private m_base As MainWindow2
      Public Sub preRestore() Implements WindowClass.preRestore
        ' The user chooses whether template colors replace the existing list or are added to it.
        ' The list is cleared only on Yes.
        If MsgBox("Would you like to clear the existing color list before applying the template settings?", _
                   MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Nothing) = MsgBoxResult.Yes Then
          m_base.m_colorList.clear()
        End If
      End Sub
      Public ReadOnly Property name() As String Implements WindowClass.name
        Get
          Return section_coloring
        End Get
      End Property
      Public ReadOnly Property numSettings() As Integer Implements WindowClass.numSettings
        Get
          Return m_data.Count
        End Get
      End Property
      Public ReadOnly Property setting(ByVal index As Integer) As TemplateSetting Implements WindowClass.setting
        Get
          Return m_data(index)
        End Get
      End Property
      Public Sub postRestore() Implements WindowClass.postRestore
        ' Adds one color when the list is empty, so the list holds at least one color after this
        ' call.
        If m_base.m_colorList.numColors = 0 Then m_base.m_colorList.addColor()
      End Sub

    End Class
    Public ReadOnly Property name() As String Implements Templates.TemplateClass.name
      Get
        Return section_coloring
      End Get
    End Property
    Public ReadOnly Property numSettings() As Integer Implements Templates.TemplateClass.numSettings
      Get
        ' The count is 3 basic settings plus one per color. With 4 colors, numSettings is 7.
        Return m_basicSettings.Count + m_source.m_colorList.numColors
      End Get
    End Property
    Public ReadOnly Property setting(ByVal index As Integer) As Templates.TemplateSetting Implements Templates.TemplateClass.setting
      Get
        ' Indexes below the basic count return the stored setting objects. Higher indexes build a
        ' new item for color index - 3, so index 5 wraps color control 2.
        If index < m_basicSettings.Count Then
          Return m_basicSettings(index)
        Else
          Dim cl As ColorList = m_source.m_colorList
          Return New ColorListItemSetting(cl.control(index - m_basicSettings.Count))
        End If
      End Get
    End Property
    Public Function makeNew(ByVal settings() As TemplateSetting) As WindowClass Implements WindowClassBase.makeNew
      Return New StaticColorClass(m_source, settings)
    End Function


  End Class

  ''' <summary>
  ''' Adds preRestore and postRestore hooks to a template class, for work done around applying its
  ''' settings.
  ''' </summary>
  Public Interface WindowClass
    Inherits Templates.TemplateClass

    Sub preRestore()
    Sub postRestore()
  End Interface

  ''' <summary>
  ''' Lets a class build a setting from a name and value pair read from a template.
  ''' </summary>
  Public Interface SettingBuildingWindowClass
    Inherits Templates.TemplateClass
    Function getSetting(ByVal name As String, ByVal value As String) As Templates.TemplateSetting
  End Interface

  Private Class BoundaryFilesClass
    Implements MainWindow2.WindowClassBase, MainWindow2.SettingBuildingWindowClass

    Private m_source As MainWindow2
    Public Sub New(ByVal source As MainWindow2)
      m_source = source
    End Sub
    ''' <summary>
    ''' The name is ignored, and each value becomes a boundary list item setting.
    ''' </summary>
    Public Function getSetting(ByVal name As String, ByVal value As String) As TemplateSetting Implements SettingBuildingWindowClass.getSetting
      Return New BoundaryListItemSetting(value)
    End Function

    Private Class StaticBoundaryFilesClass
      Implements MainWindow2.WindowClass

      Private m_base As MainWindow2
      Public Sub New(ByVal base As MainWindow2, ByVal data() As Templates.TemplateSetting)
        m_base = base
        m_data.AddRange(data)
      End Sub
      Private m_data As New ArrayList
      ''' <summary>
      ''' Does nothing; boundary files need no follow-up after restore.
      ''' </summary>
      Public Sub postRestore() Implements WindowClass.postRestore

      End Sub
      Public Sub preRestore() Implements WindowClass.preRestore
        ' The clear prompt appears only when boundary files are present, and the list is cleared
        ' only on Yes.
        If m_base.m_boundaryList.numFiles <> 0 Then
          ' Check in case they want to delete them.
          If MsgBox("Would you like to clear the current list of boundary files before applying the template settings", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Nothing) = MsgBoxResult.Yes Then
            m_base.m_boundaryList.clear()
          End If
        End If
      End Sub
      Public ReadOnly Property name() As String Implements WindowClass.name
        Get
          Return section_boundary
        End Get
      End Property
      Public ReadOnly Property numSettings() As Integer Implements WindowClass.numSettings
        Get
          Return m_data.Count
        End Get
      End Property
      Public ReadOnly Property setting(ByVal index As Integer) As TemplateSetting Implements WindowClass.setting
        Get
          Return m_data(index)
        End Get
      End Property
    End Class
    Public Function makeNew(ByVal settings() As TemplateSetting) As WindowClass Implements WindowClassBase.makeNew
      Return New StaticBoundaryFilesClass(m_source, settings)
    End Function
#Disable Warning BC42105, BC42106
    Public ReadOnly Property name() As String Implements TemplateClass.name
      Get
        Return section_boundary
      End Get
    End Property

    ''' <summary>
    ''' Counts only boundary files not marked fromSaved, so files from a restored snapshot are left
    ''' out of templates.
    ''' </summary>
    Public ReadOnly Property numSettings() As Integer Implements TemplateClass.numSettings
      Get
        Dim cur As Integer
        Dim count As Integer
        With m_source.m_boundaryList
          For cur = 0 To .numFiles - 1
            If Not .file(cur).fromSaved Then count += 1
          Next
        End With
        Return count
      End Get
    End Property

    ''' <summary>
    ''' The index counts only the files not marked fromSaved. For files [A saved, B, C saved, D],
    ''' index 1 skips A and C, counts B as 0, and returns D. An index at or beyond that count ends
    ''' the loop, and the property returns Nothing.
    ''' </summary>
    Public ReadOnly Property setting(ByVal index As Integer) As TemplateSetting Implements TemplateClass.setting
      Get
        Dim cur As Integer
        Dim count As Integer
        With m_source.m_boundaryList
          For cur = 0 To .numFiles - 1
            If Not .file(cur).fromSaved Then
              If count = index Then
                ' This is the one.  Let's get it.
                Dim info As BoundaryFileControl = .file(cur)
                ' The item records the file's name, style and override string.
                Return New BoundaryListItemSetting(info.filename, info.style, info.overrideString)
              Else
                count += 1
              End If
            End If
          Next
        End With
      End Get
    End Property
#Enable Warning BC42105, BC42106
  End Class

#End Region

End Class

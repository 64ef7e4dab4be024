' Event handlers and interface members of the main window for the 3D topography viewer. Control
' handlers load grid and color data, switch color schemes and draw modes, adjust view sliders and
' lighting, and export, print or save templates; most finish by setting the m_needsRebuild or
' m_rebuildLegend flags and calling triggerRedraw. The form also implements interfaces through
' which other components read its state: view parameters and compass orientation come from
' sliders, setupLights configures Direct3D lighting, and a progress bar reports work. The legend
' pulls entries through the CellStream members, and the template system uses the classes built in
' setupClasses. m_cancelAutoRedraw is shared across handlers and suppresses redraws while many
' controls change at once.
Imports TwoDGeom
Imports System.Drawing.Imaging
Imports System.IO
Imports Templates
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements BasicViewProvider.ParameterProvider, Compass.OrientationProvider, LightingControl, _
     ProgressReporter.Display, CellStream, Templates.TemplateEnabled, Templates.TemplateBuilder


#Region " Saving and Loading "

    ''' <summary>
    ''' Works in two stages: SaveTemplateDialog decides what goes into the template (obj.template),
    ''' then a file dialog picks where to write it in INI form.
    ''' </summary>
    Private Sub saveTemplate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_fileMakeTemplateCmd.Click
        Dim obj As New Templates.SaveTemplateDialog(Me)
        If obj.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim dialog As New SaveFileDialog
            With dialog
                ' GetSetting returns CurDir() when no directory has been stored yet under the
                ' "Directories"/"Template" key; the chosen folder is written back once the user
                ' confirms.
                .InitialDirectory = GetSetting(GetEXEName(), "Directories", "Template", CurDir())
                .CheckPathExists = True
                .Filter = "Template Files|*.sw3dt"
                .OverwritePrompt = True
                .RestoreDirectory = True
                .Title = "Save Template"
                .ValidateNames = True
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    'Save the directory
                    SaveSetting(GetEXEName(), "Directories", "Template", System.IO.Path.GetDirectoryName(.FileName))

                    'Save the file
                    Dim writer As System.IO.StreamWriter
                    ' Any exception while opening the stream or writing the template only shows a
                    ' message; the Finally block still runs and closes the writer.
                    Try
                        Dim template As New Templates.INIPersistence()
                        ' Passing False overwrites rather than appends, which agrees with
                        ' OverwritePrompt having already confirmed replacing an existing file.
                        writer = New StreamWriter(.FileName, False)
                        template.writeTemplate(writer, obj.template)
                    Catch
                        'Prompt them
                        MsgBox("An error prevented the template from being saved.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    Finally
                        ' The inner Try keeps a failure while closing from escaping the click
                        ' handler.
                        Try
                            writer.Close()
                        Catch
                        End Try
                    End Try
                End If
            End With
        End If
    End Sub


#Region " Display And Print "

    Private Sub frameChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_displayFrameOpt.CheckedChanged
        ' The frame's visibility follows the checkbox directly, and the following redraw shows or
        ' hides it.
        m_frame.visible = m_displayFrameOpt.Checked
        triggerRedraw()
    End Sub

    ''' <summary>
    ''' One handler serves all four labels, so a change to any of them refreshes every tooltip; each
    ''' label's full text is then shown on hover.
    ''' </summary>
    Private Sub fileChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_pointFileNameLbl.TextChanged, m_textureFileLbl.TextChanged, m_colorSchemeDataFileLbl.TextChanged, m_fileSaveNameLbl.TextChanged
        m_tips.SetToolTip(m_pointFileNameLbl, m_pointFileNameLbl.Text)
        m_tips.SetToolTip(m_colorSchemeDataFileLbl, m_colorSchemeDataFileLbl.Text)
        m_tips.SetToolTip(m_textureFileLbl, m_textureFileLbl.Text)
        m_tips.SetToolTip(m_fileSaveNameLbl, m_fileSaveNameLbl.Text)
    End Sub

    ''' <summary>
    ''' Shared by the diffuse and ambient swatches; the chosen color is stored in the PictureBox
    ''' BackColor, which is where setupLights reads it from.
    ''' </summary>
    Private Sub selectLightingColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_lightColor.DoubleClick, m_lightAmbient.DoubleClick
        Dim dialog As New SWColorChooser.ColorPicker(CType(sender, PictureBox).BackColor)
        If dialog.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            CType(sender, PictureBox).BackColor = dialog.color
            ' With lighting off the colors do not affect the image, so no redraw is needed until
            ' lighting is turned on.
            If m_lightOption.Checked Then triggerRedraw()
        End If
    End Sub

    Private Sub toggleLighting(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_lightOption.CheckedChanged
        ' A redraw is needed in both directions because setupLights checks m_lightOption on every
        ' call and turns Direct3D lighting on or off to match.
        triggerRedraw()
    End Sub

    Private Sub lightPosChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_lightIn.CheckedChanged, m_lightN.CheckedChanged, m_lightE.CheckedChanged, m_lightW.CheckedChanged, m_lightNW.CheckedChanged, m_lightNE.CheckedChanged
        ' Direction changes only show when lighting is enabled.
        If m_lightOption.Checked Then
            triggerRedraw()
        End If
    End Sub

    Private Sub printImage(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_displayPrintCmd.Click
        ' The capture step is attached to the renderer for exactly one redraw, so its bitmap holds
        ' the frame just drawn; it is then passed to the print window.
        Dim capturer As New CaptureStep()

        m_renderer.addGraphicsStep(capturer)
        redraw(Nothing, Nothing)
        ' It is removed right after the redraw so that later redraws do not keep capturing frames.
        m_renderer.removeGraphicsStep(capturer)

        Try
            Dim printWindow As New Print(capturer.bitmap)
            printWindow.ShowDialog(Me)
        Catch
            ' Only failures while creating or showing the print window are reported here; the
            ' capture itself lies outside the Try.
            MsgBox("An error prevented the image from being printed.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Renders the current view into a bitmap through a temporary CaptureStep, as printImage does,
    ''' and then saves it in the format picked from the filter list.
    ''' </summary>
    Private Sub saveBitmap(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_displayExportCmd.Click
        Dim dialog As New SaveFileDialog
        With dialog
            .InitialDirectory = GetSetting(GetEXEName(), "Directories", "Export", CurDir())
            .AddExtension = True
            .CheckFileExists = False
            .CheckPathExists = True
            ' The default name "Topography" gets the extension of the selected filter because
            ' AddExtension is on.
            .FileName = "Topography"
            .Filter = "Bitmaps|*.bmp|JPEG|*.jpg;*.jpeg|GIF|*.gif|PNG|*.png|TIFF|*.tiff"
            .OverwritePrompt = True
            .Title = "Export Image"
            .ValidateNames = True
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                'Save the directory
                SaveSetting(GetEXEName(), "Directories", "Export", System.IO.Path.GetDirectoryName(.FileName))

                'Get the image
                Dim stepper As New CaptureStep()
                ' The capture step is attached, redrawn and detached at once, so only this single
                ' frame is captured.
                m_renderer.addGraphicsStep(stepper)
                redraw(Nothing, Nothing)
                m_renderer.removeGraphicsStep(stepper)

                'Figure out what kind of image they want
                Dim newImageFormat As System.Drawing.Imaging.ImageFormat
                ' FilterIndex is 1-based and follows the order of the five pairs in the Filter
                ' string; choosing "PNG" gives 4 and so ImageFormat.Png. The JPEG entry covers
                ' both .jpg and .jpeg under one index.
                Select Case .FilterIndex
                    Case 1
                        newImageFormat = System.Drawing.Imaging.ImageFormat.Bmp
                    Case 2
                        newImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
                    Case 3
                        newImageFormat = System.Drawing.Imaging.ImageFormat.Gif
                    Case 4
                        newImageFormat = System.Drawing.Imaging.ImageFormat.Png
                    Case 5
                        newImageFormat = System.Drawing.Imaging.ImageFormat.Tiff
                End Select

                'Save the image
                stepper.bitmap.Save(.FileName, newImageFormat)
            End If
        End With
    End Sub

    Private Sub compassPosChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_displayCompassPosOpt.SelectedIndexChanged
        ' The position only matters while the compass is shown; it is read through the position
        ' property during drawing.
        If m_displayCompassOpt.Checked Then
            triggerRedraw()
        End If
    End Sub

    Private Sub toggleCompass(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_displayCompassOpt.CheckedChanged
        If m_displayCompassOpt.Checked Then
            ' The containsElement checks stop the compass from being added twice or removed when
            ' absent, and a redraw happens only when the element list really changed.
            If Not (m_renderer.containsElement(m_compass)) Then
                m_renderer.addDrawElement(m_compass)
                triggerRedraw()
            End If
        Else
            If m_renderer.containsElement(m_compass) Then
                m_renderer.removeDrawElement(m_compass)
                triggerRedraw()
            End If
        End If
    End Sub

#End Region

#Region " Color Scheme "

    Private Sub selectSolidColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_colorSchemeColorPic.DoubleClick
        ' Only the swatch is updated here; changeSolidColor responds to the resulting
        ' BackColorChanged event.
        Dim dialog As New SWColorChooser.ColorPicker(m_colorSchemeColorPic.BackColor)
        If dialog.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            m_colorSchemeColorPic.BackColor = dialog.color
        End If
    End Sub

    Private Sub changeSolidColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_colorSchemeColorPic.BackColorChanged
        ' The swatch only drives colors while the solid scheme is active; for other schemes its
        ' color waits until scheme 0 is chosen again and a new SolidColorer is built from it.
        If TypeOf (m_colorer) Is SolidColorer Then
            CType(m_colorer, SolidColorer).color = m_colorSchemeColorPic.BackColor
            ' The rebuild flag is set before the redraw so that the new color is applied to the
            ' drawn surface rather than only stored on the colorer.
            m_needsRebuild = True
            triggerRedraw()
        End If
    End Sub

    Private Sub MainWindow2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'Handles the situation where we don't get an event
        reformSettingsPanel()
    End Sub

    Private Sub m_colorScheme_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_colorSchemeOpt.SelectedIndexChanged
        ' Index 0 is the solid color, 1 and 2 build gradient and normal colorers over m_colorList,
        ' and 3 and 4 both use a data-file colorer. resetCellStream relies on the same numbering
        ' when it adds a data-file legend cell for indices above 2.
        Select Case m_colorSchemeOpt.SelectedIndex
            Case 0
                'Solid Color
                m_colorer = New SolidColorer(m_colorSchemeColorPic.BackColor)
            Case 1
                m_colorer = New GradientListColorer(m_colorList)
            Case 2
                m_colorer = New NormalListColorer(m_colorList)
            Case 3, 4
                'If we were viewing random data just reload the color file instead
                'of creating a new color file.
                If (TypeOf m_colorer Is PointFileWrapper) Then
                    ' The label holds a file name that may be followed by a parenthesised suffix,
                    ' which is cut off at the last "(". For "C:\a.grd (x)" InStrRev returns 10,
                    ' Substring(0, 9) gives "C:\a.grd " and Trim leaves "C:\a.grd".
                    Dim filename As String = m_colorSchemeDataFileLbl.Text
                    If (InStrRev(filename, "(") <> 0) Then
                        filename = filename.Substring(0, InStrRev(filename, "(") - 1)
                    End If
                    filename = filename.Trim()
                    ' The new colorer is built from a stream over the current PointFileWrapper, so
                    ' switching between schemes 3 and 4 keeps the same data instead of generating
                    ' a new random set.
                    setupDataFileColorer(New PointFileWrapper.Stream(CType(m_colorer, PointFileWrapper)), filename)
                Else
                    ' No data colorer exists yet, so random color data is generated through
                    ' setRandomColorFile.
                    setRandomColorFile(Nothing, Nothing)
                End If
        End Select

        ' With no point set loaded, only m_colorer changes; the check keeps the assignment from
        ' failing on Nothing.
        If Not m_points Is Nothing Then
            m_points.colorer = m_colorer
        End If

        ' Both flags are set because a new scheme changes the surface colors and the legend
        ' entries; toggleLegend reloads the legend cells only if the legend is visible.
        m_needsRebuild = True
        m_rebuildLegend = True
        setColoringPanelHeight()
        toggleLegend(Nothing, Nothing)
        triggerRedraw()
    End Sub

    'Used if no gridfile is currently loaded
    Public Sub setRandomColorFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The "(Random Set)" label has the parenthesised form that
        ' m_colorScheme_SelectedIndexChanged strips. When the whole label is in parentheses,
        ' InStrRev returns 1 and the extracted name becomes empty.
        setupDataFileColorer(New FlatPointStream(), "(Random Set)")
    End Sub

    'If the sender is anything other than a ColorDataFileSetting object, a file dialog will be presented
    Public Sub loadColorFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_colorSchemeDataFileLoadCmd.Click
        'Get the filename
        Dim filename As String
        Dim dialog As New OpenFileDialog
        ' Template restoration passes a ColorDataFileSetting as sender, which supplies the file
        ' name directly and reuses this loader without showing a dialog.
        If TypeOf sender Is ColorDataFileSetting Then
            filename = CType(sender, ColorDataFileSetting).filename
        Else
            With dialog
                .InitialDirectory = GetSetting(GetEXEName(), "Directories", "Color File", CurDir())
                .CheckFileExists = True
                .Title = "Select Color File"
                .Filter = "Grid Files|*.GRD"
                If .ShowDialog(Me) = DialogResult.OK Then
                    filename = .FileName
                    SaveSetting(GetEXEName(), "Directories", "Color File", System.IO.Path.GetDirectoryName(filename))
                End If
            End With
        End If

        'Load the filename
        If filename <> "" Then
            ' If the dialog is cancelled, filename stays Nothing, and in Visual Basic Nothing
            ' compares equal to "", so nothing is loaded.
            setupDataFileColorer(New GRDPointStream(filename), filename)
        End If
    End Sub

    Private Sub m_colorList_changed(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_colorList.changed
        ' Adding or removing color entries changes how tall the coloring panel must be and what
        ' the legend lists, so both are refreshed along with the surface.
        setColoringPanelHeight()

        m_needsRebuild = True
        m_rebuildLegend = True
        toggleLegend(Nothing, Nothing)
        triggerRedraw()
    End Sub

#End Region

#Region " View File "

    Private Sub m_boundaryList_changed(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_boundaryList.changed
        ' Boundary changes affect the settings panel layout, the legend entries and the drawn
        ' objects. Unlike color changes, this handler calls setupDrawingObjects and does not set
        ' m_needsRebuild.
        reformSettingsPanel()
        m_rebuildLegend = True
        setupDrawingObjects()
        toggleLegend(Nothing, Nothing)
        triggerRedraw()
    End Sub

    Private Sub randomPointFile(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Loads generated points under the label "(Random)"; the parenthesised label matches what
        ' resetCellStream strips when it extracts the grid name.
        loadPoints(New FlatPointStream(), "(Random)")
        m_rebuildLegend = True
        triggerRedraw()
    End Sub

    Private Sub selectPointFile(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_pointFileLoadCmd.Click
        'Get the filename
        Dim filename As String
        Dim dialog As New OpenFileDialog
        ' As with loadColorFile, a GridFileSetting sender supplies the file name for template
        ' restoration; any other sender gets a file dialog.
        If TypeOf sender Is GridFileSetting Then
            filename = CType(sender, GridFileSetting).filename
        Else
            With dialog
                .InitialDirectory = GetSetting(GetEXEName(), "Directories", "Grid", CurDir())
                .CheckFileExists = True
                .Filter = "Grid Files|*.GRD"
                .Title = "Load Point File"
                ' The dialog is shown without an owner window here, unlike the other file dialogs
                ' in this form.
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    SaveSetting(GetEXEName(), "Directories", "Grid", System.IO.Path.GetDirectoryName(.FileName))
                    filename = .FileName
                End If
            End With
        End If

        'Load the file
        If filename <> "" Then
            ' The legend flag is set because the grid name, row and column counts and extents
            ' shown in the legend come from the newly loaded points.
            loadPoints(New GRDPointStream(filename), filename)
            m_rebuildLegend = True
            triggerRedraw()
        End If

    End Sub

#End Region

#Region " View Options "

    Private Sub setDrawMode(ByVal sender As System.Object, ByVal args As System.EventArgs) Handles m_displayNormalOpt.CheckedChanged, m_displayWireframeOpt.CheckedChanged, m_displayPointsOpt.CheckedChanged
        ' The first checked option wins; when neither Normal nor Wireframe is checked, the
        ' renderer falls back to drawing vertices only.
        If m_displayNormalOpt.Checked Then
            m_renderer.drawMode = ExtendedVertexBuffer.DrawModes.Normal
        ElseIf m_displayWireframeOpt.Checked Then
            m_renderer.drawMode = ExtendedVertexBuffer.DrawModes.Wireframe
        Else
            m_renderer.drawMode = ExtendedVertexBuffer.DrawModes.Verticies
        End If
        triggerRedraw()
    End Sub

    Private Sub viewChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_viewRoll.valueChanged, m_viewPitch.valueChanged, m_viewXShift.valueChanged, m_viewYShift.valueChanged, m_viewWidth.valueChanged, m_viewDepth.valueChanged, m_viewHeight.valueChanged
        ' m_cancelAutoRedraw also guards against re-entry: it is set before the paired slider is
        ' moved. If that assignment raises valueChanged again, the nested call finds the flag set,
        ' so it neither rescales the first slider back nor redraws.
        If Not m_cancelAutoRedraw And m_viewLockAspectOpt.Checked Then
            Dim aspectScale As Single
            Dim prevSetting As Boolean = m_cancelAutoRedraw

            m_cancelAutoRedraw = True

            'If the user is moving the width slider, we need to move the
            'depth slider the same proportion and vise-versa.  If the user is 
            'messing with the height or if either of the frames are not already there,
            'we don't want to affect the frames (so we exclude those conditions).
            With CType(args, NumericalScroll.ValueChangedEventArgs)
                ' Zero on either side is skipped, because the ratio would divide by zero or
                ' collapse the paired slider to zero. Example: width going from 100 to 150 gives a
                ' scale of 1.5, so a depth of 80 becomes CInt(120) = 120.
                If Not .oldValue = 0 And Not .newValue = 0 Then
                    aspectScale = .newValue / .oldValue
                    If sender Is m_viewWidth Then
                        m_viewDepth.value = CInt(m_viewDepth.value * aspectScale)
                    ElseIf sender Is m_viewDepth Then
                        m_viewWidth.value = CInt(m_viewWidth.value * aspectScale)
                    End If
                End If
            End With

            ' The earlier value is restored rather than False, so suppression set by an outer
            ' caller such as applyTemplate stays in force.
            m_cancelAutoRedraw = prevSetting
        End If

        ' Pitch outside the range -90 to 0 is flagged with a yellow box and an error message; this
        ' check runs even while redraws are suppressed.
        If m_viewPitch.value > 0 Or m_viewPitch.value < -90 Then
            m_viewPitch.textBoxColor = Color.Yellow
            m_errProvider.SetError(m_viewPitchLbl, "The current pitch value means you are viewing the underside of the image.")
        Else
            m_viewPitch.textBoxColor = SystemColors.Window
            m_errProvider.SetError(m_viewPitchLbl, "")
        End If

        ' During a suppressed batch, slider changes update state only, and the caller redraws once
        ' at the end.
        If Not m_cancelAutoRedraw Then
            triggerRedraw()
        End If
    End Sub

    Public Sub toggleLegend(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_displayLegendOpt.CheckedChanged
        ' Many handlers call this with Nothing arguments just to refresh the legend, so it does
        ' nothing until a legend exists.
        If m_legend Is Nothing Then Exit Sub
        m_legend.visible = m_displayLegendOpt.Checked
        ' Cells are reloaded only while the legend is visible; a hidden legend keeps the flag set
        ' and rebuilds when it is next shown. loadCells receives the form itself, which supplies
        ' the entries through the CellStream members below.
        If m_legend.visible And m_rebuildLegend Then
            m_legend.loadCells(Me)
            m_rebuildLegend = False
        End If
        setDisplayPanelHeight()
        triggerRedraw()
    End Sub

    Public Sub legendPosChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_displayLegendPosOpt.SelectedIndexChanged
        If m_legend Is Nothing Then Exit Sub
        ' The combo index is cast straight to Legend.Positions, so the order of the list items
        ' must match the order of the enumeration.
        m_legend.position = CType(m_displayLegendPosOpt.SelectedIndex, Legend.Positions)
        triggerRedraw()
    End Sub

#End Region

#End Region

#Region " Parameter Providing "

    ''' <summary>
    ''' One slider serves both the view parameters and the compass, so the compass turns with the
    ''' terrain; the values are read live at draw time.
    ''' </summary>
    Public ReadOnly Property pitch() As Single Implements BasicViewProvider.ParameterProvider.pitch, Compass.OrientationProvider.pitch
        Get
            Return m_viewPitch.value
        End Get
    End Property

    Public ReadOnly Property roll() As Single Implements BasicViewProvider.ParameterProvider.roll, Compass.OrientationProvider.roll
        Get
            Return m_viewRoll.value
        End Get
    End Property

    Public ReadOnly Property xScale() As Single Implements BasicViewProvider.ParameterProvider.xScale
        Get
            ' The width slider supplies the x scale, the depth slider the y scale and the height
            ' slider the z scale.
            Return m_viewWidth.value
        End Get
    End Property

    Public ReadOnly Property xShift() As Single Implements BasicViewProvider.ParameterProvider.xShift
        Get
            Return m_viewXShift.value
        End Get
    End Property

    Public ReadOnly Property yScale() As Single Implements BasicViewProvider.ParameterProvider.yScale
        Get
            Return m_viewDepth.value
        End Get
    End Property

    Public ReadOnly Property yShift() As Single Implements BasicViewProvider.ParameterProvider.yShift
        Get
            Return m_viewYShift.value
        End Get
    End Property

    Public ReadOnly Property zScale() As Single Implements BasicViewProvider.ParameterProvider.zScale
        Get
            Return m_viewHeight.value
        End Get
    End Property

#End Region

#Region " LightingControl Interface "

    Public ReadOnly Property halfHeight() As Single Implements Compass.OrientationProvider.halfHeight
        Get
            ' Half the render target's size is returned as a Single, so an odd pixel height such
            ' as 301 gives 150.5.
            Return m_renderTarget.Height / 2.0F
        End Get
    End Property

    Public ReadOnly Property halfWidth() As Single Implements Compass.OrientationProvider.halfWidth
        Get
            Return m_renderTarget.Width / 2.0F
        End Get
    End Property

    Public ReadOnly Property position() As Compass.Positions Implements Compass.OrientationProvider.position
        Get
            'I don't see why making two identical enumerations is needed
            Return CType(m_displayCompassPosOpt.SelectedIndex, Compass.Positions)
        End Get
    End Property

    Public Sub setupLights(ByVal device As Microsoft.DirectX.Direct3D.Device) Implements LightingControl.setupLights
        Dim direction As Microsoft.DirectX.Vector3
        If m_lightOption.Checked Then
            ' Materials take their diffuse and ambient color from the vertex Color1, so the colors
            ' of the per-vertex color scheme stay visible under lighting. NormalizeNormals keeps
            ' shading correct when the view scales stretch the mesh.
            device.RenderState.NormalizeNormals = True
            device.RenderState.Lighting = True
            device.RenderState.DiffuseMaterialSource = Microsoft.DirectX.Direct3D.ColorSource.Color1
            device.RenderState.AmbientMaterialSource = Microsoft.DirectX.Direct3D.ColorSource.Color1

            With device.Lights(0)
                .Type = Microsoft.DirectX.Direct3D.LightType.Directional
                .Diffuse = m_lightColor.BackColor
                .Ambient = m_lightAmbient.BackColor

                ' A Direct3D directional light's Direction is the way the light travels, so "E"
                ' uses (-1, 0, 0), which shines westward from the east. NE (-1, -1, 0) becomes
                ' about (-0.707, -0.707, 0) after Normalize.
                If m_lightE.Checked Then
                    direction = New Microsoft.DirectX.Vector3(-1, 0, 0)
                ElseIf m_lightIn.Checked Then
                    direction = New Microsoft.DirectX.Vector3(0, 0, -1)
                ElseIf m_lightN.Checked Then
                    direction = New Microsoft.DirectX.Vector3(0, -1, 0)
                ElseIf m_lightNE.Checked Then
                    direction = New Microsoft.DirectX.Vector3(-1, -1, 0)
                ElseIf m_lightNW.Checked Then
                    direction = New Microsoft.DirectX.Vector3(1, -1, 0)
                ElseIf m_lightW.Checked Then
                    direction = New Microsoft.DirectX.Vector3(1, 0, 0)
                End If
                direction.Normalize()
                .Direction = direction

                ' In Managed DirectX the light's properties are sent to the device by Commit, and
                ' only then is light 0 switched on.
                .Commit()
                .Enabled = True
            End With
        Else
            ' With lighting off, normal normalization is turned off as well, since it is only
            ' needed for lighting calculations.
            device.RenderState.Lighting = False
            device.RenderState.NormalizeNormals = False
        End If
    End Sub

#End Region

#Region " ProgressReporter.Display Interface "

    Public Sub reset() Implements _3DTopography.ProgressReporter.Display.reset
        ' The bar always works in percent, so its range is fixed at 0 to 100 and callers report
        ' raw values to showProgress.
        m_progress.Minimum = 0
        m_progress.Maximum = 100
        m_progress.Value = 0
    End Sub

    Public Sub showProgress(ByVal value As Single, ByVal maxValue As Single) Implements _3DTopography.ProgressReporter.Display.showProgress
        m_progress.Minimum = 0
        m_progress.Maximum = 100
        ' Raw progress is converted to a percentage; for example, 25 of 200 gives 12.5, which CInt
        ' rounds to even, giving 12.
        m_progress.Value = CInt(value / maxValue * 100)
    End Sub

#End Region

#Region " Cell Stream Interface "

    'Returns Nothing when stream has reached the end
    Public Function getNext() As LegendEntry Implements CellStream.getNext
        ' m_curCell is the index of the next cell to hand out; it moves forward after the bounds
        ' check, so the returned item is the one at the old index.
        If m_curCell >= m_cells.Count Then
            Return Nothing
        End If

        m_curCell += 1
        Return CType(m_cells(m_curCell - 1), LegendEntry)
    End Function

    'Starts stream back at the first object
    Public Sub resetCellStream() Implements CellStream.reset
        Dim i As Integer
        ' The cell list is rebuilt from the current window state on each reset, so the legend
        ' shows grid details first, then boundaries, color data, color entries and the image
        ' overlay, in that order.
        m_cells.Clear()
        m_curCell = 0
        If Not m_points Is Nothing Then
            ' The nine flags are created once and then kept across resets; by default only the
            ' first flag (the grid name) is visible, and indexes 0 to 8 match the nine grid cells
            ' below.
            If m_visibleGridCells Is Nothing Then
                m_visibleGridCells = New ArrayList
                m_visibleGridCells.AddRange(New Boolean() {True, False, False, False, False, False, False, False, False})
            End If
            GRDFileCell.clearGRDList()
            ' The parenthesised suffix is removed from the label; for "D:\t.grd (x)" InStrRev
            ' gives 10, Left takes 9 characters and Trim leaves "D:\t.grd".
            Dim gridName As String = Strings.Left(m_pointFileNameLbl.Text, InStrRev(m_pointFileNameLbl.Text, "(") - 1).Trim
            ' Names longer than 25 characters are shortened to the file name without its folder,
            ' to keep the legend narrow.
            If gridName.Length <= 25 Then
                m_cells.Add(New GRDFileCell("Name", gridName, m_visibleGridCells, 0, Me))
            Else
                m_cells.Add(New GRDFileCell("Name", System.IO.Path.GetFileName(gridName), m_visibleGridCells, 0, Me))
            End If
            m_cells.Add(New GRDFileCell("Num Rows", m_points.numRows, m_visibleGridCells, 1, Me))
            m_cells.Add(New GRDFileCell("Num Columns", m_points.numColumns, m_visibleGridCells, 2, Me))
            ' The format shows three decimals with thousands separators, so 1234567.5 appears as
            ' "1,234,567.500".
            m_cells.Add(New GRDFileCell("X Minimum", Format(m_points.xyDimensions.left, "###,###,##0.000"), m_visibleGridCells, 3, Me))
            m_cells.Add(New GRDFileCell("X Maximum", Format(m_points.xyDimensions.right, "###,###,##0.000"), m_visibleGridCells, 4, Me))
            m_cells.Add(New GRDFileCell("Y Minimum", Format(m_points.xyDimensions.bottom, "###,###,##0.000"), m_visibleGridCells, 5, Me))
            m_cells.Add(New GRDFileCell("Y Maximum", Format(m_points.xyDimensions.top, "###,###,##0.000"), m_visibleGridCells, 6, Me))
            m_cells.Add(New GRDFileCell("Z Minimum", Format(m_points.zMin, "###,###,##0.000"), m_visibleGridCells, 7, Me))
            m_cells.Add(New GRDFileCell("Z Maximum", Format(m_points.zMax, "###,###,##0.000"), m_visibleGridCells, 8, Me))
        End If
        If Not m_boundaryList Is Nothing Then
            For i = 0 To m_boundaryList.numFiles - 1
                m_cells.Add(m_boundaryList(i))
            Next
        End If
        If Not m_colorList Is Nothing Then
            ' Data-file schemes (index 3 or 4) add a cell for the data file; every scheme except
            ' solid color also lists its individual color entries.
            If m_colorSchemeOpt.SelectedIndex > 2 Then
                m_cells.Add(New ColorDataFileCell(Me))
            End If
            If m_colorSchemeOpt.SelectedIndex <> 0 Then
                For i = 0 To m_colorList.numColors - 1
                    m_cells.Add(m_colorList.cell(i))
                Next
            End If
        End If
        If Not (m_texturer Is Nothing) Then
            ' The overlay entry appears only while a texturer is set.
            m_cells.Add(New ImageOverlayCell(Me))
        End If
    End Sub

#End Region

#Region " Templates.TemplateEnabled Interface "

    ''' <summary>
    ''' The order of the Add calls fixes each class's index, which classEnabled and generateTemplate
    ''' use; every class starts enabled.
    ''' </summary>
    Private Sub setupClasses()
        m_classes.Add(New SimpleClass("Legend", New TemplateSetting() {New LegendGRDItemsVisibleSetting(Me), _
             New LegendColorDataFileEntrySetting(), _
             New LegendImageOverlayEntrySetting(), _
             New LegendSectionNamesSetting()}))
        m_classes.Add(New SimpleClass(section_displayAndPrint, New Templates.TemplateSetting() _
             {New ShowCompassSetting(Me), _
              New CompassPositionSetting(Me), _
              New ShowLegendSetting(Me), _
              New LegendPositionSetting(Me), _
              New ShowImageFrameSetting(Me), _
              New DisplaySetting(Me)}))
        m_classes.Add(New SimpleClass(section_gridFile, New TemplateSetting() {New GridFileSetting(Me)}))
        m_classes.Add(New SimpleClass(section_view, New TemplateSetting() _
                          {New XShiftSetting(Me), _
                           New YShiftSetting(Me), _
                           New WidthSetting(Me), _
                           New DepthSetting(Me), _
                           New HeightSetting(Me), _
                           New LockAspectRatioSetting(Me), _
                           New PitchSetting(Me), _
                           New RollSetting(Me)}))
        m_classes.Add(New SimpleClass(section_lighting, New TemplateSetting() {New EnableLightingSetting(Me), New LightColorSetting(Me), New AmbientColorSetting(Me), New LightPositionSetting(Me)}))
        ' Color and boundary settings use their own class types, while the other sections are
        ' SimpleClass lists of individual settings bound to this window.
        m_classes.Add(New ColorClass(Me))
        m_classes.Add(New BoundaryFilesClass(Me))
        m_classes.Add(New SimpleClass(section_image, New TemplateSetting() {New ImageOverlaySetting(Me)}))
        m_classes.Add(New SimpleClass(section_redraw, New TemplateSetting() {New RedrawSetting(Me)}))

        ' The enabled array is sized to match m_classes, so flag i always refers to class i.
        ReDim m_enabledClasses(m_classes.Count - 1)
        For i As Integer = 0 To m_classes.Count - 1
            m_enabledClasses(i) = True
        Next
    End Sub

    ''' <summary>
    ''' Brackets are needed because Class is a Visual Basic keyword.
    ''' </summary>
    Public ReadOnly Property [class](ByVal index As Integer) As Templates.TemplateClass Implements Templates.TemplateEnabled.class
        Get
            Return CType(m_classes(index), Templates.TemplateClass)
        End Get
    End Property

    Public ReadOnly Property numClasses() As Integer Implements Templates.TemplateEnabled.numClasses
        Get
            Return m_classes.Count
        End Get
    End Property

    Public Sub applyTemplate(ByVal template As Templates.Template) Implements Templates.TemplateEnabled.applyTemplate
        ' Redraws are suppressed while settings are applied, so many control changes do not each
        ' trigger a render. The previous flag value is saved so that an outer suppression
        ' survives.
        Dim originalCursor As Cursor = Me.Cursor
        Dim originalAutoRedrawSetting As Boolean = m_cancelAutoRedraw
        m_cancelAutoRedraw = True

        Try
            ' Refresh paints the window before the wait cursor appears and the slower work starts.
            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor
            For i As Integer = 0 To template.numClasses - 1
                'Prepare the class if necessary (for presets)
                'Presets make things really icky...
                If TypeOf template.class(i) Is WindowClass Then
                    ' preRestore and postRestore bracket each WindowClass's settings; classes and
                    ' settings that are not window types are skipped.
                    CType(template.class(i), WindowClass).preRestore()
                End If

                'Load the new settings
                For j As Integer = 0 To template.class(i).numSettings - 1
                    If TypeOf template.class(i).setting(j) Is WindowSetting Then
                        ' Each WindowSetting writes its value into this window's controls, which
                        ' can fire the handlers above; those handlers see m_cancelAutoRedraw set.
                        CType(template.class(i).setting(j), WindowSetting).applyTo(Me)
                    End If
                Next

                'Do any closing work on the class if necessary
                If TypeOf template.class(i) Is WindowClass Then
                    CType(template.class(i), WindowClass).postRestore()
                End If
            Next

            'Update other stuff as necessary
            toggleLegend(Nothing, Nothing)
        Catch ex As Exception
            ' An exception stops the remaining classes from loading, but settings already applied
            ' stay in effect.
            MsgBox("An error prevented the template from being loaded.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
        End Try

        ' These lines sit after the Try rather than in a Finally; because the Catch handles every
        ' Exception, they still run after a failure.
        Me.Cursor = originalCursor
        m_cancelAutoRedraw = originalAutoRedrawSetting
    End Sub

    Public Property classEnabled(ByVal index As Integer) As Boolean Implements Templates.TemplateEnabled.classEnabled
        Get
            Return m_enabledClasses(index)
        End Get
        Set(ByVal Value As Boolean)
            ' The flags only affect generateTemplate; applyTemplate does not check them.
            m_enabledClasses(index) = Value
        End Set
    End Property

    Public Function generateTemplate() As Templates.Template Implements Templates.TemplateEnabled.generateTemplate
        Dim i As Integer

        Dim i_numEnabled As Integer
        ' Two passes are used: the first counts enabled classes so the array can be sized exactly.
        ' For example, nine classes with two disabled give seven slots.
        For i = 0 To m_classes.Count - 1
            If m_enabledClasses(i) Then
                i_numEnabled += 1
            End If
        Next

        Dim filteredClasses() As SimpleClass
        If i_numEnabled > 0 Then
            ReDim filteredClasses(i_numEnabled - 1)
            Dim i_filterInd As Integer
            For i = 0 To m_classes.Count - 1
                If m_enabledClasses(i) Then
                    ' Each enabled class is wrapped in a new SimpleClass built from it, and
                    ' i_filterInd fills the slots in order without gaps.
                    filteredClasses(i_filterInd) = New SimpleClass(CType(m_classes(i), TemplateClass))
                    i_filterInd += 1
                End If
            Next
        End If

        ' When no class is enabled the array is never allocated, and Nothing is passed to
        ' SimpleTemplate.
        Return New SimpleTemplate(filteredClasses)
    End Function

#End Region

End Class

Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Imaging
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports TwoDGeom
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

' Renders a topography display
Partial Public Class MainWindow2
    Inherits System.Windows.Forms.Form
    Implements BasicViewProvider.ParameterProvider, _
               Compass.OrientationProvider, _
               LightingControl, _
               ProgressReporter.Display, _
               CellStream, _
               Templates.TemplateEnabled, _
               Templates.TemplateBuilder

    ' Set up the document
    ' ---------------------------------------------------------------------------
    Private Sub initializeDocument()
        ' Holds back triggerRedraw while the defaults below are set, since many of these
        ' assignments fire change handlers that would otherwise redraw once each. It is released
        ' again just before the single redraw further down.
        Me.m_cancelAutoRedraw = True

        ' The BasicViewProvider is handed this form as its ParameterProvider, so pitch, roll,
        ' scale and shift are read live from the view sliders each time the scene is drawn. The
        ' compass further down needs the device this renderer creates, so the renderer must come
        ' first.
        Me.m_renderer = New Renderer( _
            m_renderTarget, System.Drawing.Color.White, New BasicViewProvider(m_renderTarget, Me), 0, New DepthBufferSettings, False)
        ' The legend's section callback only calls triggerRedraw, so an aesthetic change repaints
        ' without setting any rebuild flag.
        Me.m_legend = New Legend(New Legend.sectionChanged(AddressOf legendAestheticsChanged))
        ' This form is the CellStream: the legend calls resetCellStream and then getNext until
        ' Nothing. resetCellStream skips the grid cells if no point buffer is loaded yet.
        Me.m_legend.loadCells(Me)
        ' Added as a graphics step, so the legend is drawn on every paint, not just once.
        Me.m_renderer.addGraphicsStep(Me.m_legend)
        ' The combo index mirrors the Legend.Positions value; legendPosChanged casts the index
        ' straight back, so the item order must match the enumeration.
        Me.m_displayLegendPosOpt.SelectedIndex = Me.m_legend.position

        ' With the legend option still unchecked, this collapses the legend configuration panel to
        ' a height of 1 and stacks the display options beneath it.
        Me.setDisplayPanelHeight()

        ' If this changes the selection, the scheme handler builds a SolidColorer from the picture
        ' box colour. Setting BackColor on the next line then reaches that colorer through
        ' changeSolidColor.
        Me.m_colorSchemeOpt.SelectedIndex = 0
        Me.m_colorSchemeColorPic.BackColor = Color.Black
        ' Loads a FlatPointStream grid captioned "(Random)" so a surface exists before any file is
        ' chosen; this creates the m_points that the boundary stage below and clearTexture use.
        Me.randomPointFile(Nothing, Nothing)

        ' Needs the renderer's device, so it must follow the renderer's construction.
        Me.m_compass = New Compass(Me.m_renderer.device, Me)
        Me.m_displayCompassPosOpt.SelectedIndex = 0

        ' Checking the option fires setDrawMode, which sets the renderer's draw mode to wireframe.
        Me.m_displayWireframeOpt.Checked = True
        ' A hardware renderer gets automatic redraw. A software one gets manual redraw, where
        ' triggerRedraw only turns the redraw button yellow.
        If Me.m_renderer.isHardware Then
            Me.m_redrawAutoOpt.Checked = True
        Else
            Me.m_redrawManualOpt.Checked = True
        End If

        ' While m_cancelAutoRedraw is True, viewChanged skips the locked-aspect rescaling, so
        ' width and depth take these exact values rather than scaling each other.
        Me.m_displayFrameOpt.Checked = True
        Me.m_viewWidth.value = 100.0F
        Me.m_viewDepth.value = 100.0F
        Me.m_viewHeight.value = 25.0F
        ' -60 lies inside the -90 to 0 range that viewChanged accepts without a pitch warning.
        Me.m_viewPitch.value = -60.0F
        Me.m_viewRoll.value = -45.0F
        ' setupLights turns the NE option into the direction (-1, -1, 0), normalised.
        Me.m_lightNE.Checked = True

        Me.m_boundaryList = New BoundaryFileList(Me.m_boundaryFilesPanel, Me)
        ' The containment check keeps the boundary stage from being added twice to the texture
        ' pipeline.
        If Not Me.m_points.geoTexture.stages.contains(Me.m_boundaryList) Then
            Me.m_points.geoTexture.stages.addStage(Me.m_boundaryList)
        End If

        ' Clears any texture and sets both rebuild flags; the redraw it asks for is swallowed by
        ' m_cancelAutoRedraw.
        Me.clearTexture(True)

        ' Releasing the flag and then calling triggerRedraw once gives a single redraw for all the
        ' defaults above.
        Me.m_cancelAutoRedraw = False
        Me.m_rebuildLegend = True
        Me.triggerRedraw()

        Dim cmd As String
        ' Trims spaces first and then quote characters, so a quoted path with spaces works: "my
        ' map.sw3dd" (with quotes) becomes my map.sw3dd.
        cmd = Microsoft.VisualBasic.Command.Trim.Trim(""""c)
        If cmd <> "" Then
            Try
                If System.IO.File.Exists(cmd) Then
                    Dim ext As String
                    ' Upper-casing the extension makes the comparisons below case-insensitive.
                    ext = System.IO.Path.GetExtension(cmd).ToUpper
                    If ext = "." & TEMPLATE_FILE_EXT.ToUpper Or _
                       UCase(ext) = ".SW3DT" _
                    Then
                        ' Passing the path as the sender makes loadTemplate skip its file dialog.
                        Me.loadTemplate(cmd, Nothing)
                    ElseIf ext = "." & DOC_XML_EXT.ToUpper Then
                        ' Only the XML document extension uses the SOAP formatter; any other
                        ' existing file is read as a binary document.
                        Me.openDocument(cmd, New SoapFormatter)
                    Else
                        Me.openDocument(cmd, New BinaryFormatter)
                    End If
                End If
            Catch ex As Exception
                ' Any exception that escapes the loaders lands here. The form keeps the defaults
                ' set above.
                MsgBox("Could not load the file """ & cmd & """ specified in the command line.", MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub

    ' Close event
    ' ---------------------------------------------------------------------------
    Private Sub allDone(ByVal sender As Object, ByVal args As System.EventArgs) Handles MyBase.Closed
        ' m_points can be Nothing if no grid was ever loaded successfully. The point buffer is
        ' killed before the renderer.
        If Not Me.m_points Is Nothing Then Me.m_points.kill()
        Me.m_renderer.kill()
    End Sub

    ' Event which should cause the display to be redrawn (or to prompt).
    ' ---------------------------------------------------------------------------
    Private Sub triggerRedraw()
        ' The flag is set during batches such as initialisation and template loading, so nothing
        ' happens then, not even the yellow prompt.
        If Not Me.m_cancelAutoRedraw Then
            ' "Always" redraws even when a rebuild is pending. "Auto" redraws only when no rebuild
            ' is pending, so costly rebuilds wait for the user.
            If Me.m_redrawAlwaysOpt.Checked Then
                Me.redraw(Nothing, Nothing)
            Else
                If Me.m_redrawAutoOpt.Checked And Not Me.m_needsRebuild Then
                    Me.redraw(Nothing, Nothing)
                Else
                    ' The yellow button and its tooltip stay until redraw succeeds and resets
                    ' them.
                    Me.m_cmdRedraw.BackColor = Color.Yellow
                    Me.m_tips.SetToolTip(Me.m_cmdRedraw, "The image has changed and needs to be redrawn.")
                End If
            End If
        End If
    End Sub

    ' Actually redraw the display.
    ' ---------------------------------------------------------------------------
    Private Sub redraw(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_cmdRedraw.Click
        Dim old As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor

            ' A minimised window is not drawn, and the rebuild flags stay set for the next redraw.
            If Me.WindowState = FormWindowState.Minimized Then
                ' Needed because the Exit Sub skips the restore at the end.
                Me.Cursor = old
                Exit Sub
            End If

            ' m_needsRebuild is cleared only after build returns. If build throws, the flag stays
            ' set and the next redraw tries again.
            If Me.m_needsRebuild Then
                Me.m_points.build()
                Me.m_needsRebuild = False
            End If
            ' Unlike toggleLegend, this reloads the legend cells even while the legend is hidden.
            If Me.m_rebuildLegend Then
                Me.m_legend.loadCells(Me)
                Me.m_rebuildLegend = False
            End If
            ' Paints with the draw mode last chosen through setDrawMode.
            Me.m_renderer.paint(Me.m_renderer.drawMode, False)
            Me.m_cmdRedraw.BackColor = SystemColors.Control
            Me.m_tips.SetToolTip(Me.m_cmdRedraw, "")
        Catch ex As Exception
            ' On failure the redraw button keeps its yellow prompt, because its reset is skipped.
            MsgBox("An error prevented the image from being drawn.", MsgBoxStyle.Exclamation)
        End Try
        Me.Cursor = old
    End Sub

    ' Create the frame and compass on the rendering target
    ' ---------------------------------------------------------------------------
    Private Sub setupDrawingObjects()
        ' The frame is created once on the device and afterwards only rebuilt for the new points.
        If Me.m_frame Is Nothing Then
            Me.m_frame = New BoxFrame(Me.m_points, Me.m_renderer.device)
        Else
            Me.m_frame.rebuild(Me.m_points)
        End If
        Me.m_frame.visible = Me.m_displayFrameOpt.Checked

        ' The element list is rebuilt as points and then frame. The compass is dropped here too,
        ' so toggleCompass re-adds it if its option is checked, because its containment check now
        ' finds it missing.
        Me.m_renderer.clearDrawElements()
        Me.m_renderer.addDrawElement(Me.m_points)
        Me.m_renderer.addDrawElement(Me.m_frame)
        Me.toggleCompass(Nothing, Nothing)
    End Sub

    ' Load an image file for texturing
    ' ---------------------------------------------------------------------------
    Private Sub applyTexturer(ByVal filename As String)
        ' Passing Nothing as the calibration data marks the first argument as a file name.
        Me.applyTexturer(filename, Nothing)
    End Sub
    ''' <summary>
    ''' bitmap is a file path when calibrationData is Nothing. Otherwise it is saved image data
    ''' restored together with its calibration.
    ''' </summary>
    Private Sub applyTexturer(ByVal bitmap As Object, ByVal calibrationData As Object)
        Dim old As Cursor = Me.Cursor
        Try
            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor

            ' Removes the previous texturer stage without redrawing; the triggerRedraw at the end
            ' covers both changes.
            Me.clearTexture(False)
            If calibrationData Is Nothing Then
                Me.m_texturer = New SimpleTextureAligner( _
                                    Me.m_renderer.device, _
                                    bitmap, _
                                    Me)
                ' The label shows the image path. When a saved texture is restored, it shows
                ' "(Saved)" instead.
                Me.m_textureFileLbl.Text = bitmap
            Else
                Me.m_texturer = _
                    New SimpleTextureAligner( _
                        bitmap, _
                        Me.m_renderer.device, _
                        calibrationData)
                Me.m_textureFileLbl.Text = "(Saved)"
            End If
            ' The texture stage goes ahead of any boundary stage already in the pipeline, matching
            ' the order loadPoints uses.
            Me.m_points.geoTexture.stages.addStageFirst(Me.m_texturer)
            Me.m_textureConfigCmd.Enabled = True
            ' A new texture changes the built surface, so a rebuild is needed, and the legend
            ' gains an image overlay cell.
            Me.m_needsRebuild = True
            Me.m_rebuildLegend = True
            Me.toggleLegend(Nothing, Nothing)
            Me.triggerRedraw()
        Catch ex As Exception
            MsgBox("An error prevented the texture from being loaded.", MsgBoxStyle.Exclamation)
        End Try
        Me.Cursor = old
    End Sub
    ''' <summary>
    ''' The parameter shadows the method name; Me.triggerRedraw below still calls the method.
    ''' </summary>
    Private Sub clearTexture(Optional ByVal triggerRedraw As Boolean = True)
        If Not Me.m_texturer Is Nothing Then
            ' After the stage is removed, the geo texture is rendered again so the old image no
            ' longer appears on it.
            Me.m_points.geoTexture.stages.removeStage(Me.m_texturer)
            Me.m_texturer = Nothing
            Me.m_points.geoTexture.render()
        End If
        Me.m_textureFileLbl.Text = "(None)"
        Me.m_textureConfigCmd.Enabled = False
        ' Both flags are set even when no texture was loaded, so the next redraw always rebuilds.
        Me.m_needsRebuild = True
        Me.m_rebuildLegend = True
        Me.toggleLegend(Nothing, Nothing)
        If triggerRedraw Then Me.triggerRedraw()
    End Sub

    ' Show a point stream's point file on the rendering target
    ' ---------------------------------------------------------------------------
    Private Sub loadPoints(ByVal stream As OrthogonalPointStream, ByVal caption As String)
        Dim old As Cursor = Me.Cursor
        Try
            ' Lets pending paints happen before the long load.
            Me.Refresh() ' Make sure the hardware cursor has updated before waiting.
            Me.Cursor = Cursors.WaitCursor

            ' Clear the render target and load the new file
            If Not Me.m_points Is Nothing Then Me.m_points.kill()
            ' Cleared before the new buffer is built, so the old grid's dimensions are not carried
            ' over.
            GlobalDimensioner.clear()
            ' Read from 3DD.INI beside the executable, with "40" as the default. The string is
            ' converted implicitly, so non-numeric text throws and is reported by the Catch below.
            Dim divisions As Integer = _
                INIWriter.INI.readINIString( _
                   System.IO.Path.Combine(VB6.GetPath, "3DD.INI"), _
                   "PointBuffer", "numTriangles", "40")
            ' Zero or negative values fall back to 40.
            If divisions <= 0 Then
                divisions = 40
            End If
            Me.m_points = New PointBuffer(stream, Me.m_renderer, divisions)

            ' Setup controls specific to certain types of data
            Dim extents As TwoDGeom.Rectangle = TwoDGeom.Rectangle.fromLTRB(-180.0F, 75.0F, -60.0F, 15.0F)
            ' Downloading is offered only when the grid region lies wholly inside this fixed
            ' rectangle.
            Me.m_textureDownloadCmd.Enabled = extents.contains(Me.m_points.region)

            ' Setup the point file's coloring and texture and build it
            Me.m_points.lightingControl = Me
            ' The new buffer inherits the current colorer, so the chosen colour scheme survives a
            ' grid change.
            Me.m_points.colorer = Me.m_colorer
            ' The texture is re-added before the boundaries, so the stage order matches
            ' addStageFirst in applyTexturer.
            If Not Me.m_texturer Is Nothing Then Me.m_points.geoTexture.stages.addStage(Me.m_texturer)
            If Not Me.m_boundaryList Is Nothing Then Me.m_points.geoTexture.stages.addStage(Me.m_boundaryList)
            ' After the build, zMin and zMax are known and go into the label as "caption (min to
            ' max)", for example "(Random) (0.00 to 12.50)". resetCellStream strips from the last
            ' "(" on, which gives "(Random)".
            Me.m_points.build()

            ' Make sure compass and cube reflect new view window.
            Me.setupDrawingObjects()

            ' Configure the point file label
            Me.m_pointFileNameLbl.Text = caption & " (" & Format(Me.m_points.zMin, "#,##0.00") & " to " & Format(Me.m_points.zMax, "#,##0.00") & ")"
        Catch ex As Exception
            MsgBox("An error prevented the point data from being loaded.", MsgBoxStyle.Exclamation)
        End Try
        Me.Cursor = old
    End Sub

    ' Set how colors are mapped to vertexes
    ' ---------------------------------------------------------------------------
    Private Sub setupDataFileColorer( _
                    ByVal stream As PointStream, ByVal text As String)
        Dim old As Cursor = Me.Cursor
        Try
            Me.Refresh() ' Make sure the hardware cursor has updated before waiting.
            Me.Cursor = Cursors.WaitCursor

            Dim colorer As Colorer
            ' Index 3 is the data-file gradient scheme; index 4, data-file ranges, falls to the
            ' Else.
            If Me.m_colorSchemeOpt.SelectedIndex = 3 Then ' Gradient 
                colorer = New GradientListColorer(Me.m_colorList)
            Else ' Ranges
                colorer = New NormalListColorer(Me.m_colorList)
            End If
            ' The wrapper pairs the data stream with the colour list; its zMin and zMax come from
            ' the data, not from the displayed grid.
            Dim wrapper As PointFileWrapper = New PointFileWrapper(stream, colorer)
            ' Gives "name (min to max)" with three decimals. The scheme handler strips that suffix
            ' to recover the name when it re-wraps the same data.
            Me.m_colorSchemeDataFileLbl.Text = _
                text & " (" & Format(wrapper.zMin, "#,##0.000") & " to " & _
                Format(wrapper.zMax, "#,##0.000") & ")"
            Me.m_colorer = wrapper
            ' The displayed grid is recoloured from the data file; the rebuild flag makes the next
            ' redraw apply it.
            Me.m_points.colorer = Me.m_colorer
            Me.m_needsRebuild = True
            Me.m_rebuildLegend = True
            Me.toggleLegend(Nothing, Nothing)
            Me.triggerRedraw()
        Catch ex As Exception
            MsgBox("An error prevented the coloring information from being loaded.", MsgBoxStyle.Exclamation)
        End Try
        Me.Cursor = old
    End Sub

    ' Show appropriate controls for the coloring scheme, and then set the 
    ' position of the coloring controls.
    ' ---------------------------------------------------------------------------
    Private Sub setColoringPanelHeight()
        Me.m_colorSchemeOpt.Visible = True
        ' Matched on the lower-cased item text. Text matching no Case leaves the panels as they
        ' were.
        Select Case LCase(Me.m_colorSchemeOpt.Text)
            Case "single color"
                Me.m_colorSchemeColorListPanel.Visible = False
                Me.m_colorSchemeFilePanel.Visible = False
                Me.m_colorSchemeSingleColorPanel.Visible = True
            Case "elevation gradient", "elevation ranges"
                Me.m_colorSchemeColorListPanel.Visible = True
                Me.m_colorSchemeFilePanel.Visible = False
                Me.m_colorSchemeSingleColorPanel.Visible = False
            Case "data file gradient", "data file ranges"
                Me.m_colorSchemeColorListPanel.Visible = True
                Me.m_colorSchemeFilePanel.Visible = True
                Me.m_colorSchemeSingleColorPanel.Visible = False
        End Select
        ' Stacks the visible children with a 6-pixel gap, in Controls order. Example: heights 21
        ' and 40 give tops 0 and 27 and a panel height of 73, which includes the trailing gap.
        Dim ctrl As Control, pos As Integer = 0
        For Each ctrl In Me.m_coloringPanel.Controls
            If ctrl.Visible Then
                ctrl.Top = pos
                pos = pos + ctrl.Height + 6
            End If
        Next
        Me.m_coloringPanel.Height = pos
        ' The coloring panel's height has changed, so the outer settings panel is restacked.
        Me.reformSettingsPanel()
    End Sub

    ' Update the display panel to reflect changes
    ' ---------------------------------------------------------------------------
    Private Sub setDisplayPanelHeight()
        With Me.m_displayLegendConfigPanel
            ' With the legend off, the configuration panel is emptied and shrunk to height 1, and
            ' the frame option moves up to take its place.
            If Not Me.m_displayLegendOpt.Checked Then
                .Controls.Clear()
                .Height = 1
                .Visible = False
                Me.m_displayFrameOpt.Top = .Top
            Else
                ' The legend fills the panel with its own configuration controls, which sets the
                ' height used on the next line.
                Me.m_legend.setupConfiguration(Me.m_displayLegendConfigPanel, 5)
                .Visible = True
                Me.m_displayFrameOpt.Top = .Top + .Height + 3
            End If
        End With
        ' Each option is placed under the previous one, so the panel's height ends at the bottom
        ' of the print button.
        Me.m_displayNormalOpt.Top = Me.m_displayFrameOpt.Top + Me.m_displayFrameOpt.Height + 6
        Me.m_displayWireframeOpt.Top = Me.m_displayNormalOpt.Top + Me.m_displayNormalOpt.Height + 2
        Me.m_displayPointsOpt.Top = Me.m_displayWireframeOpt.Top + Me.m_displayWireframeOpt.Height + 2
        Me.m_displayExportCmd.Top = Me.m_displayPointsOpt.Top + Me.m_displayPointsOpt.Height + 6
        Me.m_displayPrintCmd.Top = Me.m_displayExportCmd.Top + Me.m_displayExportCmd.Height
        Me.m_displayPanel.Height = Me.m_displayPrintCmd.Top + Me.m_displayPrintCmd.Height
        Me.reformSettingsPanel()
    End Sub

    ' Reposition everything on the settings panel so that panels aren't
    ' overlapping and so everything fits.
    ' ---------------------------------------------------------------------------
    Private Sub reformSettingsPanel()
        ' AutoScrollPosition.Y is zero or negative, so positions stay right while scrolled.
        ' Example: scrolled down 50 puts the first visible control at -47.
        Dim ctrl As Control, pos As Integer = 3 + Me.m_settingsPanel.AutoScrollPosition.Y

        For Each ctrl In Me.m_settingsPanel.Controls
            If ctrl.Visible Then
                ctrl.Top = pos
                pos += ctrl.Height + 10
            End If
        Next
    End Sub

    ' Display link clicked events.
    ' ---------------------------------------------------------------------------
    Private Sub m_redrawPanelHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_redrawPanelHeader.LinkClicked
        ' Each header toggles its section and restacks the settings panel so no gap or overlap is
        ' left.
        Me.m_redrawPanel.Visible = Not Me.m_redrawPanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_displayHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_DisplayHeader.LinkClicked
        Me.m_displayPanel.Visible = Not Me.m_displayPanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_fileHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_fileHeader.LinkClicked
        Me.m_filePanel.Visible = Not Me.m_filePanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_lightingHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_lightingHeader.LinkClicked
        Me.m_lightingPanel.Visible = Not Me.m_lightingPanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_viewHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_viewHeader.LinkClicked
        Me.m_viewPanel.Visible = Not Me.m_viewPanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_lblPointsFile_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_pointsFileHeader.LinkClicked
        Me.m_pointsFilePanel.Visible = Not Me.m_pointsFilePanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_coloringLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_coloringHeader.LinkClicked
        ' The coloring section goes through setColoringPanelHeight, which also restacks its inner
        ' panels before the outer panel.
        Me.m_coloringPanel.Visible = Not Me.m_coloringPanel.Visible
        Me.setColoringPanelHeight()
    End Sub

    Private Sub m_boundaryLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_boundaryFilesHeader.LinkClicked
        Me.m_boundaryFilesPanel.Visible = Not Me.m_boundaryFilesPanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub m_textureHeader_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles m_textureHeader.LinkClicked
        Me.m_texturePanel.Visible = Not Me.m_texturePanel.Visible
        Me.reformSettingsPanel()
    End Sub

    Private Sub downloadTexture(ByVal sender As Object, ByVal args As EventArgs) Handles m_textureDownloadCmd.Click
        Dim form As GetAerialPhotoOnline
        ' The dialog is given the grid region to fetch imagery for.
        form = New GetAerialPhotoOnline(Me.m_points.region, Me.m_renderer)

        ' If they don't want the image, we can just return
        If form.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' Records the image's bounds in 3DD.INI under a section named by the image's file name,
        ' using the keys exists, left, top, right and bottom.
        Dim iniPath As String = System.IO.Path.Combine(VB6.GetPath, "3DD.INI")
        Dim filename As String = form.filename
        With Me.m_points.region
            INIWriter.INI.saveKey(iniPath, filename, "exists", "true")
            INIWriter.INI.saveKey(iniPath, filename, "left", .left.ToString)
            INIWriter.INI.saveKey(iniPath, filename, "top", .top.ToString)
            INIWriter.INI.saveKey(iniPath, filename, "right", .right.ToString)
            INIWriter.INI.saveKey(iniPath, filename, "bottom", .bottom.ToString)
        End With

        Me.applyTexturer(filename)
    End Sub

    ' Event handlers for the legend and boundary lists
    ' ---------------------------------------------------------------------------
    Private Sub legendAestheticsChanged(ByVal sender As Object, ByVal args As EventArgs) Handles m_colorList.legendChanged, m_boundaryList.legendChanged
        ' Appearance changes only repaint; no rebuild flag is set.
        Me.triggerRedraw()
    End Sub

    ' Ask the user for a file name, and then load that file     
    ' ---------------------------------------------------------------------------
    Private Sub openDocument(ByVal sender As Object, ByVal e As EventArgs) Handles m_fileLoadCmd.Click
        Dim dlg As OpenFileDialog
        dlg = New OpenFileDialog()
        With dlg
            ' Last-used folders are stored in the settings under the executable's name, falling
            ' back to the current directory.
            .InitialDirectory = GetSetting(VB6.GetEXEName(), "Directories", "File", CurDir)
            .CheckFileExists = True
            .Filter = "3D Display Documents|*.sw3dd|XML Files|*.xml"
            .FilterIndex = 1
            .Title = "Open Document"
            .ValidateNames = True
            If .ShowDialog(Me) = DialogResult.OK Then
                SaveSetting(VB6.GetEXEName(), "Directories", "File", IO.Path.GetDirectoryName(.FileName))
                ' Filter 2 (XML) reads with the SOAP formatter; every other index reads binary.
                Select Case .FilterIndex
                    Case 2
                        Me.openDocument(.FileName, New SoapFormatter)
                    Case Else
                        Me.openDocument(.FileName, New BinaryFormatter)
                End Select
            End If
        End With
    End Sub

    ' Ask for a file name and save the current settings to the specified file
    ' ---------------------------------------------------------------------------
    Private Sub saveDocumentAs(ByVal sender As Object, ByVal e As EventArgs) Handles m_fileSaveAsCmd.Click
        Dim dlg As SaveFileDialog
        dlg = New SaveFileDialog()
        With dlg
            .InitialDirectory = GetSetting(VB6.GetEXEName(), "Directories", "File", CurDir)
            .AddExtension = True
            .FileName = Me.m_filename
            .Filter = "3D Display Documents|*.sw3dd|XML Files|*.xml"
            .FilterIndex = 1
            .OverwritePrompt = True
            .Title = "Save Document"
            .ValidateNames = True
            If .ShowDialog(Me) = DialogResult.OK Then
                SaveSetting(VB6.GetEXEName(), "Directories", "File", IO.Path.GetDirectoryName(.FileName))
                ' FilterIndex follows the Filter string order: 1 is binary and 2 is SOAP XML.
                Select Case .FilterIndex
                    Case 1 ' Binary File
                        Me.saveDocument(.FileName, New BinaryFormatter())
                    Case 2 ' XML
                        Me.saveDocument(.FileName, New SoapFormatter())
                End Select
            End If
        End With
    End Sub

    ' Save to the current file name, or pass it on to a function that asks for a file name
    ' ---------------------------------------------------------------------------
    Private Sub saveDocument(ByVal sender As Object, ByVal e As EventArgs) Handles m_fileSaveCmd.Click
        ' With no current file name, Save falls through to Save As; otherwise it rewrites the file
        ' with the formatter held in m_formatter.
        If Me.m_filename = "" Then
            Me.saveDocumentAs(Nothing, Nothing)
        Else
            Me.saveDocument(m_filename, Me.m_formatter)
        End If
    End Sub

    ' Configure the current texturer
    ' ---------------------------------------------------------------------------
    Private Sub configureTexture(ByVal sender As Object, ByVal e As EventArgs) Handles m_textureConfigCmd.Click
        If Not Me.m_texturer Is Nothing Then
            ' RebuildRedraw also sets both rebuild flags. Redraw only repaints. Any other result
            ' leaves the display unchanged.
            Select Case Me.m_texturer.configure(Me)
                Case TextureAligner.ConfigureResults.RebuildRedraw
                    Me.m_needsRebuild = True
                    Me.m_rebuildLegend = True
                    Me.triggerRedraw()
                Case TextureAligner.ConfigureResults.Redraw
                    Me.triggerRedraw()
            End Select
        End If
    End Sub

    ' Turn off any textures
    ' ---------------------------------------------------------------------------
    Private Sub unloadTexture(ByVal sender As Object, ByVal e As EventArgs) Handles m_textureClearCmd.Click
        ' Uses clearTexture's default, so the removal is followed by triggerRedraw.
        Me.clearTexture()
    End Sub

    ' Display a dialog so the user can use an aerial photo as a texture
    ' ---------------------------------------------------------------------------
    Private Sub loadTexture(ByVal sender As Object, ByVal e As EventArgs) Handles m_textureLoadCmd.Click
        Dim dlg As OpenFileDialog
        dlg = New OpenFileDialog
        With dlg
            .InitialDirectory = GetSetting(VB6.GetEXEName(), "Directories", section_image, CurDir)
            .CheckFileExists = True
            .Filter = TEXTURE_FILTER
            .ShowReadOnly = False
            .Title = "Load Image Overlay"
            .ValidateNames = True
            If .ShowDialog = DialogResult.OK Then
                SaveSetting(VB6.GetEXEName(), "Directories", section_image, IO.Path.GetDirectoryName(.FileName))
                Try
                    ' applyTexturer reports its own load errors in a message box.
                    Me.applyTexturer(.FileName)
                Catch
                    MsgBox("The selected file could not be loaded.", MsgBoxStyle.Exclamation)
                End Try
            End If
        End With
    End Sub

    ' Display a dialog so the user can select a template file to load
    ' ---------------------------------------------------------------------------
    Private Sub loadTemplate(ByVal sender As Object, ByVal e As EventArgs) Handles m_fileLoadTemplateCmd.Click
        Dim dlg As OpenFileDialog, filename As String
        dlg = New OpenFileDialog

        ' If the sender was a string, skip the user interface 
        ' and simply return the template.
        If TypeOf sender Is String Then
            filename = sender.ToString
        Else
            With dlg
                .InitialDirectory = GetSetting(VB6.GetEXEName(), "Directories", "Template", VB6.GetPath())
                .CheckFileExists = True
                .Filter = "Template Files|*.sw3dt"
                .ShowReadOnly = False
                .Title = "Apply Template"
                .ValidateNames = True

                ' If the user cancels, return
                If .ShowDialog() <> DialogResult.OK Then
                    ' An empty name marks a cancelled dialog, and nothing is loaded.
                    filename = ""
                Else
                    SaveSetting(VB6.GetEXEName(), "Directories", "Template", IO.Path.GetDirectoryName(.FileName))
                    filename = .FileName
                End If
            End With
        End If

        If filename <> "" Then
            ' Starts as Nothing so that, if the reader never opens, the Close in Finally throws
            ' and the empty Catch swallows it.
            Dim stream As System.IO.StreamReader = Nothing
            Try
                ' Open the template
                stream = New System.IO.StreamReader(filename)

                ' Load the template
                Dim persistence As Templates.INIPersistence, template As Templates.Template
                persistence = New Templates.INIPersistence(Me)
                template = persistence.readTemplate(stream)

                ' Apply the template
                Me.m_cancelAutoRedraw = True
                Me.applyTemplate(template)

                ' Tell the document the coloring scheme changed
                ' so it will notice whether or not to rebuild the scene.
                Me.m_cancelAutoRedraw = False
                ' Both flags are set so the single redraw after the template rebuilds the surface
                ' and the legend.
                Me.m_needsRebuild = True
                Me.m_rebuildLegend = True
                Me.triggerRedraw()
            Catch ex As Exception
                ' The flag is released on failure too, so later changes redraw again.
                Me.m_cancelAutoRedraw = False
                MsgBox("An error ocurred while attempting to read the template file.  The file may be corrupt.", _
                       MsgBoxStyle.Exclamation)
            Finally
                Try
                    stream.Close()
                Catch
                End Try
            End Try
        End If
    End Sub

End Class

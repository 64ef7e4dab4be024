Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.IO
Imports System.Reflection

''' <summary>
''' Boundary files, the display options (compass, legend, frame) and the image overlay, each driven
''' through MainWindow2's own controls and handlers as Main creates the window (behind the licence
''' check). Dialogs are answered from a timer; any other window that opens (a message box) is closed
''' and its caption kept, so a test fails instead of hanging.
''' </summary>
Public Class BoundaryDisplayOverlayTests

    <Fact>
    Public Sub ABoundaryFileIsDrawnIntoTheSurfaceTexturePickedAStyleCaptionedAndDeleted()
        Dim dir As String = tempDir()
        Dim bna As String = Path.Combine(dir, "roads.bna")
        ' An open line across the bottom and up the right of the 0..100 start-up grid, and a point
        ' (a single pair, which makes no line).
        File.WriteAllText(bna, """Road"",""A"",-3" & vbLf & "10,10" & vbLf & "90,10" & vbLf & "90,90" & vbLf & _
                               """Well"","""",1" & vbLf & "50,50" & vbLf)
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            Dim list As _3DTopography.BoundaryFileList = field(window, "m_boundaryList")
            Dim panel As Control = window.Controls.Find("m_boundaryFilesPanel", True)(0)
            panel.Show()
            Assert.Empty(addBoundaryFile(window, bna))
            Assert.Equal(1, list.numFiles)
            Assert.Contains(panel.Controls.OfType(Of TextBox)(), Function(t) t.Text = bna)

            Dim texture As Bitmap = redrawnTexture(window)
            Assert.Equal(Color.Black.ToArgb, texture.GetPixel(geoPixel(window, 50, 10).X, geoPixel(window, 50, 10).Y).ToArgb)
            Assert.Equal(Color.White.ToArgb, texture.GetPixel(geoPixel(window, 50, 50).X, geoPixel(window, 50, 50).Y).ToArgb)

            ' Double-clicking the style preview opens PickLineStyle; a red line is chosen.
            Dim preview As PictureBox = panel.Controls.OfType(Of PictureBox)().Single()
            Dim shown As List(Of String) = withDialog(Of LineStyles.PickLineStyle)( _
                Sub(dialog)
                    Dim red As New LineStyles.DashedLineStyle
                    red.color = Color.Red
                    dialog.currentStyle = red
                    dialog.AcceptButton.PerformClick()
                End Sub, _
                Sub() invoke(preview, "OnDoubleClick", EventArgs.Empty))
            Assert.Empty(shown)
            Assert.IsType(Of LineStyles.DashedLineStyle)(list(0).style)
            texture = redrawnTexture(window)
            Dim p As Point = geoPixel(window, 90, 50)
            Assert.Contains(Color.Red.ToArgb, Enumerable.Range(p.Y - 20, 40).Select(Function(y) texture.GetPixel(p.X, y).ToArgb))

            ' The caption typed in the legend's entry for the file.
            checkBox(window, "m_displayLegendOpt").Checked = True
            Dim entry As Control = window.Controls.Find("m_displayLegendConfigPanel", True)(0).Controls.OfType(Of _3DTopography.BoundaryFileEntryControl)().Single()
            Dim sample As Bitmap = CType(CType(entry.Controls.Find("m_pbStyle", True)(0), PictureBox).Image, Bitmap)
            Assert.Contains(Color.Red.ToArgb, Enumerable.Range(0, sample.Width).Select(Function(x) sample.GetPixel(x, sample.Height \ 2).ToArgb))
            entry.Controls.Find("m_txtCaption", True)(0).Text = "Main roads"
            Assert.Equal("Main roads", list(0).legendString)
            Assert.Equal("Main roads", list(0).overrideString)

            ' The X button deletes it: the row goes and the texture is drawn without the line.
            panel.Controls.OfType(Of Button)().Single(Function(b) b.Text = "X").PerformClick()
            Assert.Equal(0, list.numFiles)
            Assert.Empty(panel.Controls.OfType(Of TextBox)())
            texture = redrawnTexture(window)
            Assert.Equal(Color.White.ToArgb, texture.GetPixel(geoPixel(window, 50, 10).X, geoPixel(window, 50, 10).Y).ToArgb)
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheAddButtonRefusesAFileTwiceAndOneWithoutDataACancelledStyleStaysAndADeletionClosesTheGap()
        Dim dir As String = tempDir()
        Dim roads As String = Path.Combine(dir, "roads.bna"), rivers As String = Path.Combine(dir, "rivers.bna")
        Dim empty As String = Path.Combine(dir, "empty.bna")
        File.WriteAllText(roads, """Road"","""",2" & vbLf & "10,10" & vbLf & "90,10" & vbLf)
        File.WriteAllText(rivers, """River"","""",2" & vbLf & "10,90" & vbLf & "90,90" & vbLf)
        File.WriteAllText(empty, "")
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            Dim list As _3DTopography.BoundaryFileList = field(window, "m_boundaryList")
            Dim panel As Control = window.Controls.Find("m_boundaryFilesPanel", True)(0)
            panel.Show()
            Assert.Empty(addBoundaryFile(window, roads))
            Assert.Equal(New String() {"The file """ & roads & """ has already been added."}, addBoundaryFile(window, roads))
            Assert.Equal(New String() {"The file """ & empty & """ does not contain any data that can be added to the current image."}, addBoundaryFile(window, empty))
            Assert.Equal(1, list.numFiles)
            Assert.Single(panel.Controls.OfType(Of TextBox)())

            ' A colour changed in the style dialog and then cancelled leaves the line as it was.
            Dim preview As PictureBox = panel.Controls.OfType(Of PictureBox)().Single()
            Assert.Empty(withDialog(Of LineStyles.PickLineStyle)( _
                Sub(dialog)
                    CType(dialog.currentStyle, LineStyles.LineStyleBase).color = Color.Blue
                    dialog.CancelButton.PerformClick()
                End Sub, _
                Sub() invoke(preview, "OnDoubleClick", EventArgs.Empty)))
            Assert.Equal(Color.Black.ToArgb, CType(list(0).style, LineStyles.LineStyleBase).color.ToArgb)

            ' A second file stands below the first; deleting the first moves it up and leaves
            ' only its line in the texture.
            Assert.Empty(addBoundaryFile(window, rivers))
            Assert.Equal(24, list(1).top)
            panel.Controls.OfType(Of Button)().First(Function(b) b.Text = "X" And b.Top = 0).PerformClick()
            Assert.Equal(rivers, list(0).filename)
            Assert.Equal(0, list(0).top)
            Dim texture As Bitmap = redrawnTexture(window)
            Assert.Equal(Color.White.ToArgb, pixel(window, texture, 50, 10))
            Assert.Equal(Color.Black.ToArgb, pixel(window, texture, 50, 90))
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheImageEntryTakesItsCaptionAndVisibilityAndARenamedSectionIsKept()
        Dim photo As String = Path.Combine(tempDir(), "valley.bmp")
        Using image As New Bitmap(4, 4)
            image.Save(photo, Imaging.ImageFormat.Bmp)
        End Using
        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "3DD.INI")
        For Each key As String() In New String()() {New String() {"exists", "true"}, New String() {"left", "0"}, _
                                                    New String() {"right", "100"}, New String() {"top", "100"}, New String() {"bottom", "0"}}
            INIWriter.INI.saveKey(ini, photo, key(0), key(1))
        Next
        Dim overlayCell As Type = GetType(_3DTopography.MainWindow2).GetNestedType("ImageOverlayCell", BindingFlags.NonPublic)
        Using window As New _3DTopography.MainWindow2
            Try
                window.Show()
                Application.DoEvents()
                Assert.Empty(withDialog(Of _3DTopography.SimpleTextureAligner)(Sub(dialog) dialog.Close(), Sub() invoke(window, "applyTexturer", photo)))
                window.Controls.Find("m_displayPanel", True)(0).Show()
                checkBox(window, "m_displayLegendOpt").Checked = True
                combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopLeft
                Dim withName As Size = legendBox(redrawnTarget(window))

                ' The image's entry in the legend panel: a long caption widens the box, and
                ' unticking it drops its section.
                Dim config As Control = window.Controls.Find("m_displayLegendConfigPanel", True)(0)
                Dim entry As Control = config.Controls.OfType(Of _3DTopography.BasicLegendEntryControl)().Single()
                entry.Controls.Find("m_txtText", True)(0).Text = "An aerial photograph of the whole valley"
                Dim withCaption As Size = legendBox(redrawnTarget(window))
                Assert.True(withCaption.Width > withName.Width)
                CType(entry.Controls.Find("m_chkVisible", True)(0), CheckBox).Checked = False
                Assert.True(legendBox(redrawnTarget(window)).Height < withCaption.Height)

                ' A section's heading is renamed in its box; the separators of the saved names
                ' cannot enter.
                config.Controls.OfType(Of TextBox)().Single(Function(t) t.Text = "Grid Data").Text = "Grid=Info;x"
                Assert.Equal("Grid Data=Grid_Info_x", _3DTopography.Legend.sectionRemapTemplateString)
            Finally
                _3DTopography.Legend.sectionRemapTemplateString = "(Default)"
                overlayCell.GetProperty("staticCaption").SetValue(Nothing, "", Nothing)
                overlayCell.GetProperty("staticVisible").SetValue(Nothing, True, Nothing)
                window.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnImageOverlayIsCalibratedKeptIn3DDIniDrawnReconfiguredAndCleared()
        Dim photo As String = Path.Combine(tempDir(), "photo.bmp")
        Using red As New Bitmap(8, 8)
            Using g As Graphics = Graphics.FromImage(red)
                g.Clear(Color.Red)
            End Using
            red.Save(photo, Imaging.ImageFormat.Bmp)
        End Using
        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "3DD.INI")
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            window.Controls.Find("m_texturePanel", True)(0).Show()

            ' What Load... does with the file its dialog returns: 3DD.INI knows nothing of it yet,
            ' so the aligner asks for its corners.
            Dim shown As List(Of String) = withDialog(Of _3DTopography.SimpleTextureAligner)( _
                Sub(dialog) calibrate(dialog, 25, 75, 75, 25), Sub() invoke(window, "applyTexturer", photo))
            Assert.Empty(shown)
            Assert.Equal(photo, window.Controls.Find("m_textureFileLbl", True)(0).Text)
            Assert.Equal(New String() {"true", "25", "75", "75", "25"}, _
                         New String() {"exists", "left", "top", "right", "bottom"}.Select(Function(k) INIWriter.INI.readINIString(ini, photo, k, "")))
            Dim texture As Bitmap = redrawnTexture(window)
            Assert.Equal(Color.Red.ToArgb, pixel(window, texture, 50, 50))
            Assert.Equal(Color.White.ToArgb, pixel(window, texture, 10, 50))

            ' Configure... moves the left edge to 0; the new corner is kept in 3DD.INI.
            shown = withDialog(Of _3DTopography.SimpleTextureAligner)( _
                Sub(dialog) calibrate(dialog, 0, 75, 75, 25), _
                Sub() CType(window.Controls.Find("m_textureConfigCmd", True)(0), Button).PerformClick())
            Assert.Empty(shown)
            Assert.Equal("0", INIWriter.INI.readINIString(ini, photo, "left", ""))
            Assert.Equal(Color.Red.ToArgb, pixel(window, redrawnTexture(window), 10, 50))

            ' Clear takes the image off the surface.
            CType(window.Controls.Find("m_textureClearCmd", True)(0), Button).PerformClick()
            Assert.Equal("(None)", window.Controls.Find("m_textureFileLbl", True)(0).Text)
            Assert.False(window.Controls.Find("m_textureConfigCmd", True)(0).Enabled)
            Assert.Equal(Color.White.ToArgb, pixel(window, redrawnTexture(window), 50, 50))

            ' Loaded again, the image takes its corners from 3DD.INI and asks nothing.
            shown = withDialog(Of _3DTopography.SimpleTextureAligner)( _
                Sub(dialog) dialog.Close(), Sub() invoke(window, "applyTexturer", photo))
            Assert.Empty(shown)
            Assert.Equal(Color.Red.ToArgb, pixel(window, redrawnTexture(window), 10, 50))
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CompassLegendAndFrameFollowTheDisplayOptions()
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            window.Controls.Find("m_displayPanel", True)(0).Show()
            Dim renderer As _3DTopography.Renderer = field(window, "m_renderer")
            Dim target As Control = window.Controls.Find("m_renderTarget", True)(0)

            ' The compass, shown at Top-Right, is placed 50 in from that corner of the view.
            checkBox(window, "m_displayCompassOpt").Checked = True
            combo(window, "m_displayCompassPosOpt").SelectedIndex = _3DTopography.Compass.Positions.TopRight
            redrawnTarget(window)
            Assert.True(renderer.containsElement(field(window, "m_compass")))
            Assert.Equal(target.Width / 2.0F - 50, renderer.device.Transform.World.M41)
            Assert.Equal(target.Height / 2.0F - 50, renderer.device.Transform.World.M42)
            checkBox(window, "m_displayCompassOpt").Checked = False
            Assert.False(renderer.containsElement(field(window, "m_compass")))

            ' The legend, shown at Top-Left, is a box in that corner; ticking the grid's row count
            ' in its panel adds a row to it.
            checkBox(window, "m_displayLegendOpt").Checked = True
            combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopLeft
            Dim nameOnly As Size = legendBox(redrawnTarget(window))
            Assert.True(nameOnly.Height > 0)
            Dim config As Control = window.Controls.Find("m_displayLegendConfigPanel", True)(0)
            Dim numRows As Control = config.Controls.OfType(Of _3DTopography.ModifyVisibleLegendControl)().Single(Function(c) c.entry.caption.StartsWith("Num Rows"))
            CType(numRows.Controls.Find("m_chkVisible", True)(0), CheckBox).Checked = True
            Assert.True(legendBox(redrawnTarget(window)).Height > nameOnly.Height)

            ' At Top-Right the whole box, its right edge too, stands inside the view.
            combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopRight
            Dim view As Bitmap = redrawnTarget(window)
            Assert.Contains(Color.Black.ToArgb, Enumerable.Range(view.Width - 8, 8).Select(Function(x) view.GetPixel(x, 10).ToArgb))

            ' Hidden, the legend leaves the view empty.
            checkBox(window, "m_displayLegendOpt").Checked = False
            Assert.Equal(Size.Empty, legendBox(redrawnTarget(window)))

            ' The frame stands on the grid's corners, and goes with its check box.
            Dim frame As _3DTopography.BoxFrame = field(window, "m_frame")
            Dim points As _3DTopography.PointBuffer = field(window, "m_points")
            Dim corner As Object = frame.GetType().GetProperty("vertex", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frame, New Object() {8})
            Dim expected As _3DTopography.PointStream.Point3D = _3DTopography.GlobalDimensioner.scalePoint(points.point(0, 0))
            Assert.Equal(New Single() {expected.x, expected.y, expected.z}, New Single() {corner.x, corner.y, corner.z})
            Assert.True(frame.visible)
            checkBox(window, "m_displayFrameOpt").Checked = False
            Assert.False(frame.visible)
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CornersOutOfOrderAskAgainTheDialogTakesOnlyARegionAndAFileThatIsNoImageIsReported()
        Dim dir As String = tempDir()
        Dim photo As String = Path.Combine(dir, "photo.bmp"), notImage As String = Path.Combine(dir, "notes.bmp")
        Using image As New Bitmap(4, 4)
            image.Save(photo, Imaging.ImageFormat.Bmp)
        End Using
        File.WriteAllText(notImage, "not an image")
        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "3DD.INI")
        For Each key As String() In New String()() {New String() {"exists", "true"}, New String() {"left", "80"}, _
                                                    New String() {"right", "20"}, New String() {"top", "75"}, New String() {"bottom", "25"}}
            INIWriter.INI.saveKey(ini, photo, key(0), key(1))
        Next
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            Dim okEnabled As New List(Of Boolean)
            Dim shown As List(Of String) = withDialog(Of _3DTopography.SimpleTextureAligner)( _
                Sub(dialog)
                    Dim ok As Control = CType(dialog.AcceptButton, Control)
                    dialog.Controls.Find("m_txtLeftX", True)(0).Text = "20"
                    dialog.Controls.Find("m_txtRightX", True)(0).Text = "80"
                    dialog.Controls.Find("m_txtTopY", True)(0).Text = "25"
                    dialog.Controls.Find("m_txtBottomY", True)(0).Text = "75"
                    okEnabled.Add(ok.Enabled)
                    dialog.Controls.Find("m_txtTopY", True)(0).Text = "north"
                    okEnabled.Add(ok.Enabled)
                    calibrate(dialog, 20, 75, 80, 25)
                End Sub, Sub() invoke(window, "applyTexturer", photo))
            Assert.Empty(shown)
            Assert.Equal(New Boolean() {False, False}, okEnabled)
            Assert.Equal("20", INIWriter.INI.readINIString(ini, photo, "left", ""))

            shown = withDialog(Of _3DTopography.SimpleTextureAligner)(Sub(dialog) dialog.Close(), Sub() invoke(window, "applyTexturer", notImage))
            Assert.Equal(New String() {"An error prevented the texture from being loaded."}, shown)
            Assert.Equal("(None)", window.Controls.Find("m_textureFileLbl", True)(0).Text)
            window.Close()
        End Using
    End Sub

#Region " Helpers "

    Private Shared Function combo(ByVal window As Form, ByVal name As String) As ComboBox
        Return CType(window.Controls.Find(name, True)(0), ComboBox)
    End Function

    ''' <summary>Clicks Redraw and reads back the view, which the stand-in device keeps as a bitmap.</summary>
    Private Shared Function redrawnTarget(ByVal window As Form) As Bitmap
        CType(window.Controls.Find("m_cmdRedraw", True)(0), Button).PerformClick()
        Dim renderer As _3DTopography.Renderer = field(window, "m_renderer")
        Dim surface As Object = renderer.device.GetRenderTarget(0)
        Return CType(surface.GetType().GetProperty("bitmap", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(surface, Nothing), Bitmap)
    End Function

    ''' <summary>The size of the black-edged box whose corner is at (3, 3), the legend's place at Top-Left.</summary>
    Private Shared Function legendBox(ByVal view As Bitmap) As Size
        Dim black As Integer = Color.Black.ToArgb
        Dim w As Integer = 0, h As Integer = 0
        Do While 3 + w < view.Width AndAlso view.GetPixel(3 + w, 3).ToArgb = black
            w += 1
        Loop
        Do While 3 + h < view.Height AndAlso view.GetPixel(3, 3 + h).ToArgb = black
            h += 1
        Loop
        Return New Size(w, h)
    End Function

    Private Shared Sub calibrate(ByVal dialog As Form, ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single)
        dialog.Controls.Find("m_txtLeftX", True)(0).Text = left.ToString()
        dialog.Controls.Find("m_txtTopY", True)(0).Text = top.ToString()
        dialog.Controls.Find("m_txtRightX", True)(0).Text = right.ToString()
        dialog.Controls.Find("m_txtBottomY", True)(0).Text = bottom.ToString()
        dialog.AcceptButton.PerformClick()
    End Sub

    Private Shared Function pixel(ByVal window As Form, ByVal texture As Bitmap, ByVal x As Single, ByVal y As Single) As Integer
        Dim p As Point = geoPixel(window, x, y)
        Return texture.GetPixel(p.X, p.Y).ToArgb
    End Function

    Private Shared Function tempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "3dt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>A private field; a WithEvents one is a property over a field of the same name.</summary>
    Private Shared Function field(ByVal owner As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim f As FieldInfo = owner.GetType().GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(owner)
        Return owner.GetType().GetProperty(name, flags).GetValue(owner, Nothing)
    End Function

    Private Shared Function invoke(ByVal owner As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim types() As Type = args.Select(Function(a) a.GetType()).ToArray()
        Dim method As MethodInfo = owner.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, types, Nothing)
        Return method.Invoke(owner, args)
    End Function

    Private Shared Function checkBox(ByVal window As Form, ByVal name As String) As CheckBox
        Return CType(window.Controls.Find(name, True)(0), CheckBox)
    End Function

    ''' <summary>Clicks Redraw and reads back the surface texture, which the stand-in device keeps beside the program.</summary>
    Private Shared Function redrawnTexture(ByVal window As Form) As Bitmap
        CType(window.Controls.Find("m_cmdRedraw", True)(0), Button).PerformClick()
        Using saved As New Bitmap(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "texture.bmp"))
            Return New Bitmap(saved)
        End Using
    End Function

    Private Shared Function geoPixel(ByVal window As Form, ByVal x As Single, ByVal y As Single) As Point
        Dim points As _3DTopography.PointBuffer = field(window, "m_points")
        Return points.geoTexture.geo2pixel(New PointF(x, y))
    End Function

    ''' <summary>
    ''' Runs work, which opens a modal T; answer fills it in and closes it. Any other window that
    ''' opens meanwhile (a message box) is closed, and its text is returned.
    ''' </summary>
    Private Shared Function withDialog(Of T As Form)(ByVal answer As Action(Of T), ByVal work As Action) As List(Of String)
        Return answering(Function(f) TypeOf f Is T, Sub(f) answer(CType(f, T)), work)
    End Function

    ''' <summary>Clicks the Add Boundary File button and chooses file in its file dialog.</summary>
    Private Shared Function addBoundaryFile(ByVal window As Form, ByVal file As String) As List(Of String)
        Dim panel As Control = window.Controls.Find("m_boundaryFilesPanel", True)(0)
        Dim add As Button = panel.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Add Boundary File...")
        Return answering(Function(f) f.GetType().Name = "DialogForm", _
            Sub(dialog)
                dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Open").PerformClick()
            End Sub, AddressOf add.PerformClick)
    End Function

    Private Shared Function answering(ByVal isDialog As Func(Of Form, Boolean), ByVal answer As Action(Of Form), ByVal work As Action) As List(Of String)
        Dim others As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, _
            Sub()
                For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If Not open.Modal Or Not open.Visible Then Continue For
                    If isDialog(open) Then
                        answer(open)
                    Else
                        Dim text As FieldInfo = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        others.Add(If(text Is Nothing, open.Text, CStr(text.GetValue(open))))
                        open.Close()
                    End If
                Next
            End Sub
        timer.Start()
        Try
            work()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return others
    End Function

#End Region

End Class

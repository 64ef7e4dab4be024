Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.IO
Imports System.Reflection

''' <summary>
''' Boundary files, the display options (compass, legend, frame) and the image overlay, each driven
''' through MainWindow2's own controls as Main creates the window (behind the licence check).
''' Dialogs are answered from a timer; any other window that opens (a message box) is closed and
''' its text kept, so a test fails instead of hanging.
''' </summary>
Public Class BoundaryDisplayOverlayTests

    <Fact>
    Public Sub ABoundaryFileIsDrawnIntoTheSurfaceTexturePickedAStyleCaptionedAndDeleted()
        ' An open line across the bottom and up the right of the 0..100 start-up grid, and a point
        ' (a single pair, which makes no line).
        Dim bna As String = writeFile("roads.bna", """Road"",""A"",-3" & vbLf & "10,10" & vbLf & "90,10" & vbLf & "90,90" & vbLf & _
                                                   """Well"","""",1" & vbLf & "50,50" & vbLf)
        Using window As Form = newWindow()
            Dim list As _3DTopography.BoundaryFileList = field(window, "m_boundaryList")
            Dim panel As Control = find(window, "m_boundaryFilesPanel")
            Assert.Empty(addBoundaryFile(window, bna))
            Assert.Equal(1, list.numFiles)
            Assert.Contains(panel.Controls.OfType(Of TextBox)(), Function(t) t.Text = bna)
            Assert.Equal(Color.Black.ToArgb, pixel(window, redrawnTexture(window), 50, 10))
            Assert.Equal(Color.White.ToArgb, pixel(window, redrawnTexture(window), 50, 50))

            ' Double-clicking the style preview opens PickLineStyle; a red line is chosen.
            Assert.Empty(pickStyle(panel, _
                Sub(dialog)
                    Dim red As New LineStyles.DashedLineStyle
                    red.color = Color.Red
                    dialog.currentStyle = red
                    dialog.AcceptButton.PerformClick()
                End Sub))
            Assert.IsType(Of LineStyles.DashedLineStyle)(list(0).style)
            Dim texture As Bitmap = redrawnTexture(window)
            Dim p As Point = geoPixel(window, 90, 50)
            Assert.Contains(Color.Red.ToArgb, Enumerable.Range(p.Y - 20, 40).Select(Function(y) texture.GetPixel(p.X, y).ToArgb))

            ' The file's entry in the legend panel shows the new style and takes a caption.
            checkBox(window, "m_displayLegendOpt").Checked = True
            Dim entry As Control = find(window, "m_displayLegendConfigPanel").Controls.OfType(Of _3DTopography.BoundaryFileEntryControl)().Single()
            Dim sample As Bitmap = CType(CType(find(entry, "m_pbStyle"), PictureBox).Image, Bitmap)
            Assert.Contains(Color.Red.ToArgb, Enumerable.Range(0, sample.Width).Select(Function(x) sample.GetPixel(x, sample.Height \ 2).ToArgb))
            find(entry, "m_txtCaption").Text = "Main roads"
            Assert.Equal("Main roads", list(0).legendString)
            Assert.Equal("Main roads", list(0).overrideString)

            ' The X button deletes it: the row goes and the texture is drawn without the line.
            panel.Controls.OfType(Of Button)().Single(Function(b) b.Text = "X").PerformClick()
            Assert.Equal(0, list.numFiles)
            Assert.Empty(panel.Controls.OfType(Of TextBox)())
            Assert.Equal(Color.White.ToArgb, pixel(window, redrawnTexture(window), 50, 10))
        End Using
    End Sub

    <Fact>
    Public Sub ABoundaryLineKeepsNoFinishedEnumeratorAndSerializesWithOneOpen()
        Dim line As New _3DTopography.LineStream.Line(New PointF(10, 10), New PointF(90, 10))
        line.addPoint(New PointF(90, 90))
        For Each segment As Object In line
        Next
        Assert.Null(GetType(_3DTopography.LineStream.Line).GetField("changedEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(line))
        Dim open As IEnumerator = line.GetEnumerator()
        Dim copy As _3DTopography.LineStream.Line = CType(roundTrip(line), _3DTopography.LineStream.Line)
        Assert.Equal(line.points, copy.points)
    End Sub

    Private Shared Function roundTrip(ByVal value As Object) As Object
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter, stream As New MemoryStream
        formatter.Serialize(stream, value)
        stream.Position = 0
        Return formatter.Deserialize(stream)
    End Function

    <Fact>
    Public Sub TheAddButtonRefusesAFileTwiceAndOneWithoutDataACancelledStyleStaysAndADeletionClosesTheGap()
        Dim roads As String = writeFile("roads.bna", """Road"","""",-2" & vbLf & "10,10" & vbLf & "90,10" & vbLf)
        Dim rivers As String = writeFile("rivers.bna", """River"","""",-2" & vbLf & "10,90" & vbLf & "90,90" & vbLf)
        Dim empty As String = writeFile("empty.bna", "")
        Using window As Form = newWindow()
            Dim list As _3DTopography.BoundaryFileList = field(window, "m_boundaryList")
            Dim panel As Control = find(window, "m_boundaryFilesPanel")
            Assert.Empty(addBoundaryFile(window, roads))
            Assert.Equal(New String() {"The file """ & roads & """ has already been added."}, addBoundaryFile(window, roads))
            Assert.Equal(New String() {"The file """ & empty & """ does not contain any data that can be added to the current image."}, addBoundaryFile(window, empty))
            Assert.Equal(1, list.numFiles)
            Assert.Single(panel.Controls.OfType(Of TextBox)())

            ' A colour changed in the style dialog and then cancelled leaves the line as it was.
            Assert.Empty(pickStyle(panel, _
                Sub(dialog)
                    CType(dialog.currentStyle, LineStyles.LineStyleBase).color = Color.Blue
                    dialog.CancelButton.PerformClick()
                End Sub))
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
        End Using
    End Sub

    <Fact>
    Public Sub CompassLegendAndFrameFollowTheDisplayOptions()
        Using window As Form = newWindow()
            Dim renderer As _3DTopography.Renderer = field(window, "m_renderer")
            Dim target As Control = find(window, "m_renderTarget")

            ' The compass, shown at Top-Right, is placed 50 in from that corner of the view.
            checkBox(window, "m_displayCompassOpt").Checked = True
            combo(window, "m_displayCompassPosOpt").SelectedIndex = _3DTopography.Compass.Positions.TopRight
            redrawnView(window)
            Assert.True(renderer.containsElement(field(window, "m_compass")))
            Assert.Equal(target.Width / 2.0F - 50, renderer.device.Transform.World.M41)
            Assert.Equal(target.Height / 2.0F - 50, renderer.device.Transform.World.M42)
            checkBox(window, "m_displayCompassOpt").Checked = False
            Assert.False(renderer.containsElement(field(window, "m_compass")))

            ' The legend, shown at Top-Left, is a box in that corner; ticking the grid's row count
            ' in its panel adds a row to it.
            checkBox(window, "m_displayLegendOpt").Checked = True
            combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopLeft
            Dim nameOnly As Size = legendBox(redrawnView(window))
            Assert.True(nameOnly.Height > 0)
            Dim numRows As Control = find(window, "m_displayLegendConfigPanel").Controls.OfType(Of _3DTopography.ModifyVisibleLegendControl)() _
                                         .Single(Function(c) c.entry.caption.StartsWith("Num Rows"))
            checkBox(numRows, "m_chkVisible").Checked = True
            Assert.True(legendBox(redrawnView(window)).Height > nameOnly.Height)

            ' At Top-Right the whole box, its right edge too, stands inside the view.
            combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopRight
            Dim view As Bitmap = redrawnView(window)
            Assert.Contains(Color.Black.ToArgb, Enumerable.Range(view.Width - 8, 8).Select(Function(x) view.GetPixel(x, 10).ToArgb))

            ' Hidden, the legend leaves the view empty.
            checkBox(window, "m_displayLegendOpt").Checked = False
            Assert.Equal(Size.Empty, legendBox(redrawnView(window)))

            ' The frame stands on the grid's corners, and goes with its check box.
            Dim frame As _3DTopography.BoxFrame = field(window, "m_frame")
            Dim points As _3DTopography.PointBuffer = field(window, "m_points")
            Dim corner As Object = frame.GetType().GetProperty("vertex", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frame, New Object() {8})
            Dim expected As _3DTopography.PointStream.Point3D = _3DTopography.GlobalDimensioner.scalePoint(points.point(0, 0))
            Assert.Equal(New Single() {expected.x, expected.y, expected.z}, New Single() {corner.x, corner.y, corner.z})
            Assert.True(frame.visible)
            checkBox(window, "m_displayFrameOpt").Checked = False
            Assert.False(frame.visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheImageEntryTakesItsCaptionAndVisibilityAndARenamedSectionIsKept()
        Dim photo As String = writeImage("valley.bmp", Color.Red)
        saveCorners(photo, "0", "100", "100", "0")
        Dim overlayCell As Type = GetType(_3DTopography.MainWindow2).GetNestedType("ImageOverlayCell", BindingFlags.NonPublic)
        Using window As Form = newWindow()
            Try
                Assert.Empty(loadImage(window, photo))
                checkBox(window, "m_displayLegendOpt").Checked = True
                combo(window, "m_displayLegendPosOpt").SelectedIndex = _3DTopography.Legend.Positions.TopLeft
                Dim withName As Size = legendBox(redrawnView(window))

                ' The image's entry in the legend panel: a long caption widens the box, and
                ' unticking it drops its section.
                Dim config As Control = find(window, "m_displayLegendConfigPanel")
                Dim entry As Control = config.Controls.OfType(Of _3DTopography.BasicLegendEntryControl)().Single()
                find(entry, "m_txtText").Text = "An aerial photograph of the whole valley"
                Dim withCaption As Size = legendBox(redrawnView(window))
                Assert.True(withCaption.Width > withName.Width)
                checkBox(entry, "m_chkVisible").Checked = False
                Assert.True(legendBox(redrawnView(window)).Height < withCaption.Height)

                ' A section's heading is renamed in its box; the separators of the saved names
                ' cannot enter.
                config.Controls.OfType(Of TextBox)().Single(Function(t) t.Text = "Grid Data").Text = "Grid=Info;x"
                Assert.Equal("Grid Data=Grid_Info_x", _3DTopography.Legend.sectionRemapTemplateString)
            Finally
                _3DTopography.Legend.sectionRemapTemplateString = "(Default)"
                overlayCell.GetProperty("staticCaption").SetValue(Nothing, "", Nothing)
                overlayCell.GetProperty("staticVisible").SetValue(Nothing, True, Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnImageOverlayIsCalibratedKeptIn3DDIniDrawnReconfiguredAndCleared()
        Dim photo As String = writeImage("photo.bmp", Color.Red)
        Using window As Form = newWindow()
            ' 3DD.INI knows nothing of the image yet, so the aligner asks for its corners.
            Assert.Empty(loadImage(window, photo, Sub(dialog) calibrate(dialog, 25, 75, 75, 25)))
            Assert.Equal(photo, find(window, "m_textureFileLbl").Text)
            Assert.Equal(New String() {"true", "25", "75", "75", "25"}, _
                         New String() {"exists", "left", "top", "right", "bottom"}.Select(Function(k) INIWriter.INI.readINIString(iniPath, photo, k, "")))
            Dim texture As Bitmap = redrawnTexture(window)
            Assert.Equal(Color.Red.ToArgb, pixel(window, texture, 50, 50))
            Assert.Equal(Color.White.ToArgb, pixel(window, texture, 10, 50))

            ' Configure... moves the left edge to 0; the new corner is kept in 3DD.INI.
            Assert.Empty(withDialog(Of _3DTopography.SimpleTextureAligner)(Sub(dialog) calibrate(dialog, 0, 75, 75, 25), _
                                                                            AddressOf CType(find(window, "m_textureConfigCmd"), Button).PerformClick))
            Assert.Equal("0", INIWriter.INI.readINIString(iniPath, photo, "left", ""))
            Assert.Equal(Color.Red.ToArgb, pixel(window, redrawnTexture(window), 10, 50))

            ' Clear takes the image off the surface.
            CType(find(window, "m_textureClearCmd"), Button).PerformClick()
            Assert.Equal("(None)", find(window, "m_textureFileLbl").Text)
            Assert.False(find(window, "m_textureConfigCmd").Enabled)
            Assert.Equal(Color.White.ToArgb, pixel(window, redrawnTexture(window), 50, 50))

            ' Loaded again, the image takes its corners from 3DD.INI and asks nothing.
            Assert.Empty(loadImage(window, photo))
            Assert.Equal(Color.Red.ToArgb, pixel(window, redrawnTexture(window), 10, 50))
        End Using
    End Sub

    <Fact>
    Public Sub CornersOutOfOrderAskAgainTheDialogTakesOnlyARegionAndAFileThatIsNoImageIsReported()
        Dim photo As String = writeImage("photo.bmp", Color.Red)
        Dim notImage As String = writeFile("notes.bmp", "not an image")
        saveCorners(photo, "80", "75", "20", "25")
        Using window As Form = newWindow()
            Dim okEnabled As New List(Of Boolean)
            Assert.Empty(loadImage(window, photo, _
                Sub(dialog)
                    Dim ok As Control = CType(dialog.AcceptButton, Control)
                    setCorners(dialog, "20", "25", "80", "75")
                    okEnabled.Add(ok.Enabled)
                    setCorners(dialog, "20", "north", "80", "25")
                    okEnabled.Add(ok.Enabled)
                    calibrate(dialog, 20, 75, 80, 25)
                End Sub))
            Assert.Equal(New Boolean() {False, False}, okEnabled)
            Assert.Equal("20", INIWriter.INI.readINIString(iniPath, photo, "left", ""))

            Assert.Equal(New String() {"An error prevented the texture from being loaded."}, loadImage(window, notImage))
            Assert.Equal("(None)", find(window, "m_textureFileLbl").Text)
        End Using
    End Sub

#Region " Helpers "

    ''' <summary>The window as Main opens it, with every settings panel open.</summary>
    Private Shared Function newWindow() As Form
        Dim window As New _3DTopography.MainWindow2
        window.Show()
        Application.DoEvents()
        For Each panel As String In New String() {"m_boundaryFilesPanel", "m_displayPanel", "m_texturePanel"}
            find(window, panel).Show()
        Next
        Return window
    End Function

    Private Shared Function find(ByVal parent As Control, ByVal name As String) As Control
        Return parent.Controls.Find(name, True)(0)
    End Function

    Private Shared Function checkBox(ByVal parent As Control, ByVal name As String) As CheckBox
        Return CType(find(parent, name), CheckBox)
    End Function

    Private Shared Function combo(ByVal parent As Control, ByVal name As String) As ComboBox
        Return CType(find(parent, name), ComboBox)
    End Function

    ''' <summary>A private field; a WithEvents one is a property over a field of the same name.</summary>
    Private Shared Function field(ByVal owner As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim f As FieldInfo = owner.GetType().GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(owner)
        Return owner.GetType().GetProperty(name, flags).GetValue(owner, Nothing)
    End Function

    Private Shared Function writeFile(ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "3dt-" & Guid.NewGuid().ToString("N"), name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Private Shared Function writeImage(ByVal name As String, ByVal colour As Color) As String
        Dim file As String = writeFile(name, "")
        Using image As New Bitmap(8, 8)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(colour)
            End Using
            image.Save(file, Imaging.ImageFormat.Bmp)
        End Using
        Return file
    End Function

    Private Shared ReadOnly iniPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "3DD.INI")

    ''' <summary>The corners of an image as the program keeps them in 3DD.INI beside it.</summary>
    Private Shared Sub saveCorners(ByVal image As String, ByVal left As String, ByVal top As String, ByVal right As String, ByVal bottom As String)
        INIWriter.INI.saveKey(iniPath, image, "exists", "true")
        INIWriter.INI.saveKey(iniPath, image, "left", left)
        INIWriter.INI.saveKey(iniPath, image, "top", top)
        INIWriter.INI.saveKey(iniPath, image, "right", right)
        INIWriter.INI.saveKey(iniPath, image, "bottom", bottom)
    End Sub

    Private Shared Sub setCorners(ByVal dialog As Form, ByVal left As String, ByVal top As String, ByVal right As String, ByVal bottom As String)
        find(dialog, "m_txtLeftX").Text = left
        find(dialog, "m_txtTopY").Text = top
        find(dialog, "m_txtRightX").Text = right
        find(dialog, "m_txtBottomY").Text = bottom
    End Sub

    Private Shared Sub calibrate(ByVal dialog As Form, ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single)
        setCorners(dialog, left.ToString(), top.ToString(), right.ToString(), bottom.ToString())
        dialog.AcceptButton.PerformClick()
    End Sub

    ''' <summary>Clicks Redraw and reads back the view, which the stand-in device keeps as a bitmap.</summary>
    Private Shared Function redrawnView(ByVal window As Form) As Bitmap
        CType(find(window, "m_cmdRedraw"), Button).PerformClick()
        Dim surface As Object = CType(field(window, "m_renderer"), _3DTopography.Renderer).device.GetRenderTarget(0)
        Return CType(surface.GetType().GetProperty("bitmap", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(surface, Nothing), Bitmap)
    End Function

    ''' <summary>Clicks Redraw and reads back the surface texture, which the program writes beside itself.</summary>
    Private Shared Function redrawnTexture(ByVal window As Form) As Bitmap
        CType(find(window, "m_cmdRedraw"), Button).PerformClick()
        Using saved As New Bitmap(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "texture.bmp"))
            Return New Bitmap(saved)
        End Using
    End Function

    Private Shared Function geoPixel(ByVal window As Form, ByVal x As Single, ByVal y As Single) As Point
        Return CType(field(window, "m_points"), _3DTopography.PointBuffer).geoTexture.geo2pixel(New PointF(x, y))
    End Function

    Private Shared Function pixel(ByVal window As Form, ByVal texture As Bitmap, ByVal x As Single, ByVal y As Single) As Integer
        Dim p As Point = geoPixel(window, x, y)
        Return texture.GetPixel(p.X, p.Y).ToArgb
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

    ''' <summary>Clicks the Add Boundary File button and chooses file in its file dialog.</summary>
    Private Shared Function addBoundaryFile(ByVal window As Form, ByVal file As String) As List(Of String)
        Dim add As Button = find(window, "m_boundaryFilesPanel").Controls.OfType(Of Button)().Single(Function(b) b.Text = "Add Boundary File...")
        Return answering(Function(dialog) chooseFile(dialog, file), AddressOf add.PerformClick)
    End Function

    ''' <summary>Double-clicks the first file's style preview and answers PickLineStyle.</summary>
    Private Shared Function pickStyle(ByVal panel As Control, ByVal answer As Action(Of LineStyles.PickLineStyle)) As List(Of String)
        Dim preview As PictureBox = panel.Controls.OfType(Of PictureBox)().First()
        Dim onDoubleClick As MethodInfo = GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return withDialog(answer, Sub() onDoubleClick.Invoke(preview, New Object() {EventArgs.Empty}))
    End Function

    ''' <summary>Clicks Load... and chooses file; aligner answers the aligner if it asks, else it is closed.</summary>
    Private Shared Function loadImage(ByVal window As Form, ByVal file As String, Optional ByVal aligner As Action(Of Form) = Nothing) As List(Of String)
        Return answering( _
            Function(dialog)
                If Not TypeOf dialog Is _3DTopography.SimpleTextureAligner Then Return chooseFile(dialog, file)
                If aligner Is Nothing Then dialog.Close() Else aligner(dialog)
                Return True
            End Function, AddressOf CType(find(window, "m_textureLoadCmd"), Button).PerformClick)
    End Function

    ''' <summary>Types file into Mono's file dialog and clicks Open; False for any other window.</summary>
    Private Shared Function chooseFile(ByVal dialog As Form, ByVal file As String) As Boolean
        If dialog.GetType().Name <> "DialogForm" Then Return False
        ' Mono's dialog makes image thumbnails on a thread that waits for this one; clicking Open in the
        ' tick that first sees the dialog was seen to deadlock with it, so the answer comes a tick later.
        If dialog.Tag Is Nothing Then dialog.Tag = True : Return True
        dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Open").PerformClick()
        Return True
    End Function

    Private Shared Function withDialog(Of T As Form)(ByVal answer As Action(Of T), ByVal work As Action) As List(Of String)
        Return answering(Function(dialog)
                             If Not TypeOf dialog Is T Then Return False
                             answer(CType(dialog, T))
                             Return True
                         End Function, work)
    End Function

    ''' <summary>
    ''' Runs work, which opens modal windows; answer handles those it knows (and returns True).
    ''' Any other (a message box) is closed, and its text is returned.
    ''' </summary>
    Private Shared Function answering(ByVal answer As Func(Of Form, Boolean), ByVal work As Action) As List(Of String)
        Dim others As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, _
            Sub()
                For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If open.Modal And open.Visible AndAlso Not answer(open) Then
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

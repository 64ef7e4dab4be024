Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Jobs 1-3 of MainWindow2 (grid file, colouring, view and lighting), driven through the window's
''' own buttons and options; the file and colour dialogs they open are answered from a timer.
''' </summary>
Public Class GridColourViewTests

    ' A 3 x 3 Surfer grid over x 0..200, y 1000..1200, rows from the lowest y, heights 0 to 80.
    Private Shared ReadOnly Hills As String = "DSAA" & vbCrLf & "3 3" & vbCrLf & "0 200" & vbCrLf & "1000 1200" & vbCrLf & _
        "0 80" & vbCrLf & "0 10 20" & vbCrLf & "30 40" & vbCrLf & "50 60 70" & vbCrLf & "80"

#Region "Job 1: grid file"

    <Fact>
    Public Sub GridFileLoadsFromItsButtonWithItsSizeAndHeights()
        Using w As New Window
            Dim grid As String = WriteFile("hills.grd", Hills)
            w.LoadGrid(grid)
            Assert.Equal(grid & " (0.00 to 80.00)", w!m_pointFileNameLbl.Text)
            ' The nodes run from the first x (y) to the last, the first row at the lowest y.
            Dim points As _3DTopography.PointBuffer = w!m_points
            Assert.Equal(New Single() {0, 100, 200, 1000, 1100, 1200}, _
                         New Single() {points.colX(0), points.colX(1), points.colX(2), points.rowY(0), points.rowY(1), points.rowY(2)})
            Assert.Equal(10.0F, points.point(0, 1).z)
            Assert.Equal(70.0F, points.point(2, 1).z)
            ' The size and range reach the display: the legend's grid cells and the scaling of the surface.
            Assert.Equal(New String() {"Num Rows: 3", "Num Columns: 3", "X Maximum: 200.000", "Z Maximum: 80.000"}, _
                         w.GridCaptions(1, 2, 4, 8))
            Dim corner As _3DTopography.PointStream.Point3D = _3DTopography.GlobalDimensioner.scalePoint(200, 1200, 80)
            Assert.Equal(New Single() {0.5, 0.5, 1}, New Single() {corner.x, corner.y, corner.z})
            Assert.Empty(w.said)
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatIsNotASurferAsciiGridIsRefused()
        Assert.Throws(Of ArgumentException)(Function() New _3DTopography.GRDPointStream(WriteFile("binary.grd", "DSBB" & vbCrLf & "3 3")))
    End Sub

    <Fact>
    Public Sub AGridThatEndsEarlyIsReportedAndNotLoaded()
        Using w As New Window
            w.LoadGrid(WriteFile("short.grd", Hills.Substring(0, Hills.IndexOf("50"))))
            Assert.Equal(New String() {"An error prevented the point data from being loaded."}, w.said.ToArray)
            Assert.StartsWith("(Random) (", w!m_pointFileNameLbl.Text)
        End Using
    End Sub

#End Region

#Region "Job 2: colouring"

    <Fact>
    Public Sub EachColouringSchemeColoursTheSurface()
        Using w As New Window
            w.LoadGrid(WriteFile("hills.grd", Hills))

            ' Single colour, from the colour picker.
            w!m_colorSchemeOpt.SelectedIndex = 0
            Dim solid As Color = w.PickColour(w!m_colorSchemeColorPic, 37)
            w.Redraw()
            Assert.Equal(solid.ToArgb, w.NodeColour(1, 1))

            ' Elevation rows 20 (red, the first row) and 60 (picked); the gradient blends between them.
            w!m_colorSchemeOpt.SelectedIndex = 1
            Click(w!m_colorSchemeAddColorCmd)
            Dim rows As _3DTopography.ColorList = w!m_colorList
            w.ColourRowText(1).Text = "60"
            w.ColourRowText(0).Text = "20"
            Dim high As Color = w.PickColour(w.ColourRowPicture(1), 39)
            Assert.Equal(New Single() {20, 60}, New Single() {rows.value(0), rows.value(1)})
            w.Redraw()
            Dim red As Integer = Color.Red.ToArgb
            Dim half As Color = Color.FromArgb(w.NodeColour(1, 1)) ' height 40, half way
            Assert.Equal(New Integer() {red, high.ToArgb}, New Integer() {w.NodeColour(0, 0), w.NodeColour(2, 2)})
            Assert.InRange(half.R, (CInt(high.R) + Color.Red.R) \ 2 - 1, (CInt(high.R) + Color.Red.R) \ 2 + 1)
            Assert.InRange(half.G, (CInt(high.G) + Color.Red.G) \ 2 - 1, (CInt(high.G) + Color.Red.G) \ 2 + 1)
            Assert.InRange(half.B, (CInt(high.B) + Color.Red.B) \ 2 - 1, (CInt(high.B) + Color.Red.B) \ 2 + 1)

            ' Ranges: a node takes the colour of the highest row below its height.
            w!m_colorSchemeOpt.SelectedIndex = 2
            w.Redraw()
            Assert.Equal(New Integer() {red, high.ToArgb}, New Integer() {w.NodeColour(1, 1), w.NodeColour(2, 1)})

            ' Data file gradient: the heights of a second grid colour the surface (here reversed).
            w!m_colorSchemeOpt.SelectedIndex = 3
            Assert.StartsWith("(Random Set) (", w!m_colorSchemeDataFileLbl.Text)
            Dim data As String = WriteFile("rain.grd", "DSAA 3 3 0 200 1000 1200 0 80 80 70 60 50 40 30 20 10 0")
            w.Answer(Sub(dialog) ChooseFile(dialog, data))
            Click(w!m_colorSchemeDataFileLoadCmd)
            Assert.Equal(data & " (0.000 to 80.000)", w!m_colorSchemeDataFileLbl.Text)
            w.Redraw()
            Assert.Equal(New Integer() {high.ToArgb, red}, New Integer() {w.NodeColour(0, 0), w.NodeColour(2, 2)})

            ' Data file ranges keep the same data grid.
            w!m_colorSchemeOpt.SelectedIndex = 4
            w.Redraw()
            Assert.Equal(data & " (0.000 to 80.000)", w!m_colorSchemeDataFileLbl.Text)
            Assert.Equal(New Integer() {high.ToArgb, red}, New Integer() {w.NodeColour(0, 1), w.NodeColour(1, 1)})
            Assert.Empty(w.said)
        End Using
    End Sub

    <Fact>
    Public Sub DataGridsWithEmptySquaresSwitchSchemesAndLeaveTheSurfaceOutsideThemWhite()
        Using w As New Window
            w.LoadGrid(WriteFile("hills.grd", Hills))
            w!m_colorSchemeOpt.SelectedIndex = 3
            ' Two rows over half the surface: the data points fill the first and last rows of its squares only.
            Dim data As String = WriteFile("strip.grd", "DSAA 8 2 0 100 1000 1200 0 80 " & _
                                           "80 80 80 80 80 80 80 80 0 0 0 0 0 0 0 0")
            w.Answer(Sub(dialog) ChooseFile(dialog, data))
            Click(w!m_colorSchemeDataFileLoadCmd)
            w!m_colorSchemeOpt.SelectedIndex = 4
            w!m_colorSchemeOpt.SelectedIndex = 3
            w.Redraw()
            Assert.Empty(w.said)
            Assert.Equal(data & " (0.000 to 80.000)", w!m_colorSchemeDataFileLbl.Text)
            Assert.Equal(New Integer() {Color.Red.ToArgb, Color.White.ToArgb}, New Integer() {w.NodeColour(0, 0), w.NodeColour(0, 2)})
        End Using
    End Sub

    <Fact>
    Public Sub TheLegendNamesTheColouringDataFileJustLoaded()
        Using w As New Window
            w.LoadGrid(WriteFile("hills.grd", Hills))
            w!m_displayLegendOpt.Checked = True
            w!m_colorSchemeOpt.SelectedIndex = 3
            Dim data As String = WriteFile("rain.grd", "DSAA 3 3 0 200 1000 1200 0 80 80 70 60 50 40 30 20 10 0")
            w.Answer(Sub(dialog) ChooseFile(dialog, data))
            Click(w!m_colorSchemeDataFileLoadCmd)
            ' The legend's entries stand in its configuration panel.
            Dim entries As IEnumerable(Of _3DTopography.BasicLegendEntryControl) = _
                CType(w!m_displayLegendConfigPanel, Control).Controls.OfType(Of _3DTopography.BasicLegendEntryControl)()
            Assert.Equal("rain", entries.Single(Function(c) c.entry.sectionName = "Coloring Data").entry.caption)
        End Using
    End Sub

    <Fact>
    Public Sub ColourRowsSortByValueKeepTheLastValidValueAndNeverAllGo()
        Using w As New Window
            Dim rows As _3DTopography.ColorList = w!m_colorList
            Click(w!m_colorSchemeAddColorCmd)
            w.ColourRowText(1).Text = "50"
            w.ColourRowText(0).Text = "-5"
            Assert.Equal(New Single() {-5, 50}, New Single() {rows.value(0), rows.value(1)})
            Dim typing As TextBox = w.ColourRowText(1)
            typing.Text = "5O"
            Assert.Equal(Color.Red, typing.BackColor)
            Assert.Equal(50.0F, rows.value(1))
            ' Delete the top row; the one left cannot be deleted.
            Click(w.ColourRowDelete(1))
            Assert.Equal(1, rows.numColors)
            Assert.False(w.ColourRowDelete(0).Enabled)
        End Using
    End Sub

#End Region

#Region "Job 3: view and lighting"

    <Fact>
    Public Sub ViewLightingAndDrawModeReachTheDevice()
        Using w As New Window
            w.Redraw()
            Dim device As Microsoft.DirectX.Direct3D.Device = w!m_renderer.device
            w!m_viewPitch.value = 0.0F
            w!m_viewRoll.value = 0.0F
            w!m_viewXShift.value = 30.0F
            w!m_viewYShift.value = -20.0F
            w!m_viewWidth.value = 150.0F ' the aspect lock takes the depth along
            w!m_viewLockAspectOpt.Checked = False
            w!m_viewHeight.value = 40.0F
            w!m_viewWidth.value = 120.0F
            With device.Transform.World
                Assert.Equal(New Single() {120, 150, 40, 30, -20}, New Single() {.M11, .M22, .M33, .M41, .M42})
            End With
            w!m_viewRoll.value = 90.0F ' the width's axis turns to y
            Assert.Equal(120.0, Math.Round(device.Transform.World.M12, 3))

            For Each mode As String() In {New String() {"m_displayNormalOpt", "Normal"}, New String() {"m_displayPointsOpt", "Verticies"}, _
                                          New String() {"m_displayWireframeOpt", "Wireframe"}}
                CType(w(mode(0)), RadioButton).Checked = True
                Assert.Equal(mode(1), w!m_renderer.drawMode.ToString)
            Next

            w!m_lightOption.Checked = True
            Dim colour As Color = w.PickColour(w!m_lightColor, 55)
            Dim ambient As Color = w.PickColour(w!m_lightAmbient, 35)
            Dim r As Single = CSng(Math.Round(Math.Sqrt(0.5), 4))
            Dim directions As New Dictionary(Of String, Single()) From { _
                {"m_lightIn", New Single() {0, 0, -1}}, {"m_lightN", New Single() {0, -1, 0}}, {"m_lightE", New Single() {-1, 0, 0}}, _
                {"m_lightW", New Single() {1, 0, 0}}, {"m_lightNE", New Single() {-r, -r, 0}}, {"m_lightNW", New Single() {r, -r, 0}}}
            For Each pair As KeyValuePair(Of String, Single()) In directions
                CType(w(pair.Key), RadioButton).Checked = True
                With device.Lights(0)
                    Assert.True(device.RenderState.NormalizeNormals And .Enabled, pair.Key)
                    Assert.Equal(pair.Value, New Single() {.Direction.X, .Direction.Y, .Direction.Z}.Select(Function(v) CSng(Math.Round(v, 4))))
                    Assert.Equal(New Integer() {colour.ToArgb, ambient.ToArgb}, New Integer() {.Diffuse.ToArgb, .Ambient.ToArgb})
                End With
            Next
            ' (The frame, drawn after the surface, turns Direct3D's lighting off again; only the
            ' surface's lights renormalise the normals.)
            w!m_lightOption.Checked = False
            Assert.False(device.RenderState.NormalizeNormals)
            Assert.Empty(w.said)
        End Using
    End Sub

    <Fact>
    Public Sub PitchOutsideMinusNinetyToZeroWarnsOfTheUnderside()
        Using w As New Window
            Dim pitch As _3DTopography.NumericalScroll = w!m_viewPitch
            Dim errors As ErrorProvider = w!m_errProvider
            For Each value As Single In New Single() {10, -100, 0, -90}
                pitch.value = value
                Dim under As Boolean = value > 0 Or value < -90
                Assert.Equal(If(under, Color.Yellow, SystemColors.Window), pitch.textBoxColor)
                Assert.Equal(under, errors.GetError(w!m_viewPitchLbl).Contains("underside"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub RedrawIsManualQuickOrAlways()
        Using w As New Window
            Dim device As Microsoft.DirectX.Direct3D.Device = w!m_renderer.device
            Dim button As Button = w!m_cmdRedraw
            w.Redraw()
            ' Manually: a change only marks the button.
            w!m_redrawManualOpt.Checked = True
            w!m_viewXShift.value = 7.0F
            Assert.Equal(Color.Yellow, button.BackColor)
            Assert.NotEqual(7.0F, device.Transform.World.M41)
            Click(button)
            Assert.Equal(7.0F, device.Transform.World.M41)
            Assert.Equal(SystemColors.Control, button.BackColor)
            ' Quick drawing only: a view change draws, a change that rebuilds the surface waits.
            w!m_redrawAutoOpt.Checked = True
            w!m_viewXShift.value = 8.0F
            Assert.Equal(8.0F, device.Transform.World.M41)
            w!m_colorSchemeOpt.SelectedIndex = 1
            Assert.Equal(Color.Yellow, button.BackColor)
            ' Always: that change draws at once.
            w.Redraw()
            w!m_redrawAlwaysOpt.Checked = True
            w!m_colorSchemeOpt.SelectedIndex = 2
            Assert.Equal(SystemColors.Control, button.BackColor)
        End Using
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' MainWindow2 as Main creates it (behind the licence check), shown. w!name reads its private
    ''' fields. Modal forms it opens take the queued answers in turn; any other (a message box) is
    ''' closed and its text kept in said.
    ''' </summary>
    Private Class Window
        Implements IDisposable
        Public ReadOnly form As New _3DTopography.MainWindow2
        Public ReadOnly said As New List(Of String)
        Private ReadOnly m_answers As New Queue(Of Action(Of Form))
        Private ReadOnly m_seen As New Dictionary(Of Form, Integer)
        Private WithEvents m_timer As New Timer With {.Interval = 50}

        Public Sub New()
            form.Show()
            Application.DoEvents()
            m_timer.Start()
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                ' A WithEvents field stands as a property of its name.
                Dim p As PropertyInfo = form.GetType.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance)
                If p IsNot Nothing Then Return p.GetValue(form, Nothing)
                Return form.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
            End Get
        End Property

        Public Sub Answer(ByVal action As Action(Of Form))
            m_answers.Enqueue(action)
        End Sub

        Private Sub answerNext(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            For Each f As Form In New ArrayList(Application.OpenForms)
                If f IsNot form And f.Visible And Not f.InvokeRequired Then
                    If m_seen.ContainsKey(f) Then
                        ' An answer that did not close its form: close it rather than hang.
                        m_seen(f) += 1
                        If m_seen(f) = 40 Then said.Add("unanswered: " & f.Text) : f.Close()
                    ElseIf m_answers.Count > 0 Then
                        m_seen(f) = 0
                        m_answers.Dequeue()(f)
                    Else
                        m_seen(f) = 0
                        Dim text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        said.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                        f.Close()
                    End If
                End If
            Next
        End Sub

        ''' <summary>The grid file button, its file dialog answered with the file.</summary>
        Public Sub LoadGrid(ByVal file As String)
            Answer(Sub(dialog) ChooseFile(dialog, file))
            Click(Me!m_pointFileLoadCmd)
        End Sub

        ''' <summary>Double-clicks the colour box; the picker takes its swatch number n (16 on are the
        ''' base colours), whose colour is returned.</summary>
        Public Function PickColour(ByVal box As PictureBox, ByVal n As Integer) As Color
            Dim picked As Color
            Answer(Sub(dialog)
                       Dim swatch As Control = dialog.Controls.Cast(Of Control).First(Function(c) c.GetType.Name = "BaseColorControl").Controls(n)
                       picked = CType(swatch.GetType.GetField("internalcolor", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(swatch), Color)
                       Click(swatch)
                       Click(dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "OK"))
                   End Sub)
            Invoke(box, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal(picked, box.BackColor)
            Return picked
        End Function

        Public Sub Redraw()
            Click(Me!m_cmdRedraw)
        End Sub

        ''' <summary>The colour of the built surface at grid node (row, col): a corner of the cell it
        ''' starts, or of the one before it on the last row or column (six vertices a cell).</summary>
        Public Function NodeColour(ByVal row As Integer, ByVal col As Integer) As Integer
            Dim points As _3DTopography.PointBuffer = Me!m_points
            Dim cellRow As Integer = Math.Min(row, points.numRows - 2), cellCol As Integer = Math.Min(col, points.numColumns - 2)
            Dim index As Integer = 6 * (cellRow * (points.numColumns - 1) + cellCol) + New Integer() {0, 1, 2, 4}(col - cellCol + 2 * (row - cellRow))
            Const flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
            Dim size As Integer = CInt(GetType(_3DTopography.SegmentedVertexBuffer).GetField("m_segmentSize", flags).GetValue(points))
            Dim segment As Object = CType(GetType(_3DTopography.SegmentedVertexBuffer).GetField("m_buffers", flags).GetValue(points), ArrayList)(index \ size)
            Dim vertex As Object = CType(segment.GetType.GetField("m_data", flags).GetValue(segment), Object())(index Mod size)
            Return CInt(vertex.GetType.GetField("color").GetValue(vertex))
        End Function

        ''' <summary>Grid cells of the legend, as "title: value", by their place (0 name ... 8 z maximum).</summary>
        Public Function GridCaptions(ByVal ParamArray places() As Integer) As String()
            form.resetCellStream()
            Dim cells As New List(Of String)
            Dim cell As _3DTopography.LegendEntry = form.getNext
            While cell IsNot Nothing AndAlso cell.sectionName = "Grid Data"
                cells.Add(CType(cell, _3DTopography.ModifyVisibleLegendEntry).caption)
                cell = form.getNext
            End While
            Return places.Select(Function(p) cells(p)).ToArray
        End Function

        ' The rows of the colour list stand in its panel top down (largest value first) as text box,
        ' colour box, delete button; n counts from the smallest value, as ColorList.value does.
        Private Function colourRow(ByVal n As Integer, ByVal kind As Type) As Control
            Dim panel As Control = Me!m_colorSchemeColorListPanel
            Dim found = panel.Controls.Cast(Of Control).Where(Function(c) c.GetType Is kind).OrderBy(Function(c) c.Top).ToList
            If kind Is GetType(Button) Then found.Remove(Me!m_colorSchemeAddColorCmd)
            Return found(found.Count - 1 - n)
        End Function
        Public Function ColourRowText(ByVal n As Integer) As TextBox
            Return CType(colourRow(n, GetType(TextBox)), TextBox)
        End Function
        Public Function ColourRowPicture(ByVal n As Integer) As PictureBox
            Return CType(colourRow(n, GetType(PictureBox)), PictureBox)
        End Function
        Public Function ColourRowDelete(ByVal n As Integer) As Button
            Return CType(colourRow(n, GetType(Button)), Button)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Stop()
            form.Close()
            form.Dispose()
        End Sub
    End Class

    ''' <summary>Answers a file dialog with the file.</summary>
    Private Shared Sub ChooseFile(ByVal dialog As Form, ByVal file As String)
        dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = file
        Click(dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open"))
    End Sub

    Private Shared Sub Click(ByVal target As Control)
        Invoke(target, "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Sub Invoke(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {args})
    End Sub

    Private Shared Function WriteFile(ByVal name As String, ByVal text As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath, "GridColourViewTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, name), text)
        Return Path.Combine(dir, name)
    End Function

#End Region

End Class

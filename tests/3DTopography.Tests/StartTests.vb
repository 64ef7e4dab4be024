''' <summary>
''' The start, behind the licence check: Main opens MainWindow2 only once the licence is granted
''' (the licence stand-in always refuses), so the test creates the window as Main does.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainWindowOpensWithTheRandomGridAndEveryPanel()
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()

            ' The start-up grid went through PointBuffer: its label carries the z range found.
            Assert.StartsWith("(Random) (", window.Controls.Find("m_pointFileNameLbl", True)(0).Text)

            ' file, display & print, grid, view, lighting, colouring, boundary files, image overlay:
            ' the headers stand one below the other, and each opens its panel below it.
            Dim names()() As String = { _
                    New String() {"m_fileHeader", "m_filePanel"}, New String() {"m_DisplayHeader", "m_displayPanel"}, _
                    New String() {"m_pointsFileHeader", "m_pointsFilePanel"}, New String() {"m_viewHeader", "m_viewPanel"}, _
                    New String() {"m_lightingHeader", "m_lightingPanel"}, New String() {"m_coloringHeader", "m_coloringPanel"}, _
                    New String() {"m_boundaryFilesHeader", "m_boundaryFilesPanel"}, New String() {"m_textureHeader", "m_texturePanel"}}
            Dim previousTop As Integer = -1
            For Each pair As String() In names
                Dim header As Control = window.Controls.Find(pair(0), True)(0)
                Assert.True(header.Visible And header.Top > previousTop, pair(0) & " is hidden or not below the header above it")
                previousTop = header.Top
            Next
            Dim clickLink As Reflection.MethodInfo = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each pair As String() In names
                Dim header As LinkLabel = CType(window.Controls.Find(pair(0), True)(0), LinkLabel)
                Dim panel As Control = window.Controls.Find(pair(1), True)(0)
                clickLink.Invoke(header, New Object() {New LinkLabelLinkClickedEventArgs(header.Links(0))})
                Assert.True(panel.Visible And panel.Top > header.Top, pair(1) & " did not open below its header")
            Next

            window.Close()
        End Using
    End Sub

End Class

''' <summary>The scaling that every vertex of the display goes through.</summary>
Public Class DimensionerTests

    <Fact>
    Public Sub AFlatGridScalesToHeightZeroAndIsCentred()
        ' The start-up grid is flat (every height 1), so its z range is empty.
        Dim d As New _3DTopography.BasicDimensioner
        d.addDimensions(TwoDGeom.Rectangle.fromLTRB(0, 100, 100, 0))
        d.addZDimensions(1, 1)
        Dim p As _3DTopography.PointStream.Point3D = d.scalePoint(New _3DTopography.PointStream.Point3D(100, 0, 1))
        Assert.Equal(0.0F, p.z)
        Assert.Equal(0.5F, p.x)
        Assert.Equal(-0.5F, p.y)
    End Sub

End Class

Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports _3DTopography.com.terraserver_usa

''' <summary>
''' The aerial photo (the Image overlay panel's Download, GetAerialPhotoOnline), against the
''' TerraService stand-in on a free loopback port, with the program's setting pointed at it.
''' </summary>
Public Class AerialPhotoTests

    Private Const Setting As String = "_3DTopography_com_terraserver_usa_TerraService"
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    <Fact>
    Public Sub DownloadMosaicsTheGridsTilesIntoTheOverlay()
        Dim dir As String = NewFolder(), photo As String = Path.Combine(dir, "photo.bmp")
        Using server As New TerraServiceStandIn.Server(0), window As New _3DTopography.MainWindow2
            _3DTopography.My.MySettings.Default(Setting) = server.Url
            window.Show()
            ' 0.6 by 0.4 degrees in Nebraska: 32 m tiles, about 11 by 7 of them.
            Load(window, WriteGrid(dir, -100.2, 40.5, -99.6, 40.1))
            Dim download As Button = DownloadCmd(window)
            Assert.True(download.Enabled)
            Using answers As New Answers(photo)
                download.PerformClick()
                Assert.Empty(answers.said)
            End Using

            ' The saved photo is the overlay, placed over the grid.
            Assert.Equal(photo, Find(window, "m_textureFileLbl").Text)
            Dim texturer As Object = Field(window, "m_texturer")
            Assert.Equal("-100.2 40.5 -99.6 40.1", Format(CType(Field(texturer, "m_region"), TwoDGeom.Rectangle)))
            Dim overlay As Bitmap = CType(Field(texturer, "m_data"), Bitmap)
            Assert.Equal(1000, overlay.Width)
            Assert.Equal(667, overlay.Height)

            ' Each tile lies where it stands on the ground: at the centre of the tile under a point
            ' of the grid the overlay has that tile's colour (red X, green Y, modulo 256).
            Dim service As New TerraService()
            For Each p As PointF In New PointF() {New PointF(-100.1, 40.45), New PointF(-99.9, 40.3), New PointF(-99.7, 40.15)}
                Dim pt As New LonLatPt With {.Lon = p.X, .Lat = p.Y}
                Dim tile As TileMeta = service.GetAreaFromRect(pt, pt, Theme.Photo, Scale.Scale32m).NorthWest.TileMeta
                Dim lon As Double = (tile.NorthWest.Lon + tile.NorthEast.Lon) / 2, lat As Double = (tile.NorthWest.Lat + tile.SouthWest.Lat) / 2
                Dim c As Color = overlay.GetPixel(CInt((lon + 100.2) / 0.6 * overlay.Width), CInt((40.5 - lat) / 0.4 * overlay.Height))
                Assert.Equal((tile.Id.X Mod 256 + 256) Mod 256 & "," & (tile.Id.Y Mod 256 + 256) Mod 256, c.R & "," & c.G)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AGridOutsideTheCoveredExtentCannotDownload()
        Using window As New _3DTopography.MainWindow2
            window.Show()
            ' Europe: east of the covered -180..-60 longitudes.
            Load(window, WriteGrid(NewFolder(), 10.0, 46.0, 11.0, 45.0))
            Assert.False(DownloadCmd(window).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AServiceThatDoesNotAnswerIsReported()
        Dim url As String
        Using server As New TerraServiceStandIn.Server(0)
            url = server.Url
        End Using
        _3DTopography.My.MySettings.Default(Setting) = url
        Using window As New _3DTopography.MainWindow2, answers As New Answers(Nothing)
            window.Show()
            Load(window, WriteGrid(NewFolder(), -100.2, 40.5, -99.6, 40.1))
            DownloadCmd(window).PerformClick()
            Assert.Single(answers.said)
            Assert.StartsWith("The image could not be downloaded", answers.said(0))
            Assert.False(answers.accepted)
            Assert.True(answers.searchShown) ' the user can retry
            Assert.Equal("(None)", Find(window, "m_textureFileLbl").Text)
            ' The support log beside the program holds the details, with the server asked.
            Dim log As String = Path.Combine(Path.GetDirectoryName(GetType(_3DTopography.MainWindow2).Assembly.Location), "SW3DDSupportLog.TXT")
            Assert.Contains("Server:" & vbCrLf & url, File.ReadAllText(log))
        End Using
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Answers, from a timer, what a download opens: Retrieve and then OK in the download form
    ''' (Cancel once the retrieval has failed), the save dialog with the given file, and any
    ''' message box, whose text it keeps.
    ''' </summary>
    Private Class Answers
        Implements IDisposable
        Public ReadOnly said As New List(Of String)
        Public accepted As Boolean
        ''' <summary>Whether Retrieve was there again when the failed download was cancelled.</summary>
        Public searchShown As Boolean
        Private ReadOnly m_saveAs As String
        Private m_searched, m_saved As Boolean
        Private WithEvents m_timer As New Timer With {.Interval = 50, .Enabled = True}

        Public Sub New(ByVal saveAs As String)
            m_saveAs = saveAs
        End Sub

        Private Sub answer(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            ' Only this test's forms: other tests may run on other threads.
            Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) Not f.InvokeRequired).ToList
            For Each f As Form In forms
                If f.GetType().Name = "MessageBoxForm" Then
                    said.Add(CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f)))
                    f.DialogResult = DialogResult.OK
                    Return
                End If
            Next
            For Each f As Form In forms
                If TypeOf f Is _3DTopography.GetAerialPhotoOnline And Not accepted Then
                    If Not m_searched Then
                        m_searched = True
                        Click(Find(f, "m_cmdSearch"))
                    ElseIf Find(f, "m_cmdOK").Enabled Then
                        accepted = True
                        Click(Find(f, "m_cmdOK"))
                    Else
                        searchShown = Find(f, "m_cmdSearch").Visible
                        Click(Find(f, "m_cmdCancel"))
                    End If
                ElseIf f.GetType().Name = "DialogForm" And Not m_saved Then
                    m_saved = True
                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = m_saveAs
                    Click(f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save"))
                End If
            Next
        End Sub

        ''' <summary>After this tick, as a user's click would come.</summary>
        Private Shared Sub Click(ByVal button As Control)
            button.BeginInvoke(New MethodInvoker(AddressOf CType(button, Button).PerformClick))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Dispose()
        End Sub
    End Class

    ''' <summary>Loads the grid as the grid panel's Load does once a file is chosen.</summary>
    Private Shared Sub Load(ByVal window As _3DTopography.MainWindow2, ByVal grid As String)
        GetType(_3DTopography.MainWindow2).GetMethod("loadPoints", Flags).Invoke(window, New Object() {New _3DTopography.GRDPointStream(grid), grid})
        Application.DoEvents()
    End Sub

    ''' <summary>The Image overlay panel opened from its header, and its Download button.</summary>
    Private Shared Function DownloadCmd(ByVal window As _3DTopography.MainWindow2) As Button
        Dim header As LinkLabel = CType(Find(window, "m_textureHeader"), LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", Flags).Invoke(header, New Object() {New LinkLabelLinkClickedEventArgs(header.Links(0))})
        Return CType(Find(window, "m_textureDownloadCmd"), Button)
    End Function

    Private Shared Function Find(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, Flags).GetValue(owner)
    End Function

    Private Shared Function Format(ByVal r As TwoDGeom.Rectangle) As String
        Return String.Join(" ", New Single() {r.left, r.top, r.right, r.bottom}.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "3dd-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>A Surfer ASCII grid of 3 by 3 heights over the longitudes and latitudes given.</summary>
    Private Shared Function WriteGrid(ByVal dir As String, ByVal left As Double, ByVal top As Double, ByVal right As Double, ByVal bottom As Double) As String
        Dim file As String = Path.Combine(dir, "area.grd")
        IO.File.WriteAllText(file, String.Format(Globalization.CultureInfo.InvariantCulture, "DSAA{4}3 3{4}{0} {1}{4}{2} {3}{4}100 300{4}100 200 300{4}200 300 100{4}300 100 200{4}", left, right, bottom, top, " " & vbLf))
        Return file
    End Function

#End Region

End Class

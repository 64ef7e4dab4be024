Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Export (the display captured by CaptureStep to bmp/jpg/gif/png/tiff) and print (the Print
''' window: preview, page setup, title, image position and size), run from MainWindow2's own
''' buttons. Under Mono printing needs an installed CUPS queue (print-queue.sh beside this file sets
''' one up); the page goes to the preview or to a file.
''' </summary>
Public Class ExportPrintTests

    ''' <summary>
    ''' The folder has a fixed name, so each test creates it if needed and deletes its files first,
    ''' and reruns do not trip on files left before.
    ''' </summary>
    Private Shared ReadOnly ms_folder As String = Path.Combine(Path.GetTempPath(), "3DTopographyExportPrint")

    <Fact>
    Public Sub ExportWritesTheDisplayInEachFormat()
        Directory.CreateDirectory(ms_folder)
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            ' The legend is a graphics step drawn before the capture: black lines on the white display.
            CType(window.Controls.Find("m_displayLegendOpt", True)(0), CheckBox).Checked = True
            ' The exported picture must have the display control's client size.
            Dim display As Size = window.Controls.Find("m_renderTarget", True)(0).ClientSize
            ' formats and extensions run in the same order, and the loop index also serves as the
            ' dialog's file type, so the export dialog's type list is expected to follow this
            ' order.
            Dim formats() As ImageFormat = {ImageFormat.Bmp, ImageFormat.Jpeg, ImageFormat.Gif, ImageFormat.Png, ImageFormat.Tiff}
            Dim extensions() As String = {"bmp", "jpg", "gif", "png", "tiff"}
            For i As Integer = 0 To 4
                Dim file As String = Path.Combine(ms_folder, "display." & extensions(i))
                IO.File.Delete(file)
                ' The loop variable is copied so that each lambda keeps the index of its own pass.
                Dim index As Integer = i
                WhenShown("Export Image", Sub(dialog As Form)
                                              ' After the first export the dialog opens in its folder (kept under Directories/Export).
                                              If index > 0 Then Assert.Equal(Path.GetFileName(ms_folder), dialog.Controls.OfType(Of ComboBox)().Last().Text)
                                              SaveAs(dialog, file, index)
                                          End Sub)
                ' Click raises the button's Click through OnClick, and the call blocks while the
                ' export dialog is open, so WhenShown's timer answers it from inside that dialog's
                ' loop.
                Click(window.Controls.Find("m_displayExportCmd", True)(0))
                ' A failure stored by the timer's action is thrown here, on the test thread.
                Check()
                Using picture As New Bitmap(file)
                    Assert.Equal(formats(i).Guid, picture.RawFormat.Guid)
                    Assert.Equal(display, picture.Size)
                    Dim colours As New HashSet(Of Integer)
                    ' Every second pixel in each direction is sampled, a quarter of the picture,
                    ' which is enough to find the white display and the legend's black lines.
                    For x As Integer = 0 To picture.Width - 1 Step 2
                        For y As Integer = 0 To picture.Height - 1 Step 2
                            colours.Add(picture.GetPixel(x, y).ToArgb())
                        Next
                    Next
                    ' JPEG (1) and GIF (2) are skipped because lossy compression or a reduced
                    ' palette may not keep exact white and black.
                    If i <> 1 And i <> 2 Then Assert.True(colours.Contains(Color.White.ToArgb()) And colours.Contains(Color.Black.ToArgb()), extensions(i) & " does not hold the display")
                End Using
                ' Mono's file dialog can hang making thumbnails of the pictures in its folder.
                IO.File.Delete(file)
            Next
            ' The window is closed before the Using block disposes it.
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreviewsWithPageSetupAndPrintsToAFile()
        Directory.CreateDirectory(ms_folder)
        Dim file As String = Path.Combine(ms_folder, "page.ps")
        IO.File.Delete(file)
        ' pages collects the margin bounds of each page drawn through the dialog's document,
        ' whether for the preview or for the print.
        Dim pages As New List(Of Rectangle)
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            WhenShown("Print", Sub(dialog As Form)
                                   ' Document reads the dialog's private PrintDocument, so a
                                   ' handler can be added to the very document the dialog previews
                                   ' and prints.
                                   Dim doc As PrintDocument = Document(dialog)
                                   AddHandler doc.PrintPage, Sub(s As Object, e As PrintPageEventArgs) pages.Add(e.MarginBounds)
                                   dialog.Controls.Find("m_txtTitle", True)(0).Text = "Ridge"
                                   CType(dialog.Controls.Find("m_cboImgPos", True)(0), ComboBox).SelectedIndex = 0
                                   ' Page setup: landscape, then the preview lays the page out again.
                                   WhenShown("Page Setup", Sub(setup As Form)
                                                               setup.Controls.Find("radio_landscape", True).OfType(Of RadioButton)().First().Checked = True
                                                               setup.AcceptButton.PerformClick()
                                                           End Sub)
                                   ' Cleared here, so only layouts made after the page setup are
                                   ' counted in the check below.
                                   pages.Clear()
                                   ' The layout button opens Page Setup, which the nested
                                   ' WhenShown answers; the click returns once that modal dialog
                                   ' closes.
                                   CType(dialog.Controls.Find("m_layoutCmd", True)(0), Button).PerformClick()
                                   ' Pump gives the preview about 200 ms of messages to lay the
                                   ' page out again before it is checked.
                                   Pump()
                                   ' A page whose margins are wider than they are tall shows the
                                   ' landscape setting reached the preview.
                                   Assert.True(pages.Count > 0 AndAlso pages.Last().Width > pages.Last().Height, "the preview was not laid out again in landscape")
                                   ' Printing to a file: the OS asks for the file's name.
                                   doc.PrinterSettings.PrintToFile = True
                                   WhenShown("Save As", Sub(save As Form) SaveAs(save, file, 0))
                                   ' OK prints the document; with PrintToFile set, the Save As
                                   ' dialog asks for the file that the answer above fills in.
                                   CType(dialog.Controls.Find("m_cmdOK", True)(0), Button).PerformClick()
                               End Sub)
            Click(window.Controls.Find("m_displayPrintCmd", True)(0))
            ' The window is closed before Check, so a stored failure does not leave it open.
            window.Close()
            Check()
        End Using
        ' The file should be PostScript, starting with "%!PS" and holding a single page.
        Assert.StartsWith("%!PS", IO.File.ReadAllText(file))
        Assert.Contains("%%Pages: 1", IO.File.ReadAllText(file))
    End Sub

    ' Print.vb's layout, on the page the preview draws: without a title the image is the largest
    ' that fits the margins, scaled by the slider, and placed by the position list.
    <Fact>
    Public Sub TheImageFitsTheMarginsScalesWithTheSliderAndTakesItsPosition()
        ' The image is 300 by 150, a 2:1 ratio, which fixes its height once its width is known.
        Using print As New _3DTopography.Print(Filled(300, 150))
            CType(print.Controls.Find("m_chkShowTitle", True)(0), CheckBox).Checked = False
            Dim slider As TrackBar = CType(print.Controls.Find("m_sldImageSize", True)(0), TrackBar)
            Dim position As ComboBox = CType(print.Controls.Find("m_cboImgPos", True)(0), ComboBox)
            Dim m As Rectangle
            ' Without a title the 2:1 image is limited by the margins' width, so it spans them
            ' within 2 pixels and is centred vertically.
            Dim image As Rectangle = Box(PreviewPage(print, m), AddressOf IsBlue)
            Assert.InRange(image.Width, m.Width - 2, m.Width)
            Assert.InRange(image.Top + image.Height \ 2 - (m.Top + m.Height \ 2), -2, 2)
            ' At 50 the image takes half the margins' width: with a margin width of 600, w is 300
            ' and h, half of that for a 2:1 image, is 150.
            slider.Value = 50
            Dim w As Integer = m.Width \ 2, h As Integer = m.Width \ 4
            For i As Integer = 0 To 8
                position.SelectedIndex = i
                image = Box(PreviewPage(print, m), AddressOf IsBlue)
                ' The position index picks the column as i Mod 3 and the row as i \ 3; for
                ' example, 5 gives the right column and the middle row.
                Dim x() As Integer = {m.Left, m.Left + m.Width \ 2 - w \ 2, m.Right - w}
                Dim y() As Integer = {m.Top, m.Top + m.Height \ 2 - h \ 2, m.Bottom - h}
                Assert.True(Math.Abs(image.Left - x(i Mod 3)) <= 2 And Math.Abs(image.Top - y(i \ 3)) <= 2 And Math.Abs(image.Width - w) <= 2, _
                            position.Text & ": " & image.ToString())
            Next
            slider.Value = 0
            ' At 0 no blue pixel is drawn, so Box returns Rectangle.Empty.
            Assert.True(Box(PreviewPage(print, m), AddressOf IsBlue).IsEmpty)
        End Using
    End Sub

    ' A title sits at its place inside the margins, 10 units from the image, which gets the rest
    ' of the margins; a long title is cut at the margins.
    <Fact>
    Public Sub TheTitleTakesItsPlaceAndTheImageTheRestOfTheMargins()
        Using print As New _3DTopography.Print(Filled(400, 200))
            Dim title As Control = print.Controls.Find("m_txtTitle", True)(0)
            Dim place As ComboBox = CType(print.Controls.Find("m_cboTitleLoc", True)(0), ComboBox)
            Dim position As ComboBox = CType(print.Controls.Find("m_cboImgPos", True)(0), ComboBox)
            Dim m As Rectangle
            title.Text = "Ridge"
            ' Place 1 is expected above the image, and position 7 (middle column, bottom row by
            ' the mapping above) puts the image at the bottom of the margins.
            place.SelectedIndex = 1
            position.SelectedIndex = 7
            Dim page As Bitmap = PreviewPage(print, m)
            Dim text As Rectangle = Box(page, AddressOf IsDark), image As Rectangle = Box(page, AddressOf IsBlue)
            Assert.True(text.Top >= m.Top And text.Bottom + 10 <= image.Top, "top title " & text.ToString() & " image " & image.ToString())
            ' The title's centre must sit within 3 pixels of the margins' horizontal centre.
            Assert.InRange(text.Left + text.Width \ 2 - (m.Left + m.Width \ 2), -3, 3)
            Assert.InRange(image.Bottom, m.Bottom - 2, m.Bottom)
            ' Place 5 is expected at the bottom right, and position 1 puts the image in the middle
            ' column of the top row.
            place.SelectedIndex = 5
            position.SelectedIndex = 1
            page = PreviewPage(print, m)
            text = Box(page, AddressOf IsDark)
            image = Box(page, AddressOf IsBlue)
            Assert.True(text.Right <= m.Right And text.Right > m.Right - 10 And text.Bottom <= m.Bottom And text.Bottom > m.Bottom - 30, "bottom-right title " & text.ToString())
            Assert.True(Math.Abs(image.Top - m.Top) <= 2 And image.Bottom + 10 <= text.Top, "image " & image.ToString())
            ' Sixty copies of "Ridge" make a title far wider than the margins, to show it is cut
            ' at them.
            title.Text = String.Join(" ", Enumerable.Repeat("Ridge", 60))
            place.SelectedIndex = 0
            text = Box(PreviewPage(print, m), AddressOf IsDark)
            Assert.True(text.Left >= m.Left And text.Right <= m.Right, "long title " & text.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' A solid blue picture is the only source of pixels that IsBlue accepts on the page.
    ''' </summary>
    Private Shared Function Filled(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim b As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Blue)
        End Using
        Return b
    End Function

    ' The page as the preview draws it, and the margins it was drawn in.
    Private Shared Function PreviewPage(ByVal print As Form, ByRef margins As Rectangle) As Bitmap
        ' A PreviewPrintController draws each page into an image instead of sending it to a
        ' printer.
        Dim doc As PrintDocument = Document(print)
        Dim preview As New PreviewPrintController
        Dim m As Rectangle
        Dim handler As PrintPageEventHandler = Sub(s As Object, e As PrintPageEventArgs) m = e.MarginBounds
        AddHandler doc.PrintPage, handler
        doc.PrintController = preview
        ' Print raises PrintPage through the preview controller, which both draws the page and
        ' records its margins through the handler.
        doc.Print()
        RemoveHandler doc.PrintPage, handler
        margins = m
        ' The first page's image is copied into a new Bitmap.
        Return New Bitmap(preview.GetPreviewPageInfo()(0).Image)
    End Function

    ' The bounds of the pixels that pass.
    Private Shared Function Box(ByVal page As Bitmap, ByVal pass As Func(Of Color, Boolean)) As Rectangle
        ' right stays -1 when no pixel passes, which is how an empty result is detected below.
        Dim left As Integer = Integer.MaxValue, top As Integer = Integer.MaxValue, right As Integer = -1, bottom As Integer = -1
        ' With 32 bits per pixel each row is exactly Width times 4 bytes, so the whole image can
        ' be copied as one run of integers indexed y * Width + x.
        Dim data As BitmapData = page.LockBits(New Rectangle(Point.Empty, page.Size), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim pixels(page.Width * page.Height - 1) As Integer
        Runtime.InteropServices.Marshal.Copy(data.Scan0, pixels, 0, pixels.Length)
        page.UnlockBits(data)
        For y As Integer = 0 To page.Height - 1
            For x As Integer = 0 To page.Width - 1
                If pass(Color.FromArgb(pixels(y * page.Width + x))) Then
                    ' right and bottom are kept one past the last passing pixel, so FromLTRB gives
                    ' widths and heights that count pixels.
                    left = Math.Min(left, x) : right = Math.Max(right, x + 1)
                    top = Math.Min(top, y) : bottom = Math.Max(bottom, y + 1)
                End If
            Next
        Next
        If right < 0 Then Return Rectangle.Empty
        Return Rectangle.FromLTRB(left, top, right, bottom)
    End Function

    Private Shared Function IsBlue(ByVal c As Color) As Boolean
        ' The thresholds accept blue that scaling or smoothing has shifted slightly, with alpha
        ' above 128.
        Return c.A > 128 And c.B > 200 And c.R < 60 And c.G < 60
    End Function

    Private Shared Function IsDark(ByVal c As Color) As Boolean
        ' The blue image fails because its blue channel is far above 100, so only the dark title
        ' text passes.
        Return c.A > 128 And c.R < 100 And c.G < 100 And c.B < 100
    End Function

    ' Runs action once a visible form with this title is open (a dialog shown by the caller's next
    ' step). What fails inside is kept for Check; a form that never shows closes the top one.
    Private m_failure As Exception

    ''' <summary>
    ''' The timer ticks every 50 ms; after 200 ticks, about 10 seconds, the last visible form of any
    ''' title is taken so it can be reported and closed.
    ''' </summary>
    Private Sub WhenShown(ByVal title As String, ByVal action As Action(Of Form))
        Dim t As New Timer With {.Interval = 50}
        Dim ticks As Integer = 0
        AddHandler t.Tick, Sub()
                               ticks += 1
                               ' LastOrDefault takes the most recently opened visible form, which
                               ' is the dialog on top.
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Visible And (o.Text = title Or ticks > 200))
                               If f Is Nothing Then Return
                               ' The timer is stopped and disposed before the action, so the
                               ' action runs only once.
                               t.Stop()
                               t.Dispose()
                               Try
                                   If f.Text <> title Then Throw New Xunit.Sdk.XunitException("""" & title & """ did not show; """ & f.Text & """ did")
                                   action(f)
                               Catch ex As Exception
                                   ' Only the first failure is kept, since later ones tend to
                                   ' follow from it.
                                   If m_failure Is Nothing Then m_failure = ex
                                   ' Closing the form lets the blocked caller continue, so the
                                   ' test can reach Check.
                                   f.Close()
                               End Try
                           End Sub
        t.Start()
    End Sub

    Private Sub Check()
        If m_failure IsNot Nothing Then Throw m_failure
    End Sub

    ' Fills a file dialog (Mono's): type, file name, Save.
    Private Shared Sub SaveAs(ByVal dialog As Form, ByVal file As String, ByVal type As Integer)
        Dim combos() As ComboBox = dialog.Controls.OfType(Of ComboBox)().ToArray()
        ' The file type is set only when the type list has that many entries.
        If combos(0).Items.Count > type Then combos(0).SelectedIndex = type
        ' The second ComboBox of Mono's file dialog takes the file name.
        combos(1).Text = file
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
    End Sub

    Private Shared Function Document(ByVal print As Form) As PrintDocument
        Return CType(print.GetType().GetField("_m_doc", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(print), PrintDocument)
    End Function

    ''' <summary>
    ''' Ten rounds of DoEvents and a 20 ms sleep give about 200 ms of message processing.
    ''' </summary>
    Private Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Private Shared Sub Click(ByVal c As Control)
        ' OnClick is protected, so it is invoked by reflection; this raises Click directly,
        ' without the checks PerformClick makes.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
    End Sub

End Class

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports System.Linq
Imports System.Reflection

''' <summary>
''' Export (the display captured by CaptureStep to bmp/jpg/gif/png/tiff) and print (the Print
''' window: preview, page setup, title, image position and size), run from MainWindow2's own
''' buttons. Printing needs a print queue (CUPS) on this OS; the page goes to the preview or a file.
''' </summary>
Public Class ExportPrintTests

    Private Shared ReadOnly ms_folder As String = Path.Combine(Path.GetTempPath(), "3DTopographyExportPrint")

    <Fact>
    Public Sub ExportWritesTheDisplayInEachFormat()
        Directory.CreateDirectory(ms_folder)
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            ' The legend is a graphics step drawn before the capture: black lines on the white display.
            CType(window.Controls.Find("m_displayLegendOpt", True)(0), CheckBox).Checked = True
            Dim display As Size = window.Controls.Find("m_renderTarget", True)(0).ClientSize
            Dim formats() As ImageFormat = {ImageFormat.Bmp, ImageFormat.Jpeg, ImageFormat.Gif, ImageFormat.Png, ImageFormat.Tiff}
            Dim extensions() As String = {"bmp", "jpg", "gif", "png", "tiff"}
            For i As Integer = 0 To 4
                Dim file As String = Path.Combine(ms_folder, "display." & extensions(i))
                IO.File.Delete(file)
                Dim index As Integer = i
                WhenShown("Export Image", Sub(dialog As Form) SaveAs(dialog, file, index))
                Click(window.Controls.Find("m_displayExportCmd", True)(0))
                Check()
                Using picture As New Bitmap(file)
                    Assert.Equal(formats(i).Guid, picture.RawFormat.Guid)
                    Assert.Equal(display, picture.Size)
                    Dim colours As New HashSet(Of Integer)
                    For x As Integer = 0 To picture.Width - 1 Step 2
                        For y As Integer = 0 To picture.Height - 1 Step 2
                            colours.Add(picture.GetPixel(x, y).ToArgb())
                        Next
                    Next
                    If i <> 1 And i <> 2 Then Assert.True(colours.Contains(Color.White.ToArgb()) And colours.Contains(Color.Black.ToArgb()), extensions(i) & " does not hold the display")
                End Using
                ' Mono's file dialog can hang making thumbnails of the pictures in its folder.
                IO.File.Delete(file)
            Next
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreviewsWithPageSetupAndPrintsToAFile()
        Directory.CreateDirectory(ms_folder)
        Dim file As String = Path.Combine(ms_folder, "page.ps")
        IO.File.Delete(file)
        Dim pages As New List(Of Rectangle)
        Using window As New _3DTopography.MainWindow2
            window.Show()
            Application.DoEvents()
            WhenShown("Print", Sub(dialog As Form)
                                   Dim doc As PrintDocument = Document(dialog)
                                   AddHandler doc.PrintPage, Sub(s As Object, e As PrintPageEventArgs) pages.Add(e.MarginBounds)
                                   dialog.Controls.Find("m_txtTitle", True)(0).Text = "Ridge"
                                   CType(dialog.Controls.Find("m_cboImgPos", True)(0), ComboBox).SelectedIndex = 0
                                   ' Page setup: landscape, then the preview lays the page out again.
                                   WhenShown("Page Setup", Sub(setup As Form)
                                                               setup.Controls.Find("radio_landscape", True).OfType(Of RadioButton)().First().Checked = True
                                                               setup.AcceptButton.PerformClick()
                                                           End Sub)
                                   pages.Clear()
                                   CType(dialog.Controls.Find("m_layoutCmd", True)(0), Button).PerformClick()
                                   Pump()
                                   Assert.True(pages.Count > 0 AndAlso pages.Last().Width > pages.Last().Height, "the preview was not laid out again in landscape")
                                   ' Printing to a file: the OS asks for the file's name.
                                   doc.PrinterSettings.PrintToFile = True
                                   WhenShown("Save As", Sub(save As Form) SaveAs(save, file, 0))
                                   CType(dialog.Controls.Find("m_cmdOK", True)(0), Button).PerformClick()
                               End Sub)
            Click(window.Controls.Find("m_displayPrintCmd", True)(0))
            window.Close()
            Check()
        End Using
        Assert.StartsWith("%!PS", IO.File.ReadAllText(file))
        Assert.Contains("%%Pages: 1", IO.File.ReadAllText(file))
    End Sub

    ' Runs action once a visible form with this title is open (a dialog shown by the caller's next
    ' step). What fails inside is kept for Check; a form that never shows closes the top one.
    Private m_failure As Exception

    Private Sub WhenShown(ByVal title As String, ByVal action As Action(Of Form))
        Dim t As New Timer With {.Interval = 50}
        Dim ticks As Integer = 0
        AddHandler t.Tick, Sub()
                               ticks += 1
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Visible And (o.Text = title Or ticks > 200))
                               If f Is Nothing Then Return
                               t.Stop()
                               t.Dispose()
                               Try
                                   If f.Text <> title Then Throw New Xunit.Sdk.XunitException("""" & title & """ did not show; """ & f.Text & """ did")
                                   action(f)
                               Catch ex As Exception
                                   If m_failure Is Nothing Then m_failure = ex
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
        If combos(0).Items.Count > type Then combos(0).SelectedIndex = type
        combos(1).Text = file
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
    End Sub

    Private Shared Function Document(ByVal print As Form) As PrintDocument
        Return CType(print.GetType().GetField("_m_doc", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(print), PrintDocument)
    End Function

    Private Shared Sub Pump()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Private Shared Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
    End Sub

End Class

' Lays out one printed page holding an optional title and a bitmap, and shows it in a live preview
' before printing. The constructor prepares the image and the default choices. The page handler
' calls getTextRect to place the title, then getImageRect to find the space left for the image. It
' then scales and positions the bitmap inside that space. The printer, layout and refresh buttons
' each rebind the preview to the same document so that it runs the page handler again with the
' current settings.
Imports System.Drawing.Printing

Public Class Print

    Public Sub New(ByVal image As Bitmap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If image Is Nothing Then Throw New ArgumentNullException
        m_image = image
        ' MakeTransparent works in place, so the caller's bitmap also loses its white pixels.
        m_image.MakeTransparent(Color.White)
        m_printer = m_doc.PrinterSettings
        m_printerLbl.Text = m_printer.PrinterName
        ' Index 1 is Top-Center for the title and index 4 below is Center-Middle for the image; a
        ' slider value of 100 means the image fills its fitted size.
        m_cboTitleLoc.SelectedIndex = 1
        m_cboImgPos.SelectedIndex = 4
        m_sldImageSize.Value = 100
        m_preview.Document = m_doc
        m_preview.AutoZoom = True
    End Sub

    Private m_image As Bitmap
    Private m_printer As PrinterSettings

    Private Sub m_doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_doc.PrintPage
        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        Dim pageBounds As Rectangle
        If m_chkShowTitle.Checked Then
            Dim textRect As RectangleF = Me.getTextRect(e)
            Dim strFormat As New StringFormat(StringFormatFlags.NoWrap)
            strFormat.Trimming = StringTrimming.EllipsisWord

            e.Graphics.DrawString(m_txtTitle.Text, getTitleFont, New SolidBrush(Color.Black), textRect, strFormat)
            pageBounds = Me.getImageRect(textRect, e)
        Else
            pageBounds = e.MarginBounds
        End If

        ' Fit to width first, then shrink to height if needed. For example, a 600x800 area and a
        ' 300x200 image give scale 2 (400 high fits); a 300x600 image would need 1200, so the
        ' scale becomes 800/600.
        Dim widthRatio As Single = pageBounds.Width / m_image.Width
        Dim scale As Single = widthRatio
        If m_image.Height * scale > pageBounds.Height Then
            scale = pageBounds.Height / m_image.Height
        End If

        Dim imgHeight, imgWidth As Integer
        ' The slider is a percentage of the fitted size, so values under 100 leave room for the
        ' alignment cases below; at 50 the 300x200 example gives 300x200.
        imgWidth = CInt(m_image.Width * scale * (m_sldImageSize.Value / 100))
        imgHeight = CInt(m_image.Height * scale * (m_sldImageSize.Value / 100))

        Dim imageX, imageY As Integer
        Select Case m_cboImgPos.SelectedIndex
            Case 0  'Top-Left
                imageX = pageBounds.Left
                imageY = pageBounds.Top
            Case 1  'Top-Middle
                ' Integer division centres the image; with left 0, width 600 and image width 300,
                ' x = 0 + 300 - 150 = 150.
                imageX = pageBounds.Left + pageBounds.Width \ 2 - imgWidth \ 2
                imageY = pageBounds.Top
            Case 2  'Top-Right
                imageX = pageBounds.Right - imgWidth
                imageY = pageBounds.Top
            Case 3  'Center-Left
                imageX = pageBounds.Left
                imageY = pageBounds.Top + pageBounds.Height \ 2 - imgHeight \ 2
            Case 4  'Center-Middle
                imageX = pageBounds.Left + pageBounds.Width \ 2 - imgWidth \ 2
                imageY = pageBounds.Top + pageBounds.Height \ 2 - imgHeight \ 2
            Case 5  '5=Center-Right
                imageX = pageBounds.Right - imgWidth
                imageY = pageBounds.Top + pageBounds.Height \ 2 - imgHeight \ 2
            Case 6  '6=Bottom-Left
                imageX = pageBounds.Left
                imageY = pageBounds.Bottom - imgHeight
            Case 7  '7=Bottom-Middle
                imageX = pageBounds.Left + pageBounds.Width \ 2 - imgWidth \ 2
                imageY = pageBounds.Bottom - imgHeight
            Case 8  '8=Bottom-Right
                imageX = pageBounds.Right - imgWidth
                imageY = pageBounds.Bottom - imgHeight
        End Select

        e.Graphics.DrawImage(m_image, New RectangleF(imageX, imageY, imgWidth, imgHeight))

        ' Everything fits on one page, so printing and preview both stop after this call.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Returns the margin area minus the title strip and a 10-unit gap. Indexes 0 to 2 place the
    ''' title at the top, so the area starts below it. Any other index shrinks the area from the
    ''' bottom instead.
    ''' </summary>
    Private Function getImageRect(ByVal textRect As RectangleF, ByVal e As Printing.PrintPageEventArgs) As Rectangle
        Dim pageBounds As Rectangle = e.MarginBounds

        Select Case m_cboTitleLoc.SelectedIndex
            Case 0, 1, 2
                ' With margin top 100, bottom 1000 and a 26-high title at 100, the area starts at
                ' 136 and is 1000 - 126 - 10 = 864 high.
                Return New Rectangle(pageBounds.Left, CInt(textRect.Top + textRect.Height + 10), pageBounds.Width, CInt(pageBounds.Bottom - textRect.Top - textRect.Height - 10))
            Case Else
                Return New Rectangle(pageBounds.Left, pageBounds.Top, pageBounds.Width, CInt(pageBounds.Height - textRect.Height - 10))
        End Select
    End Function

    Private Function getTextRect(ByVal e As Printing.PrintPageEventArgs) As RectangleF
        ' Measuring and drawing both use getTitleFont, so the rectangle matches the drawn text.
        Dim titleSize As SizeF = e.Graphics.MeasureString(m_txtTitle.Text, getTitleFont)
        Dim titleBounds As Size = New Size(CInt(Math.Ceiling(titleSize.Width)), CInt(Math.Ceiling(titleSize.Height)))

        Dim pageBounds As Rectangle = e.MarginBounds
        Dim pageMiddleX As Integer = pageBounds.Left + e.MarginBounds.Width \ 2
        ' Despite its name, this is the top edge for the bottom title positions: the title's
        ' height above the bottom margin.
        Dim pageMiddleY As Integer = e.MarginBounds.Bottom - titleBounds.Height
        Dim textBounds As Rectangle

        Select Case m_cboTitleLoc.SelectedIndex
            Case 0  'Top-Left
                textBounds = New Rectangle(e.MarginBounds.Left, e.MarginBounds.Top, titleBounds.Width, titleBounds.Height)
            Case 1  'Top-Center
                textBounds = New Rectangle(pageMiddleX - titleBounds.Width \ 2, e.MarginBounds.Top, titleBounds.Width, titleBounds.Height)
            Case 2  'Top-Right
                textBounds = New Rectangle(e.MarginBounds.Right - titleBounds.Width, e.MarginBounds.Top, titleBounds.Width, titleBounds.Height)
            Case 3  'Bottom-Left
                textBounds = New Rectangle(e.MarginBounds.Left, pageMiddleY, titleBounds.Width, titleBounds.Height)
            Case 4  'Bottom-Center
                textBounds = New Rectangle(pageMiddleX - titleBounds.Width \ 2, pageMiddleY, titleBounds.Width, titleBounds.Height)
            Case Else  'Bottom-Right
                textBounds = New Rectangle(e.MarginBounds.Right - titleBounds.Width, pageMiddleY, titleBounds.Width, titleBounds.Height)
        End Select

        ' Clamp the title horizontally to the margins; combined with NoWrap and EllipsisWord in
        ' the page handler, a title wider than the page is cut with an ellipsis rather than drawn
        ' outside the margins.
        If textBounds.Left < e.MarginBounds.Left Then
            textBounds = Rectangle.FromLTRB(e.MarginBounds.Left, textBounds.Top, textBounds.Right, textBounds.Bottom)
        End If
        If textBounds.Right > e.MarginBounds.Right Then
            textBounds = Rectangle.FromLTRB(textBounds.Left, textBounds.Top, e.MarginBounds.Right, textBounds.Bottom)
        End If
        Dim textRect As New RectangleF(textBounds.X, textBounds.Y, textBounds.Width, textBounds.Height)
        Return textRect
    End Function

    Private Function getTitleFont() As Font
        Return New Font("Arial", 16, FontStyle.Bold)
    End Function

    Private Sub choosePrinter(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_choosePrinterCmd.Click
        Dim printDlg As New PrintDialog
        ' Printing to file, selections and page ranges are turned off because the document always
        ' prints a single page.
        printDlg.AllowPrintToFile = False
        printDlg.AllowSelection = False
        printDlg.AllowSomePages = False
        printDlg.Document = m_doc
        printDlg.ShowNetwork = True
        If printDlg.ShowDialog = DialogResult.OK Then
            ' The chosen settings go both to the label and back onto the document so the preview
            ' and the final Print use the same printer.
            m_printer = printDlg.PrinterSettings
            m_doc.PrinterSettings = m_printer
            m_printerLbl.Text = m_printer.PrinterName
            ' The preview lays out the pages again with the new printer settings (reassigning the
            ' document alone does not do that under Mono, so the preview is invalidated too).
            m_preview.Document = Nothing
            m_preview.Document = m_doc
            m_preview.InvalidatePreview()
            m_preview.AutoZoom = True
        End If
    End Sub

    Private Sub chooseLayout(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_layoutCmd.Click
        Dim pageDlg As New PageSetupDialog
        pageDlg.AllowMargins = True
        pageDlg.AllowOrientation = True
        pageDlg.AllowPaper = True
        ' Only paper, orientation and margins can change here; the dialog writes them into the
        ' document's page settings, so only the preview needs rebuilding.
        pageDlg.AllowPrinter = False
        pageDlg.Document = m_doc
        If pageDlg.ShowDialog(Me) = DialogResult.OK Then
            m_preview.Document = Nothing
            m_preview.Document = m_doc
            m_preview.InvalidatePreview()
            m_preview.AutoZoom = True
        End If
    End Sub

    Private Sub refreshPreview(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_refreshCmd.Click
        ' Skipped when the preview has no document attached, so a refresh never attaches one.
        If m_preview.Document IsNot Nothing Then
            m_preview.Document = Nothing
            m_preview.Document = m_doc
            m_preview.InvalidatePreview()
            m_preview.AutoZoom = True
        End If
    End Sub

    Private Sub m_cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_cmdOK.Click
        ' This prints straight away. The form then closes because m_cmdOK has DialogResult.OK.
        ' Mono's preview leaves its own controller on the document, so the printer's is set back.
        m_doc.PrintController = New PrintControllerWithStatusDialog(New StandardPrintController)
        ' Print raises PrintPage once with the current title, position and size choices.
        m_doc.Print()
    End Sub
End Class

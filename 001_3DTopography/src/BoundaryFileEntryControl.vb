Partial Public Class BoundaryFileEntryControl

    Private m_control As BoundaryFileControl
    Private m_ignoreEvents As Boolean

    Public Sub New(ByVal control As BoundaryFileControl)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If control Is Nothing Then Throw New ArgumentNullException

        'store args
        m_control = control

        Me.refreshGUI()

    End Sub

    Public Sub refreshGUI()

        ' Set while the textboxes are filled, so captionChanged does not write the shown caption
        ' straight back into m_control.legendString.
        m_ignoreEvents = True

        With m_control
            'refresh the style graphic
            Dim bmStyle As New Bitmap(m_pbStyle.Width, m_pbStyle.Height - 2)
            Dim g As Graphics = Graphics.FromImage(bmStyle)
            ' This is the midline of the sample, where the style is drawn as one horizontal line
            ' across the full width.
            Dim yLevel As Integer = bmStyle.Height / 2
            g.Clear(Color.White)
            .style.drawLine(g, New PointF(0, yLevel), New PointF(bmStyle.Width, yLevel))
            g.Dispose()
            m_pbStyle.Image = bmStyle
            g = Nothing
            bmStyle = Nothing

            'refresh the filename textbox
            m_txtFilename.Text = .fileTitle

            'set up the caption textbox
            m_txtCaption.Text = .legendString

        End With

        m_ignoreEvents = False

    End Sub

    Private Sub captionChanged(ByVal sender As System.Object, _
                                ByVal args As System.EventArgs) _
                        Handles m_txtCaption.TextChanged

        ' Skips edits made by refreshGUI, so only typing updates the caption.
        If Not m_ignoreEvents Then
            m_control.legendString = m_txtCaption.Text
        End If

    End Sub
End Class

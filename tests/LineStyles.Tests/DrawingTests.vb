' The drawing job: each of the six registered styles draws a line and a polyline onto a Graphics.
Public Class DrawingTests

    ' Rows of the band y0..y0+19 that hold any pixel of the given colour, and that colour's pixels on row y0+10.
    Private Shared Function band(ByVal bmp As Bitmap, ByVal y0 As Integer, ByVal c As Color, ByRef midRow As Integer) As Integer
        midRow = 0
        For y As Integer = y0 To y0 + 19
            Dim n As Integer = 0
            For x As Integer = 0 To 99
                If bmp.GetPixel(x, y).ToArgb = c.ToArgb Then n += 1
            Next
            If n > 0 Then band += 1
            If y = y0 + 10 Then midRow = n
        Next
    End Function

    <Fact>
    Public Sub SixStylesDrawWithTheirThicknessBorderAndPatternAtAnyZoom()
        Dim styles() As LineStyle = PickLineStyle.styles
        Assert.Equal(6, styles.Length)
        For Each proto As LineStyle In styles
            Dim outlined As Boolean = TypeOf proto Is OutlinedLineStyle
            Dim data As String = If(outlined, "3,2,255.0.0,0.0.255", "5,255.0.0")
            Dim style As LineStyle = proto.procreate(New LineStyle.TemplateString(proto.GetType, data))
            Dim bmp As New Bitmap(120, 40)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' At zoom 2 the pen is halved, so the line keeps its thickness in pixels.
                g.ScaleTransform(2, 2)
                style.drawLine(g, New PointF(0, 5), New PointF(60, 5))
                style.drawLines(g, New PointF() {New PointF(0, 15), New PointF(55, 15), New PointF(55, 20)})
            End Using
            For Each y0 As Integer In {0, 20}
                Dim mid, midBorder As Integer
                If outlined Then
                    Assert.Equal(3, band(bmp, y0, Color.Red, mid))
                    Assert.Equal(4, band(bmp, y0, Color.Blue, midBorder))
                    Assert.Equal(100, mid)
                Else
                    Assert.Equal(5, band(bmp, y0, Color.Red, mid))
                    ' Only the normal style is solid; the others leave gaps in their pattern.
                    Assert.True((mid = 100) = (TypeOf style Is NormalLineStyle), style.ToString & " " & mid)
                    Assert.InRange(mid, 40, 100)
                End If
            Next
        Next
    End Sub

End Class

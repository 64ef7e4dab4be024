Public Module AlphaBlend

    ' color1 => the color to print
    ' color2 => the color on which the fading is to be done.
    ' alpha => the alpha value (0 <= alpha <255)

    Public Function alphaBlend(ByRef color1 As Color, ByRef color2 As Color, ByRef alpha As Integer) As Color
        Dim newRed As Integer
        Dim newGreen As Integer
        Dim newBlue As Integer

        Dim r1 As Integer = color1.R
        Dim g1 As Integer = color1.G
        Dim b1 As Integer = color1.B

        Dim r2 As Integer = color2.R
        Dim g2 As Integer = color2.G
        Dim b2 As Integer = color2.B

        ' Multiplying by 256/255 and then dividing by 256 equals (r1 - r2) * alpha / 255. With r1
        ' = 200, r2 = 100 and alpha = 128, the result is 100 + 100 * 128 / 255 = 150. Alpha 255
        ' returns color1 exactly.
        newRed = CInt(r2 + (((r1 - r2) * 256 / 255) * alpha / 256))
        newGreen = CInt(g2 + (((g1 - g2) * 256 / 255) * alpha / 256))
        newBlue = CInt(b2 + (((b1 - b2) * 256 / 255) * alpha / 256))

        Return Color.FromArgb(newRed, newGreen, newBlue)
    End Function

End Module

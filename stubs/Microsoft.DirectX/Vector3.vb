' Stand-in for Managed DirectX's Microsoft.DirectX.Vector3 (not available off Windows):
' a three-component vector with the members the 3-D display calls. The math is computed for real.
Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
        X = valueX
        Y = valueY
        Z = valueZ
    End Sub

    Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.Y * right.Z - left.Z * right.Y, _
                           left.Z * right.X - left.X * right.Z, _
                           left.X * right.Y - left.Y * right.X)
    End Function

    Private Function Length() As Single
        Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
    End Function

    ''' <summary>Scales this vector to unit length; a zero vector stays zero.</summary>
    Public Sub Normalize()
        Dim l As Single = Length()
        If l <> 0 Then
            X /= l
            Y /= l
            Z /= l
        End If
    End Sub
End Structure

' Stand-in for Managed DirectX's Microsoft.DirectX.Matrix (not available off Windows):
' a 4x4 row-vector transform (Direct3D convention, left-handed). The math is computed for real.
Public Structure Matrix
    Public M11, M12, M13, M14 As Single
    Public M21, M22, M23, M24 As Single
    Public M31, M32, M33, M34 As Single
    Public M41, M42, M43, M44 As Single

    Public Shared ReadOnly Property Identity() As Matrix
        Get
            Dim m As New Matrix
            m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
            Return m
        End Get
    End Property

    Private Function cell(ByVal r As Integer, ByVal c As Integer) As Single
        Select Case r * 4 + c
            Case 0 : Return M11
            Case 1 : Return M12
            Case 2 : Return M13
            Case 3 : Return M14
            Case 4 : Return M21
            Case 5 : Return M22
            Case 6 : Return M23
            Case 7 : Return M24
            Case 8 : Return M31
            Case 9 : Return M32
            Case 10 : Return M33
            Case 11 : Return M34
            Case 12 : Return M41
            Case 13 : Return M42
            Case 14 : Return M43
            Case Else : Return M44
        End Select
    End Function

    Private Shared Function fromCells(ByVal v() As Single) As Matrix
        Dim m As Matrix
        m.M11 = v(0) : m.M12 = v(1) : m.M13 = v(2) : m.M14 = v(3)
        m.M21 = v(4) : m.M22 = v(5) : m.M23 = v(6) : m.M24 = v(7)
        m.M31 = v(8) : m.M32 = v(9) : m.M33 = v(10) : m.M34 = v(11)
        m.M41 = v(12) : m.M42 = v(13) : m.M43 = v(14) : m.M44 = v(15)
        Return m
    End Function

    Private Shared Function product(ByVal left As Matrix, ByVal right As Matrix) As Matrix
        Dim v(15) As Single
        For r As Integer = 0 To 3
            For c As Integer = 0 To 3
                Dim s As Single = 0
                For k As Integer = 0 To 3
                    s += left.cell(r, k) * right.cell(k, c)
                Next
                v(r * 4 + c) = s
            Next
        Next
        Return fromCells(v)
    End Function

    ''' <summary>Appends a transform: this = this * other, so other applies after this one.</summary>
    Public Sub Multiply(ByVal other As Matrix)
        Dim m As Matrix = product(Me, other)
        M11 = m.M11 : M12 = m.M12 : M13 = m.M13 : M14 = m.M14
        M21 = m.M21 : M22 = m.M22 : M23 = m.M23 : M24 = m.M24
        M31 = m.M31 : M32 = m.M32 : M33 = m.M33 : M34 = m.M34
        M41 = m.M41 : M42 = m.M42 : M43 = m.M43 : M44 = m.M44
    End Sub

    Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
        Dim m As Matrix = Identity
        m.M11 = x : m.M22 = y : m.M33 = z
        Return m
    End Function

    Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
        Dim m As Matrix = Identity
        m.M41 = x : m.M42 = y : m.M43 = z
        Return m
    End Function

    ''' <summary>Roll about Z, then pitch about X, then yaw about Y (angles in radians).</summary>
    Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
        Dim cz As Single = CSng(Math.Cos(roll)), sz As Single = CSng(Math.Sin(roll))
        Dim cx As Single = CSng(Math.Cos(pitch)), sx As Single = CSng(Math.Sin(pitch))
        Dim cy As Single = CSng(Math.Cos(yaw)), sy As Single = CSng(Math.Sin(yaw))
        Dim rz As Matrix = fromCells(New Single() {cz, sz, 0, 0, -sz, cz, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
        Dim rx As Matrix = fromCells(New Single() {1, 0, 0, 0, 0, cx, sx, 0, 0, -sx, cx, 0, 0, 0, 0, 1})
        Dim ry As Matrix = fromCells(New Single() {cy, 0, -sy, 0, 0, 1, 0, 0, sy, 0, cy, 0, 0, 0, 0, 1})
        Return product(product(rz, rx), ry)
    End Function

    ''' <summary>Left-handed orthographic projection of the box left..right, bottom..top, zNear..zFar.</summary>
    Public Shared Function OrthoOffCenterLH(ByVal left As Single, ByVal right As Single, ByVal bottom As Single, ByVal top As Single, ByVal zNear As Single, ByVal zFar As Single) As Matrix
        Dim m As Matrix = Identity
        m.M11 = 2 / (right - left)
        m.M22 = 2 / (top - bottom)
        m.M33 = 1 / (zFar - zNear)
        m.M41 = (left + right) / (left - right)
        m.M42 = (top + bottom) / (bottom - top)
        m.M43 = zNear / (zNear - zFar)
        Return m
    End Function

End Structure

' Draws a black compass marker as a flat triangle list at the edge or corner of the view chosen by
' an OrientationProvider. The constructor fills 51 vertices, or 17 triangles, once. prepareDevice
' then builds the world transform on every draw from the provider's current pitch, roll, half
' sizes and position. This lets the marker follow the provider without rebuilding the buffer.
Imports Microsoft.DirectX

''' <summary>
''' A rotated, north/south indicator. Drawn with a triangle list.
''' </summary>
''' <remarks></remarks>
Public Class Compass
    Inherits SegmentedVertexBuffer

    ''' <summary>
    ''' Queried on every draw for size, tilt and placement.
    ''' </summary>
    Private m_provider As OrientationProvider

    Public Enum Positions
        Top
        TopRight
        Right
        BottomRight
        Bottom
        BottomLeft
        Left
        TopLeft
    End Enum

    ''' <summary>
    ''' halfWidth and halfHeight are used, after a margin is taken off, as translation distances.
    ''' pitch and roll are in degrees and are converted by degrees2Rads.
    ''' </summary>
    Public Interface OrientationProvider
        ReadOnly Property halfWidth() As Single
        ReadOnly Property halfHeight() As Single
        ReadOnly Property position() As Positions
        ReadOnly Property pitch() As Single
        ReadOnly Property roll() As Single
    End Interface

    Sub New(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal provider As OrientationProvider)
        MyBase.New(51, device)

        m_provider = provider

        numVerticies = 51

        'arrowhead
        Me(0) = New PointVertex(0, 6)
        Me(1) = New PointVertex(2.5F, 1)
        Me(2) = New PointVertex(-2.5F, 1)
        Me(3) = Me(0)
        Me(4) = New PointVertex(3.5F, 1)
        Me(5) = Me(1)
        Me(6) = Me(0)
        Me(7) = New PointVertex(7, 0)
        Me(8) = Me(4)

        'right pointy bit of N and E
        Me(9) = Me(4)
        Me(10) = Me(7)
        Me(11) = New PointVertex(4.5F, 0)
        Me(12) = Me(4)
        Me(13) = Me(11)
        Me(14) = New PointVertex(3.5F, -3)
        Me(15) = Me(11)
        Me(16) = New PointVertex(4.5F, -6)

        'bottom of E
        Me(17) = Me(14)
        Me(18) = New PointVertex(2.5F, -3)
        Me(19) = Me(14)
        Me(20) = Me(16)
        Me(21) = Me(18)

        'top of E
        Me(22) = Me(16)
        Me(23) = New PointVertex(-4.5F, -6)
        Me(24) = New PointVertex(-2.5F, -3)
        Me(25) = Me(18)
        Me(26) = Me(23)

        'left, top, and flat of E
        Me(27) = New PointVertex(-3.5F, -3)
        Me(28) = Me(24)
        Me(29) = Me(23)
        Me(30) = New PointVertex(-4.5F, 0)
        Me(31) = Me(27)
        Me(32) = Me(23)
        Me(33) = New PointVertex(-3.5F, 1)
        Me(34) = Me(27)
        Me(35) = Me(30)

        'left pointy bit of N and W
        Me(36) = Me(33)
        Me(37) = Me(30)
        Me(38) = New PointVertex(-7, 0)
        Me(39) = Me(0)
        Me(40) = Me(33)
        Me(41) = Me(38)
        Me(42) = Me(0)
        Me(43) = Me(2)
        Me(44) = Me(33)
        Me(45) = Me(2)

        'S
        Me(46) = Me(1)
        Me(47) = New PointVertex(2.5F, -2)
        Me(48) = New PointVertex(-2.5F, 0)
        Me(49) = Me(18)
        Me(50) = Me(24)

        makeReady()
    End Sub

    ''' <summary>
    ''' Three vertices per triangle: 51 \ 3 = 17 triangles.
    ''' </summary>
    Protected Overrides Function getPrimitiveCount(ByVal segment As SegmentedVertexBuffer.SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As System.Int32
        Return segment.numVerticies \ 3
    End Function

    Protected Overrides Function getPrimitiveType(ByVal segment As SegmentedVertexBuffer.SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Microsoft.DirectX.Direct3D.PrimitiveType
        Return Direct3D.PrimitiveType.TriangleList
    End Function

    Protected Overrides Sub prepareDevice(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal drawMode As ExtendedVertexBuffer.DrawModes)
        ' Order matters because each Multiply appends. The glyph is scaled by 50 first, then
        ' tilted, then moved, so the tilt turns it about its own centre rather than about the view
        ' centre.
        Dim x As Matrix = matrix.Identity()
        With m_provider
            Dim translation As Matrix
            x.Multiply(Matrix.Scaling(50, 50, 1.0F))
            x.Multiply(matrix.RotationYawPitchRoll(0, degrees2Rads(.pitch), degrees2Rads(.roll)))

            Dim halfWidth, halfHeight As Single

            ' Takes a margin of 50 units off each edge. The scaled glyph reaches at most 25 from
            ' its centre (7/14 * 50 and 6/12 * 50), so it stays inside. With halfWidth 400 and
            ' halfHeight 300, TopRight moves it to (350, 250).
            halfWidth = .halfWidth - 50
            halfHeight = .halfHeight - 50

            Select Case .position
                Case Positions.Top
                    translation = matrix.Translation(0, halfHeight, 0)
                Case Positions.TopRight
                    translation = matrix.Translation(halfWidth, halfHeight, 0)
                Case Positions.Right
                    translation = matrix.Translation(halfWidth, 0, 0)
                Case Positions.BottomRight
                    translation = matrix.Translation(halfWidth, -halfHeight, 0)
                Case Positions.Bottom
                    translation = matrix.Translation(0, -halfHeight, 0)
                Case Positions.BottomLeft
                    translation = matrix.Translation(-halfWidth, -halfHeight, 0)
                Case Positions.Left
                    translation = matrix.Translation(-halfWidth, 0, 0)
                Case Positions.TopLeft
                    translation = matrix.Translation(-halfWidth, halfHeight, 0)
            End Select

            x.Multiply(translation)
        End With
        ' Replaces the world transform for this buffer. Lighting is turned off so the black
        ' diffuse color is drawn as is.
        device.Transform.World = x

        device.RenderState.Lighting = False
    End Sub

    Protected Overrides ReadOnly Property vertexFormat() As Direct3D.VertexFormats
        Get
            Return PointVertex.format
        End Get
    End Property

    Protected Overrides ReadOnly Property vertexType() As System.Type
        Get
            Return GetType(PointVertex)
        End Get
    End Property

    ''' <summary>
    ''' Divides design coordinates by 14 and 12 so the glyph spans -0.5 to 0.5 both ways; for
    ''' example, x 7 gives 0.5 and y 6 gives 0.5. z is 0, so the compass is flat until it is
    ''' rotated.
    ''' </summary>
    Private Structure PointVertex
        Sub New(ByVal x As Single, ByVal y As Single)
            Me.x = x / 14
            Me.y = y / 12
            z = 0
            color = System.Drawing.Color.Black.ToArgb
        End Sub

        Public Const format As Direct3D.VertexFormats = Direct3D.VertexFormats.Diffuse Or Direct3D.VertexFormats.Position
        Public x, y, z As Single
        Public color As Integer
    End Structure

End Class

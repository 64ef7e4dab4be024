' Draws a wireframe box around the terrain as a 16-vertex line list. rebuild takes the four corner
' points of the PointBuffer grid, lays a rectangle below the lowest height, and adds four vertical
' edges up to the corner heights. Each pair of consecutive vertices is one line, so
' getPrimitiveCount halves the vertex count. Lighting is switched off before drawing, and draw
' does nothing while visible is False.
Imports Microsoft.DirectX.Direct3D

Public Class BoxFrame
    Inherits SegmentedVertexBuffer
    Private m_visible As Boolean = True

    Public Property visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal Value As Boolean)
            m_visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Vertex layout handed to Direct3D: the field order x, y, z, then color matches the Position
    ''' plus Diffuse format. Positions pass through GlobalDimensioner.scalePoint, and every vertex
    ''' is black.
    ''' </summary>
    Public Structure VertexPoint

        Public Sub New(ByVal pos As PointStream.Point3D)
            With GlobalDimensioner.scalePoint(pos)
                x = .x
                y = .y
                z = .z
            End With
            color = System.Drawing.Color.Black.ToArgb
        End Sub

        ''' <summary>
        ''' Keeps the point's x and y but replaces its height; the bottom rectangle is built this
        ''' way.
        ''' </summary>
        Public Sub New(ByVal pos As PointStream.Point3D, ByVal zOverride As Single)
            Me.New(New PointStream.Point3D(pos.x, pos.y, zOverride))
        End Sub

        Public Const format As VertexFormats = VertexFormats.Diffuse Or VertexFormats.Position
        Public x, y, z As Single
        Public color As Integer
    End Structure

    Sub New(ByVal points As PointBuffer, ByVal device As Device)
        MyBase.New(16, device)
        rebuild(points)
    End Sub

    Public Sub rebuild(ByVal points As PointBuffer)
        Dim nw As PointStream.Point3D = points.point(0, 0)
        Dim sw As PointStream.Point3D = points.point(0, points.numColumns - 1)
        Dim ne As PointStream.Point3D = points.point(points.numRows - 1, 0)
        Dim se As PointStream.Point3D = points.point(points.numRows - 1, points.numColumns - 1)
        ' The floor sits 10% of the height range under zMin. For example, zMin 100 and zMax 300
        ' give 100 - 20 = 80.
        Dim low As Single = points.zMin - ((points.zMax - points.zMin) * 0.1F)

        numVerticies = 16

        'bottom
        Me(0) = New VertexPoint(nw, low)
        Me(1) = New VertexPoint(sw, low)
        ' Pairs (0,1), (2,3), (4,5) and (6,7) are the four bottom edges. Shared corners are
        ' repeated because a line list does not reuse vertices between lines.
        Me(2) = Me(1)
        Me(3) = New VertexPoint(se, low)
        Me(4) = Me(3)
        Me(5) = New VertexPoint(ne, low)
        Me(6) = Me(5)
        Me(7) = Me(0)

        'top
        Me(8) = New VertexPoint(nw)
        Me(9) = Me(0)
        Me(10) = New VertexPoint(sw)
        Me(11) = Me(1)

        Me(12) = New VertexPoint(se)
        Me(13) = Me(3)
        Me(14) = New VertexPoint(ne)
        Me(15) = Me(5)

        makeReady()
    End Sub

    Protected Overrides Function getPrimitiveCount(ByVal segment As SegmentedVertexBuffer.SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As System.Int32
        Return segment.numVerticies \ 2
    End Function

    Protected Overrides Function getPrimitiveType(ByVal segment As SegmentedVertexBuffer.SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As PrimitiveType
        Return PrimitiveType.LineList
    End Function

    Protected Overrides Sub prepareDevice(ByVal device As Device, ByVal drawMode As ExtendedVertexBuffer.DrawModes)
        device.RenderState.Lighting = False
    End Sub

    Protected Overrides ReadOnly Property vertexFormat() As VertexFormats
        Get
            Return VertexPoint.format
        End Get
    End Property

    Protected Overrides ReadOnly Property vertexType() As System.Type
        Get
            Return GetType(VertexPoint)
        End Get
    End Property

    Public Overrides Sub draw(ByVal device As Device, ByVal mode As ExtendedVertexBuffer.DrawModes)
        If m_visible Then
            MyBase.draw(device, mode)
        End If
    End Sub

End Class

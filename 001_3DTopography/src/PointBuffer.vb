' Turns a gridded height stream into a textured, lit Direct3D surface. The constructor drains an
' OrthogonalPointStream into a row-by-column height array with row y and column x tables, records
' the z range, sets a default colorer and the texture, and registers the buffer with
' GlobalDimensioner. build must then be called: it makes two triangles per grid cell from the
' stored heights, read back through the PointField accessors, and hands the vertices to the base
' buffer. The overrides below supply primitive type, count and device state for each draw mode. A
' new colorer shows only after the next build, while the lighting control is applied in
' prepareDevice.
Imports System.Drawing.Drawing2D
Imports TwoDGeom
Imports Microsoft.DirectX.Direct3D

Public Class PointBuffer : Inherits SegmentedVertexBuffer : Implements DimensionedElement3D, PointField
    ''' <summary>
    ''' The flags name position, normal, diffuse colour and one texture coordinate set; Direct3D
    ''' expects fixed-function vertex fields in that order, so PointVertex's fields must stay laid
    ''' out the same way.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse Or VertexFormats.Texture1
    Protected Structure PointVertex
        Public x, y, z, nx, ny, nz As Single
        Public color As Integer
        Public tu As Single, tv As Single
        ''' <summary>
        ''' Position and both neighbours pass through GlobalDimensioner.scalePoint, so the stored
        ''' vertex is in scaled space. The normal is the cross product of the two scaled neighbour
        ''' positions, each shifted by 0.5 in x and y, and is not normalised here. The colour is
        ''' packed with ToArgb into the Integer field.
        ''' </summary>
        Sub New(ByVal position As PointStream.Point3D, ByVal northPos As PointStream.Point3D, ByVal westPos As PointStream.Point3D, ByVal color As System.Drawing.Color, ByVal texturePos As System.Drawing.PointF)
            Dim tp As PointStream.Point3D = GlobalDimensioner.scalePoint(position)
            x = tp.x
            y = tp.y
            z = tp.z
            Dim tnorthPos As PointStream.Point3D = GlobalDimensioner.scalePoint(northPos)
            Dim north As New Microsoft.DirectX.Vector3(tnorthPos.x + 0.5F, tnorthPos.y + 0.5F, tnorthPos.z)
            Dim twestPos As PointStream.Point3D = GlobalDimensioner.scalePoint(westPos)
            Dim west As New Microsoft.DirectX.Vector3(twestPos.x + 0.5F, twestPos.y + 0.5F, twestPos.z)

            Dim norm As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.Cross(north, west)
            nx = norm.X
            ny = norm.Y
            nz = norm.Z
            Me.color = color.ToArgb()
            tu = texturePos.X
            tv = texturePos.Y
        End Sub
    End Structure
    ''' <summary>
    ''' The x and y bounds come from the stream's region. The z bounds come from every point read,
    ''' including points later overwritten in the same cell, and stay 0 if the stream yields no
    ''' points.
    ''' </summary>
    Private m_xMin, m_xMax, m_yMin, m_yMax, m_zMin, m_zMax As Single
    Private m_numRows, m_numCols As Integer
    Private m_lights As LightingControl
    ''' <summary>
    ''' Heights are indexed (row, column). A cell that no stream point maps to keeps 0, and when two
    ''' points map to one cell the later one wins.
    ''' </summary>
    Private m_data(,) As Single
    Private m_rowY As Single(), m_colX As Single()
    Private m_colorer As Colorer
    Private m_texture As GeoTexture.GeoTexture
    ''' <summary>
    ''' Needs at least two rows and two columns so that build has a cell to triangulate. The stream
    ''' is read once, until nextPoint returns Nothing, and each point is snapped to a row and column
    ''' by the stream's own y2NearestRow and x2NearestCol.
    ''' </summary>
    Public Sub New(ByVal fromStream As OrthogonalPointStream, ByVal renderer As Renderer, Optional ByVal nTriangles As Integer = 40)
        MyBase.New(6 * nTriangles, renderer.device)
        If fromStream Is Nothing Or renderer Is Nothing Then Throw New ArgumentNullException()
        If fromStream.numRows < 2 Or fromStream.numCols < 2 Then Throw New ArgumentOutOfRangeException()
        With fromStream
            Dim tregion As TwoDGeom.Rectangle = .region
            m_xMin = tregion.left
            m_xMax = tregion.right
            m_yMin = tregion.bottom
            m_yMax = tregion.top
            m_numCols = .numCols
            m_numRows = .numRows
            ReDim m_data(.numRows, .numCols) '+1 on each
            ReDim m_rowY(.numRows)
            ReDim m_colX(.numCols)
            Dim thisRow As Integer, thisCol As Integer, thisPoint As PointStream.Point3D
            Dim firstPoint As Boolean = True
            For thisRow = 0 To .numRows - 1
                m_rowY(thisRow) = .row2Y(thisRow)
            Next
            For thisCol = 0 To .numCols - 1
                m_colX(thisCol) = .col2X(thisCol)
            Next
            Do
                thisPoint = .nextPoint
                If thisPoint Is Nothing = False Then
                    m_data(.y2NearestRow(thisPoint.y), .x2NearestCol(thisPoint.x)) = thisPoint.z
                    If firstPoint = True Then
                        m_zMin = thisPoint.z
                        m_zMax = m_zMin
                        firstPoint = False
                    Else
                        If thisPoint.z < m_zMin Then m_zMin = thisPoint.z
                        If thisPoint.z > m_zMax Then m_zMax = thisPoint.z
                    End If
                End If
            Loop Until thisPoint Is Nothing
        End With
        m_colorer = New SolidColorer

        ' The texture spans the same rectangle as the grid, taking left, top, right and bottom as
        ' xMin, yMax, xMax and yMin, and is loaded from texture.bmp in the program's folder.
        m_texture = New GeoTexture.GeoTexture(m_xMin, m_yMax, m_xMax, m_yMin, renderer.maximumTextureSize, renderer.device, New GeoTexture.TextureLoader.IntermediateLoader(IO.Path.Combine(Compatibility.VB6.Support.GetPath, "texture.bmp")))
        ' Registration comes last, once the region and z range that this buffer reports through
        ' DimensionedElement3D are set.
        GlobalDimensioner.addElement(Me)
    End Sub
    ''' <summary>
    ''' Fills the buffer with two triangles (six vertices) for each grid cell, each vertex scaled,
    ''' lit from its north and west neighbours, coloured by the colorer and placed on the texture,
    ''' then uploads it.
    ''' </summary>
    Public Sub build()
        ' Each of the (rows - 1) x (columns - 1) cells gets six vertices; a 20 x 20 grid gives 6 x
        ' 19 x 19 = 2166, drawn as 722 triangles.
        numVerticies = 6 * (m_numRows - 1) * (m_numCols - 1)
        Dim index As Integer = 0
        For row As Integer = 0 To m_numRows - 2
            For col As Integer = 0 To m_numCols - 2
                ' The two triangles per cell are (col,row),(col+1,row),(col,row+1) and
                ' (col+1,row),(col+1,row+1),(col,row+1); Point's X carries the column and Y the
                ' row.
                For Each corner As Point In New Point() {New Point(col, row), New Point(col + 1, row), New Point(col, row + 1), _
                                                         New Point(col + 1, row), New Point(col + 1, row + 1), New Point(col, row + 1)}
                    Dim p As PointStream.Point3D = point(corner.Y, corner.X)
                    ' The north neighbour is the next row, clamped to the last row, and the west
                    ' neighbour is the previous column, clamped to 0. Texture u runs 0 to 1 from
                    ' xMin to xMax, and v runs 0 to 1 from yMax down to yMin, so a point at (xMin,
                    ' yMax) gets texture (0, 0).
                    Me(index) = New PointVertex(p, point(Math.Min(corner.Y + 1, m_numRows - 1), corner.X), point(corner.Y, Math.Max(corner.X - 1, 0)), _
                                                m_colorer.getColor(Me, p), New PointF((p.x - m_xMin) / (m_xMax - m_xMin), (m_yMax - p.y) / (m_yMax - m_yMin)))
                    index += 1
                Next
            Next
        Next
        makeReady()
    End Sub
    Public ReadOnly Property geoTexture() As GeoTexture.GeoTexture
        Get
            Return m_texture
        End Get
    End Property
    Public Property lightingControl() As LightingControl
        Get
            Return m_lights
        End Get
        Set(ByVal Value As LightingControl)
            m_lights = Value
        End Set
    End Property

    ''' <summary>
    ''' In wireframe, a cell's six vertices become three lines that pair consecutive vertices:
    ''' (col,row)-(col+1,row), (col,row+1)-(col+1,row) and (col+1,row+1)-(col,row+1). Any other mode
    ''' returns 0.
    ''' </summary>
    Protected Overrides Function getPrimitiveCount(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Integer
        Select Case drawMode
            Case ExtendedVertexBuffer.DrawModes.Normal : Return segment.numVerticies \ 3
            Case ExtendedVertexBuffer.DrawModes.Wireframe : Return segment.numVerticies \ 2
            Case ExtendedVertexBuffer.DrawModes.Verticies : Return segment.numVerticies
        End Select
    End Function
    Protected Overrides Function getPrimitiveType(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Microsoft.DirectX.Direct3D.PrimitiveType
        Select Case drawMode
            Case ExtendedVertexBuffer.DrawModes.Normal : Return PrimitiveType.TriangleList
            Case ExtendedVertexBuffer.DrawModes.Wireframe : Return PrimitiveType.LineList
            Case ExtendedVertexBuffer.DrawModes.Verticies : Return PrimitiveType.PointList
        End Select
    End Function
    ''' <summary>
    ''' Lights are set only when a LightingControl has been assigned. Culling is off so that both
    ''' sides of the surface draw, whatever the winding of each cell's triangles.
    ''' </summary>
    Protected Overrides Sub prepareDevice(ByVal device As Device, ByVal drawMode As ExtendedVertexBuffer.DrawModes)
        If m_lights Is Nothing = False Then m_lights.setupLights(device)
        device.SetTexture(0, m_texture.texture)
        device.RenderState.CullMode = Cull.None
    End Sub
    Protected Overrides ReadOnly Property vertexFormat() As VertexFormats
        Get
            Return Format
        End Get
    End Property

    Protected Overrides ReadOnly Property vertexType() As System.Type
        Get
            Return GetType(PointVertex)
        End Get
    End Property
    ''' <summary>
    ''' Setting Nothing falls back to a new SolidColorer, so build never calls getColor on Nothing.
    ''' </summary>
    Public Property colorer() As Colorer
        Get
            Return m_colorer
        End Get
        Set(ByVal v As Colorer)
            If v Is Nothing Then
                m_colorer = New SolidColorer
            Else
                m_colorer = v
            End If
        End Set
    End Property

    Public ReadOnly Property numRows() As Integer Implements PointField.numRows
        Get
            Return m_numRows
        End Get
    End Property
    Public ReadOnly Property numColumns() As Integer Implements PointField.numColumns
        Get
            Return m_numCols
        End Get
    End Property
    ''' <summary>
    ''' Bounds are checked against numRows, not against the array length, which is one larger.
    ''' </summary>
    Public ReadOnly Property rowY(ByVal row As Integer) As Single Implements PointField.rowY
        Get
            If row < 0 Or row >= m_numRows Then Throw New ArgumentOutOfRangeException()
            Return m_rowY(row)
        End Get
    End Property

    Public ReadOnly Property colX(ByVal col As Integer) As Single Implements PointField.colX
        Get
            If col < 0 Or col >= m_numCols Then Throw New ArgumentOutOfRangeException()
            Return m_colX(col)
        End Get
    End Property

    Public ReadOnly Property region() As TwoDGeom.Rectangle
        Get
            Return TwoDGeom.Rectangle.fromLTRB(m_xMin, m_yMax, m_xMax, m_yMin)
        End Get
    End Property

    ''' <summary>
    ''' Each call returns a new Point3D built from the column's x, the row's y and the stored cell
    ''' height, not the stream's original x and y.
    ''' </summary>
    Public ReadOnly Property point(ByVal row As Integer, ByVal col As Integer) As PointStream.Point3D Implements PointField.point
        Get
            If row < 0 Or row >= m_numRows Or col < 0 Or col >= m_numCols Then Throw New ArgumentOutOfRangeException()
            Return New PointStream.Point3D(m_colX(col), m_rowY(row), m_data(row, col))
        End Get
    End Property

    Public ReadOnly Property xyDimensions() As TwoDGeom.Rectangle Implements DimensionedElement.xyDimensions
        Get
            Return TwoDGeom.Rectangle.fromLTRB(m_xMin, m_yMax, m_xMax, m_yMin)
        End Get
    End Property

    Public ReadOnly Property zMax() As Single Implements DimensionedElement3D.zMax
        Get
            Return m_zMax
        End Get
    End Property

    Public ReadOnly Property zMin() As Single Implements DimensionedElement3D.zMin
        Get
            Return m_zMin
        End Get
    End Property
End Class

' Provides the point sources the renderer reads. RandomPointStream holds a regular grid over a
' rectangle and maps between row and column indices and y and x, leaving nextPoint to its
' subclasses: FlatPointStream yields a constant height and BasicRandomPointStream yields random
' heights, both row by row. GRDPointStream reads the same kind of grid from a text file whose
' header starts with DSAA, streaming one value per nextPoint call and closing the file at the end.
' CompletelyRandomPointStream scatters points anywhere in a region and implements only
' PointStream, so it cannot be passed where an OrthogonalPointStream is required.
Imports TwoDGeom

Public MustInherit Class RandomPointStream : Implements OrthogonalPointStream
    Private m_extent As Rectangle
    Private m_zMin As Single, m_zMax As Single
    Private m_rows As Integer, m_cols As Integer
    Private m_curRow As Integer, m_curCol As Integer
    Private m_colWidth As Single, m_rowHeight As Single

    Public MustOverride Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
    ''' <summary>
    ''' The grid shown when no file is loaded: 20 x 20 points over 0..100 in x and y, heights 0 to 100.
    ''' </summary>
    Sub New()
        Me.New(Rectangle.fromLTRB(0, 100, 100, 0), 0, 100, 20, 20)
    End Sub
    ''' <summary>
    ''' Spacing is the extent divided by the count, so column c sits at left + c * width / numCols
    ''' and the last column stops one spacing short of right. The default 0..100 grid with 20
    ''' columns has x at 0, 5 and so on up to 95.
    ''' </summary>
    Sub New(ByVal extent As Rectangle, ByVal zMin As Single, ByVal zMax As Single, ByVal numRows As Integer, ByVal numCols As Integer)
        If zMax < zMin Or numRows <= 0 Or numCols <= 0 Then Throw New ArgumentOutOfRangeException()
        m_extent = extent
        m_zMin = zMin
        m_zMax = zMax
        m_rows = numRows
        m_cols = numCols
        m_colWidth = m_extent.width / m_cols
        m_rowHeight = m_extent.height / m_rows
    End Sub
    Public ReadOnly Property zMin() As Single
        Get
            Return m_zMin
        End Get
    End Property

    Public ReadOnly Property zMax() As Single
        Get
            Return m_zMax
        End Get
    End Property

    Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
        Get
            Return m_extent
        End Get
    End Property

    Public Function col2X(ByVal col As Integer) As Single Implements OrthogonalPointStream.col2X
        If col < 0 Or col >= m_cols Then Throw New ArgumentOutOfRangeException()
        Return m_extent.left + col * m_colWidth
    End Function

    Public ReadOnly Property numCols() As Integer Implements OrthogonalPointStream.numCols
        Get
            Return m_cols
        End Get
    End Property

    Public ReadOnly Property numRows() As Integer Implements OrthogonalPointStream.numRows
        Get
            Return m_rows
        End Get
    End Property

    Public Function row2Y(ByVal row As Integer) As Single Implements OrthogonalPointStream.row2Y
        If row < 0 Or row >= m_rows Then Throw New ArgumentOutOfRangeException()
        ' Row 0 is at the bottom of the extent, and rows climb upward in y.
        Return m_extent.bottom + row * m_rowHeight
    End Function

    Public Function x2NearestCol(ByVal x As Single) As Integer Implements OrthogonalPointStream.x2NearestCol
        If x < m_extent.left Or x > m_extent.right Then Throw New ArgumentOutOfRangeException()
        ' The Single quotient converts to Integer with round-half-to-even. With a spacing of 5, x
        ' = 12.5 gives 2.5 and so column 2, while x = 17.5 gives 3.5 and so column 4.
        Return (x - m_extent.left) / m_colWidth
    End Function

    Public Function y2NearestRow(ByVal y As Single) As Integer Implements OrthogonalPointStream.y2NearestRow
        If y < m_extent.bottom Or y > m_extent.top Then Throw New ArgumentOutOfRangeException()
        Return (y - m_extent.bottom) / m_rowHeight
    End Function
End Class
Public Class FlatPointStream : Inherits RandomPointStream
    Private m_curRow As Integer, m_curCol As Integer
    Public Overrides Function nextPoint() As PointStream.Point3D
        ' Walks the columns fastest, then the rows, with every height 1. Once the last row is
        ' done, every further call returns Nothing.
        If m_curRow >= numRows Then Return Nothing
        nextPoint = New PointStream.Point3D(col2X(m_curCol), row2Y(m_curRow), 1)
        m_curCol += 1
        If m_curCol >= numCols Then
            m_curCol = 0
            m_curRow += 1
        End If
    End Function

End Class
Public Class BasicRandomPointStream : Inherits RandomPointStream
    Private m_curRow As Integer, m_curCol As Integer
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal extent As Rectangle, ByVal zMin As Single, ByVal zMax As Single, ByVal numRows As Integer, ByVal numCols As Integer)
        MyBase.new(extent, zMin, zMax, numRows, numCols)
    End Sub
    Public Overrides Function nextPoint() As PointStream.Point3D
        If m_curRow >= numRows Then Return Nothing
        ' Rnd returns a value in [0, 1), so heights fall from zMin up to, but not including, zMax.
        nextPoint = New PointStream.Point3D(col2X(m_curCol), row2Y(m_curRow), zMin + Rnd() * (zMax - zMin))
        m_curCol += 1
        If m_curCol >= numCols Then
            m_curCol = 0
            m_curRow += 1
        End If
    End Function
End Class

Public Class GRDPointStream : Implements OrthogonalPointStream
    Private m_stream As IO.BinaryReader, m_rows As Integer, m_cols As Integer, m_minX As Single, m_maxX As Single, m_minY As Single, m_maxY As Single, m_minZ As Single, m_maxZ As Single, m_colWidth As Single, m_rowHeight As Single
    Private m_curCol As Integer, m_curRow As Integer
    ''' <summary>
    ''' The header is read as whitespace-separated tokens: DSAA, columns, rows, x min and max, y min
    ''' and max, then z min and max. Numeric tokens convert implicitly from String, so a non-numeric
    ''' token throws; any failure closes the reader before rethrowing.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        m_stream = New IO.BinaryReader(New IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read))
        Try
            If getNext() <> "DSAA" Then Throw New ArgumentException
            m_cols = getNext()
            m_rows = getNext()
            m_minX = getNext()
            m_maxX = getNext()
            m_minY = getNext()
            m_maxY = getNext()
            m_minZ = getNext()
            m_maxZ = getNext()
        Catch
            m_stream.Close()
            Throw
        End Try
        ' The header's x and y ranges are those of the first and last nodes: 0 to 100 over 11
        ' columns gives x at 0, 10, up to 100.
        m_colWidth = (m_maxX - m_minX) / (m_cols - 1)
        m_rowHeight = (m_maxY - m_minY) / (m_rows - 1)
    End Sub

    ''' <summary>
    ''' zMin and maxZ report the header's z range, not the values actually read.
    ''' </summary>
    Public ReadOnly Property zMin() As Single
        Get
            Return m_minZ
        End Get
    End Property

    Public ReadOnly Property maxZ() As Single
        Get
            Return m_maxZ
        End Get
    End Property

    Public Function col2X(ByVal col As Integer) As Single Implements OrthogonalPointStream.col2X
        If col < 0 Or col >= m_cols Then Throw New ArgumentOutOfRangeException()
        Return m_minX + col * m_colWidth
    End Function

    Public ReadOnly Property numCols() As Integer Implements OrthogonalPointStream.numCols
        Get
            Return m_cols
        End Get
    End Property

    Public ReadOnly Property numRows() As Integer Implements OrthogonalPointStream.numRows
        Get
            Return m_rows
        End Get
    End Property

    Public Function row2Y(ByVal row As Integer) As Single Implements OrthogonalPointStream.row2Y
        If row < 0 Or row >= m_rows Then Throw New ArgumentOutOfRangeException()
        Return m_minY + row * m_rowHeight
    End Function

    Public Function x2NearestCol(ByVal x As Single) As Integer Implements OrthogonalPointStream.x2NearestCol
        If x < m_minX Or x > m_maxX Then Throw New ArgumentOutOfRangeException()
        ' Rounds like RandomPointStream: halves go to even, and x equal to maxX gives numCols - 1.
        Return CType((x - m_minX) / m_colWidth, Integer)
    End Function

    Public Function y2NearestRow(ByVal y As Single) As Integer Implements OrthogonalPointStream.y2NearestRow
        If y < m_minY Or y > m_maxY Then Throw New ArgumentOutOfRangeException()
        Return CType((y - m_minY) / m_rowHeight, Integer)
    End Function

    Public Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
        ' Values follow the header row by row from minY upward, with columns changing fastest, and
        ' each token is converted to Single.
        If m_stream Is Nothing Then Return Nothing
        nextPoint = New PointStream.Point3D(col2X(m_curCol), row2Y(m_curRow), getNext)
        m_curCol += 1
        If m_curCol >= m_cols Then
            m_curRow += 1
            m_curCol = 0
        End If
        ' After the last value the reader is closed and dropped, so later calls return Nothing.
        ' Close throws when getNext has already dropped the reader at end of file, and the empty
        ' Catch absorbs that.
        If m_curRow >= m_rows Then
            Try
                m_stream.Close()
            Catch
            Finally
                m_stream = Nothing
            End Try
        End If
    End Function

    Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
        Get
            Return Rectangle.fromLTRB(m_minX, m_maxY, m_maxX, m_minY)
        End Get
    End Property

    ''' <summary>
    ''' Spaces, tabs and line breaks separate tokens. Reaching end of file ends the current token
    ''' and drops the reader.
    ''' </summary>
    Private Function getNext() As String
        ' An end of file while skipping leading whitespace is not caught here and reaches the
        ' caller as EndOfStreamException.
        Dim tChar As Char = " "
        Do
            tChar = m_stream.ReadChar
        Loop Until Not Char.IsWhiteSpace(tChar)
        getNext = tChar
        ' The whitespace that ends a token is appended too and is removed by the Trim below. Input
        ' of two spaces, then 12.5 and a line break, skips the spaces, gathers 12.5 with the break
        ' and returns 12.5.
        Do
            Try
                tChar = m_stream.ReadChar
                getNext += tChar
            Catch e As IO.EndOfStreamException
                Try
                    m_stream.Close()
                Catch
                Finally
                    m_stream = Nothing
                End Try
                Exit Do
            End Try
        Loop Until Char.IsWhiteSpace(tChar)
        getNext = getNext.Trim
    End Function
End Class

Public Class CompletelyRandomPointStream : Implements PointStream
    Private m_region As Rectangle
    Private m_numPoints As Integer, m_curPoint As Integer
    Private m_zMin As Single, m_zMax As Single
    ''' <summary>
    ''' Points lie on no grid, and their count is fixed up front. A numPoints below 1 or a zMax
    ''' below zMin throws ArgumentException.
    ''' </summary>
    Public Sub New(ByVal region As Rectangle, Optional ByVal numPoints As Integer = 400, Optional ByVal zMin As Single = 0, Optional ByVal zMax As Single = 100)
        If numPoints < 1 Or zMax < zMin Then Throw New ArgumentException
        m_region = region
        m_numPoints = numPoints
        m_zMin = zMin
        m_zMax = zMax
    End Sub
    Public Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
        If m_curPoint >= m_numPoints Then Return Nothing
        ' Each coordinate comes from its own Rnd draw and is uniform: x in [left, left + width), y
        ' in [bottom, bottom + height) and z in [zMin, zMax).
        Dim tpoint As New PointStream.Point3D(m_region.left + Rnd() * m_region.width, m_region.bottom + Rnd() * m_region.height, m_zMin + Rnd() * (m_zMax - m_zMin))
        m_curPoint += 1
        Return tpoint
    End Function

    Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
        Get
            Return m_region
        End Get
    End Property
End Class

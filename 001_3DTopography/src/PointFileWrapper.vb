' Loads a cloud of 3D sample points into a square grid of buckets and colours any query point by
' the sample nearest to it in x and y, leaving the colour choice to another Colorer. The
' constructor drains a PointStream, records the z range and calls setupField to bucket the points.
' getColor asks getClosestPoint, which uses buildClosestArray to collect the nearest sample of
' each non-empty bucket in growing rings and then picks the nearest of those. The nested Stream
' class replays the stored points bucket by bucket.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports TwoDGeom.gFunctions
Imports System.Collections.Generic
Imports System.Drawing

Public Class PointFileWrapper
    Implements Colorer

    ''' <summary>
    ''' Bucket of the sample points that fall in one grid cell.
    ''' </summary>
    Private Class GridSquare

        Public Sub New()
            m_points = New ArrayList
        End Sub

        Default Public ReadOnly Property point(ByVal index As Int32) As PointStream.Point3D
            Get
                Return CType(m_points.Item(index), PointStream.Point3D)
            End Get
        End Property

        Public ReadOnly Property numPoints() As Int32
            Get
                Return m_points.Count
            End Get
        End Property

        Public Sub addPoint(ByVal point As PointStream.Point3D)
            m_points.Add(point)
        End Sub

        ''' <summary>
        ''' Linear scan by planar distance only, ignoring z; on a tie the earlier point is kept
        ''' because the comparison is strict.
        ''' </summary>
        Public Function getClosest(ByVal point As PointStream.Point3D) As PointStream.Point3D
            If Me.numPoints = 0 Then Throw New InvalidOperationException
            Dim closest As PointStream.Point3D
            Dim firstTime As Boolean = True
            Dim currentDistance, smallestDistance As Single

            For Each pt As PointStream.Point3D In m_points

                currentDistance = CSng(Math.Sqrt((point.x - pt.x) ^ 2 + (point.y - pt.y) ^ 2))
                If firstTime Or (currentDistance < smallestDistance) Then

                    smallestDistance = currentDistance
                    closest = pt
                    firstTime = False

                End If
            Next pt

            Return closest
        End Function

        Private m_points As ArrayList
    End Class

    Public Sub New(ByVal stream As PointStream, ByVal colorer As Colorer)
        If stream Is Nothing Or colorer Is Nothing Then Throw New ArgumentNullException
        Dim point As PointStream.Point3D
        Dim first As Boolean = True
        Dim points As New ArrayList

        ' Reads until nextPoint returns Nothing, seeding zMin and zMax from the first point.
        Do
            point = stream.nextPoint
            If Not (point Is Nothing) Then
                If first Then
                    m_zMin = point.z
                    m_zMax = point.z
                    first = False
                Else
                    If point.z < m_zMin Then m_zMin = point.z
                    If point.z > m_zMax Then m_zMax = point.z
                End If
                points.Add(point)
            End If
        Loop While Not (point Is Nothing)

        If points.Count = 0 Then Throw New ArgumentException

        m_region = stream.region
        m_colorer = colorer

        setupField(points)

        'Clean up memory.
        points.Clear() 'This may not be necessary, because the list goes out of scope.
        GC.Collect()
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

    ''' <summary>
    ''' Points outside the stream's region are white; inside, the wrapped colorer receives the
    ''' nearest sample, so its z decides the colour, and no buffer is passed.
    ''' </summary>
    Public Function getColor(ByVal points As PointBuffer, ByVal point As PointStream.Point3D) As Color Implements Colorer.getColor
        If Not m_region.contains(point.xy) Then
            Return Color.White
        End If

        Return m_colorer.getColor(Nothing, Me.getClosestPoint(point))
    End Function

    ''' <summary>
    ''' Allocated with inclusive bounds, so it has one more row and column than m_rows and m_cols;
    ''' only indices below those counts hold buckets.
    ''' </summary>
    Private m_pts(,) As GridSquare
    Private m_rows, m_cols As Int32
    Private m_rowHeight, m_colWidth As Single
    Private m_region As TwoDGeom.Rectangle
    ''' <summary>
    ''' Scratch list of per-bucket nearest points filled by buildClosestArray, with m_numClosest as
    ''' its count.
    ''' </summary>
    Private m_closest() As PointStream.Point3D
    Private m_numClosest As Int32

    Private m_zMin, m_zMax As Single
    Private m_colorer As Colorer

    Private Sub setupField(ByVal points As ArrayList)
        ' Aims for about two points per cell: 200 points give Sqrt(100) = 10, a 10 by 10 grid; one
        ' point gives CInt(0.707) = 1, so the grid always has at least one cell.
        Dim cellLength As Int32 = CInt(Math.Sqrt(points.Count / 2))
        m_rows = cellLength
        m_cols = cellLength
        ReDim m_pts(m_rows, m_cols)

        ReDim m_closest(m_rows * m_cols)

        m_rowHeight = m_region.height / m_rows
        m_colWidth = m_region.width / m_cols

        For row As Int32 = 0 To m_rows - 1
            For col As Int32 = 0 To m_cols - 1
                m_pts(row, col) = New GridSquare
            Next col
        Next row

        Dim rowIndex, colIndex As Int32
        For Each point As PointStream.Point3D In points
            ' Int floors the offset from the region's bottom-left corner into a cell index; points
            ' outside the region are clamped into the edge cells.
            rowIndex = CInt(Int((point.y - m_region.bottom) / m_rowHeight))
            If rowIndex < 0 Then rowIndex = 0
            If rowIndex >= m_rows Then rowIndex = m_rows - 1
            colIndex = CInt(Int((point.x - m_region.left) / m_colWidth))
            If colIndex < 0 Then colIndex = 0
            If colIndex >= m_cols Then colIndex = m_cols - 1
            m_pts(rowIndex, colIndex).addPoint(point)
        Next point
    End Sub

    Private Function getClosestPoint(ByVal point As PointStream.Point3D) As PointStream.Point3D
        Dim row, col As Int32

        ' CInt rounds rather than floors, so row and col name the grid corner nearest the point:
        ' with a row height of 10, an offset of 14 gives row 1 and 16 gives row 2. A radius-1 ring
        ' then covers the four cells that meet at that corner.
        row = CInt((point.y - m_region.bottom) / m_rowHeight)
        col = CInt((point.x - m_region.left) / m_colWidth)

        If row < 0 Then row = 0
        ' Clamped to m_rows and m_cols, not one less, because the ring reaches one index below and
        ' clamps its own upper edges.
        If row > m_rows Then row = m_rows
        If col < 0 Then col = 0
        If col > m_cols Then col = m_cols

        buildClosestArray(row, col, point)

        If m_numClosest = 1 Then Return m_closest(0)

        Dim closest As PointStream.Point3D
        Dim distance As Single
        Dim largestDist As Single

        ' largestDist holds the smallest distance found so far, seeded from the first candidate.
        With m_closest(0)
            largestDist = CSng(Math.Sqrt((point.x - .x) ^ 2 + (point.y - .y) ^ 2))
            closest = m_closest(0)
        End With

        For i As Int32 = 1 To m_numClosest - 1
            With m_closest(i)
                distance = CSng(Math.Sqrt((point.x - .x) ^ 2 + (point.y - .y) ^ 2))
            End With

            If distance < largestDist Then
                largestDist = distance
                closest = m_closest(i)
            End If
        Next i

        Return closest
    End Function

    ''' <summary>
    ''' Without a radius, it clears the candidate count and tries radius 1, 2, 3 and so on until a
    ''' ring yields a candidate. With a radius, it walks the border of the cells from col - radius
    ''' to col + radius - 1 and row - radius to row + radius - 1, clamped to the grid.
    ''' </summary>
    Private Sub buildClosestArray(ByVal row As Int32, ByVal col As Int32, _
            ByVal pt As PointStream.Point3D, Optional ByVal radius As Int32 = -1)

        If radius = -1 Then
            Dim rad As Int32 = 1
            m_numClosest = 0
            Do
                buildClosestArray(row, col, pt, rad)
                rad += 1
            Loop While m_numClosest = 0

            Exit Sub
        End If

        Dim left As Int32 = col - radius
        Dim right As Int32 = col + radius - 1
        Dim bottom As Int32 = row - radius
        Dim top As Int32 = row + radius - 1

        If left < 0 Then left = 0
        If right >= m_cols Then right = m_cols - 1
        If bottom < 0 Then bottom = 0
        If top >= m_rows Then top = m_rows - 1

        'If the radius is really small, be safe and make sure we at least
        'grab the point(s) in the current grid square.
        If left = right And bottom = top Then
            If m_pts(bottom, left).numPoints <> 0 Then
                addClosest(m_pts(bottom, left), pt)
            End If
            Exit Sub
        End If

        ' Each side starts one cell past where the previous side ended, so in a 2 by 2 block each
        ' of the four corners is visited by exactly one side.
        Dim x, y As Int32

        'As we are dealing with integer indices (and many areas might
        'not be rectangular, even after the edge capping), we will
        'go clockwise around the square for each side.

        'Top
        For x = left To right - 1
            If m_pts(top, x).numPoints <> 0 Then
                addClosest(m_pts(top, x), pt)
            End If
        Next x
        'Right
        For y = bottom + 1 To top
            If m_pts(y, right).numPoints <> 0 Then
                addClosest(m_pts(y, right), pt)
            End If
        Next y
        'Bottom
        For x = left + 1 To right
            If m_pts(bottom, x).numPoints <> 0 Then
                addClosest(m_pts(bottom, x), pt)
            End If
        Next x
        'Left
        For y = bottom To top - 1
            If m_pts(y, left).numPoints <> 0 Then
                addClosest(m_pts(y, left), pt)
            End If
        Next y
    End Sub

    Private Sub addClosest(ByVal grid As GridSquare, ByVal point As PointStream.Point3D)
        ' Appends the cell's nearest point; the count carries over across the ring calls of one
        ' search.
        m_closest(m_numClosest) = grid.getClosest(point)
        m_numClosest += 1
    End Sub

    ''' <summary>
    ''' Replays the stored points cell by cell in row-major order, and within a cell in the order
    ''' they were added, returning Nothing once all rows are done; reset starts over. Points come
    ''' out grouped by cell rather than in the order they were read.
    ''' </summary>
    Public Class Stream

        Implements PointStream

        Public Sub New(ByVal wrapper As PointFileWrapper)
            If wrapper Is Nothing Then Throw New ArgumentNullException
            m_wrapper = wrapper
        End Sub

        Public Function nextPoint() As PointStream.Point3D Implements PointStream.nextPoint
            With m_wrapper
                If m_curRow >= .m_rows Then Return Nothing
                ' Squares that hold no point are passed over.
                Do While .m_pts(m_curRow, m_curCol).numPoints = 0
                    m_curCol += 1
                    ' Going past the last column moves to the next row; running out of rows ends
                    ' the stream.
                    If m_curCol >= .m_cols Then
                        m_curCol = 0
                        m_curRow += 1
                        If m_curRow >= .m_rows Then Return Nothing
                    End If
                Loop
                Dim pt As PointStream.Point3D = .m_pts(m_curRow, m_curCol).point(m_curPoint)
                m_curPoint += 1
                ' This cell is finished, so move on; empty cells are skipped on the next call.
                If m_curPoint >= .m_pts(m_curRow, m_curCol).numPoints Then
                    m_curPoint = 0
                    m_curCol += 1
                    If m_curCol >= .m_cols Then
                        m_curCol = 0
                        m_curRow += 1
                    End If
                End If
                Return pt
            End With
        End Function

        Public ReadOnly Property region() As TwoDGeom.Rectangle Implements PointStream.region
            Get
                Return m_wrapper.m_region
            End Get
        End Property

        Public Sub reset()
            m_curRow = 0
            m_curCol = 0
            m_curPoint = 0
        End Sub

        Private m_wrapper As PointFileWrapper
        Private m_curRow, m_curCol, m_curPoint As Int32
    End Class
End Class

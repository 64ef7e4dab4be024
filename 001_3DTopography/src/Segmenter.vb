Imports Microsoft.DirectX

''' <summary>
''' Implementations return Nothing, not an empty array, when a line yields no segments.
''' </summary>
Public Interface Segmenter
    ''' <summary>
    ''' Creates 3D Line Segments
    ''' </summary>
    ''' <param name="segment">Line segment to process</param>
    ''' <param name="pointField">Point Grid to snap to</param>
    ''' <remarks>Should return Nothing if the method has no results</remarks>
    Function segmentLine(ByVal segment As TwoDGeom.LineSegment, ByVal pointField As PointField) As LineSegment3D()

#Region "Support Classes"
    ''' <summary>
    ''' Immutable pair of 3D endpoints.
    ''' </summary>
    Class LineSegment3D
        Private m_p1 As PointStream.Point3D
        Private m_p2 As PointStream.Point3D

        Public Sub New(ByVal p1 As PointStream.Point3D, ByVal p2 As PointStream.Point3D)
            m_p1 = p1
            m_p2 = p2
        End Sub

        Public ReadOnly Property p1() As PointStream.Point3D
            Get
                Return m_p1
            End Get
        End Property

        Public ReadOnly Property p2() As PointStream.Point3D
            Get
                Return m_p2
            End Get
        End Property
    End Class
#End Region
End Interface

''' <summary>
''' Clips a 2D line against every grid cell. Each clipped piece is lifted to that cell's highest
''' corner elevation, so the result is flat within a cell.
''' </summary>
Public Class SimpleSegmenter
    Implements Segmenter

    Sub New()

    End Sub

    Public Function segmentLine(ByVal segment As TwoDGeom.LineSegment, ByVal pointField As PointField) As Segmenter.LineSegment3D() Implements Segmenter.segmentLine
        Dim vals As New ArrayList ' 3D Segments

        '' Create bounding Box
        With pointField
            ' The default indexer gives the row coordinate used as y. Min and Abs keep the box
            ' valid whether rows and columns ascend or descend. The grid needs at least one
            ' row and one column.
            Dim bbox As New TwoDGeom.Rectangle(Math.Min(.colX(0), .colX(.numColumns - 1)), Math.Min(pointField(0), pointField(.numRows - 1)), _
                Math.Abs(.colX(.numColumns - 1) - .colX(0)), Math.Abs(pointField(.numRows - 1) - pointField(0)))

            If bbox.intersectsWith(segment.boundingBox) Then
                '' Create subboxes
                For i As Integer = 0 To (pointField.numRows - 2) Step 5

                    '' Determine the size of each subbox
                    Dim j As Integer = i + 5 ' subbox is 5 x 5
                    ' Clamps the last band to the final row.
                    If j >= .numRows Then j = .numRows - 1

                    '' Create Subbox (can be smaller at endcases)
                    Dim tBox As New TwoDGeom.Rectangle(bbox.x, Math.Min(pointField(i), pointField(j)), bbox.width, Math.Abs(pointField(j) - pointField(i)))

                    If tBox.intersectsWith(segment.boundingBox) Then
                        '' If subbox contains (intersects) the segment, then we want to handle it
                        For m As Integer = i To j - 1
                            '' Set up the square
                            For n As Integer = 0 To pointField.numColumns - 2 ' box (m,n) to (m+1,n+1) as the standard

                                '' Created defined square
                                Dim s As New GridSquare(pointField, m, m + 1, n, n + 1)

                                '' See if our segments overlap with it
                                Dim r As Segmenter.LineSegment3D = s.getContainedPortion(segment)
                                '' if the length of the intersect is nonzero, then we have a useful line to save
                                If r IsNot Nothing Then vals.Add(r)
                            Next
                        Next
                    End If
                Next
            End If
        End With

        '' Output Handler
        If vals.Count = 0 Then Return Nothing '' We do not want an exception sent out
        Return CType(vals.ToArray(GetType(Segmenter.LineSegment3D)), Segmenter.LineSegment3D())
    End Function


#Region "Support Classes & Structures"
    Private Structure GridSquare
        Private m_left As Single ' minimum x
        Private m_top As Single ' maximum y
        Private m_right As Single ' maximum x
        Private m_bottom As Single 'minimum y
        Private m_elv As Single ' elevation (z)

        Public Sub New(ByVal points As PointField, ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer)
            m_left = Math.Min(points.colX(minCol), points.colX(maxCol))
            m_top = Math.Max(points(minRow), points(maxRow))
            m_right = Math.Max(points.colX(minCol), points.colX(maxCol))
            m_bottom = Math.Min(points(minRow), points(maxRow))

            Dim z1 As Single = points.point(minRow, minCol).z
            Dim z2 As Single = points.point(minRow, maxCol).z
            Dim z3 As Single = points.point(maxRow, minCol).z
            Dim z4 As Single = points.point(maxRow, maxCol).z

            ' No interpolation is done; the cell takes its highest corner. For example,
            ' corners 3, 5, 4 and 7 give 7.
            m_elv = Math.Max(Math.Max(z1, z2), Math.Max(z3, z4))
        End Sub

        Public Function getContainedPortion(ByVal segment As TwoDGeom.LineSegment) As Segmenter.LineSegment3D
            ' The cell rectangle is built from its bottom-left to top-right diagonal.
            Dim s As New TwoDGeom.LineSegment(m_left, m_bottom, m_right, m_top)
            Dim r As New TwoDGeom.Rectangle(s)

            ' Any exception from the clip is treated as no overlap and returns Nothing.
            Try
                Dim v As TwoDGeom.LineSegment = TwoDGeom.LineSegment.getContainedSubsegment(r, segment)

                Return New Segmenter.LineSegment3D(New _3DTopography.PointStream.Point3D(v.p1, m_elv), New _3DTopography.PointStream.Point3D(v.p2, m_elv))
            Catch
                Return Nothing
            End Try
        End Function
    End Structure
#End Region

End Class

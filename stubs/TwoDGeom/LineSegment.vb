' Stand-in for the TwoDGeom library's LineSegment (an outside geometry library that can't be had):
' a segment between two map points, and its clipping against a Rectangle.
Public Class LineSegment
    Private m_p1 As PointF, m_p2 As PointF

    Public Sub New(ByVal p1 As PointF, ByVal p2 As PointF)
        m_p1 = p1
        m_p2 = p2
    End Sub

    Public Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        Me.New(New PointF(x1, y1), New PointF(x2, y2))
    End Sub

    Public ReadOnly Property p1() As PointF
        Get
            Return m_p1
        End Get
    End Property
    Public ReadOnly Property p2() As PointF
        Get
            Return m_p2
        End Get
    End Property

    Public ReadOnly Property boundingBox() As Rectangle
        Get
            Return New Rectangle(Me)
        End Get
    End Property

    ''' <summary>
    ''' The part of segment that lies inside rect (Liang-Barsky clipping). Throws
    ''' ArgumentException when no part of a positive length lies inside.
    ''' </summary>
    Public Shared Function getContainedSubsegment(ByVal rect As Rectangle, ByVal segment As LineSegment) As LineSegment
        Dim dx As Single = segment.p2.X - segment.p1.X, dy As Single = segment.p2.Y - segment.p1.Y
        Dim t0 As Single = 0, t1 As Single = 1
        Dim p() As Single = {-dx, dx, -dy, dy}
        Dim q() As Single = {segment.p1.X - rect.left, rect.right - segment.p1.X, segment.p1.Y - rect.bottom, rect.top - segment.p1.Y}
        For i As Integer = 0 To 3
            If p(i) = 0 Then
                If q(i) < 0 Then Throw New ArgumentException("The segment lies outside the rectangle.")
            Else
                Dim t As Single = q(i) / p(i)
                If p(i) < 0 Then
                    If t > t0 Then t0 = t
                Else
                    If t < t1 Then t1 = t
                End If
            End If
        Next
        If t0 >= t1 Then Throw New ArgumentException("The segment lies outside the rectangle.")
        Return New LineSegment(segment.p1.X + t0 * dx, segment.p1.Y + t0 * dy, segment.p1.X + t1 * dx, segment.p1.Y + t1 * dy)
    End Function
End Class

' Produces numLines random polylines inside a rectangle, then Nothing. Each line starts from two
' random points and gains more until it reaches a random point count, and the Protected
' Overridable helpers let subclasses change how points and counts are drawn.
Option Strict Off

Public Class RandomLineStream
    Implements LineStream

    Private m_region As TwoDGeom.Rectangle

    Private m_numLines As Integer
    Private m_curLine As Integer

    Private m_minLinePoints As Integer
    Private m_maxLinePoints As Integer

    Private m_random As New Random()

    Public Sub New(ByVal region As TwoDGeom.Rectangle, ByVal numLines As Integer, ByVal minLinePoints As Integer, ByVal maxLinePoints As Integer)
        If minLinePoints < 2 Or maxLinePoints < minLinePoints Then Throw New System.ArgumentOutOfRangeException
        m_region = region
        m_numLines = numLines
        m_minLinePoints = minLinePoints
        m_maxLinePoints = maxLinePoints
    End Sub

    Public ReadOnly Property region() As TwoDGeom.Rectangle
        Get
            Return m_region
        End Get
    End Property
    Public ReadOnly Property minLinePoints() As Integer
        Get
            Return m_minLinePoints
        End Get
    End Property
    Public ReadOnly Property maxLinePoints() As Integer
        Get
            Return m_maxLinePoints
        End Get
    End Property

    Public Function getNext() As LineStream.Line Implements LineStream.getNext
        If m_curLine >= m_numLines Then Return Nothing
        m_curLine += 1
        Return getRandomLine()
    End Function

    Protected Overridable Function getRandomLine() As LineStream.Line
        Dim p1 As System.Drawing.PointF = getRandomPoint()
        Dim p2 As System.Drawing.PointF = getRandomPoint()
        Dim line As New LineStream.Line(p1, p2)

        ' The two constructor points are already counted, so a count of 5 adds three more.
        Dim numPoints As Integer = getRandomNumPoints() - 2
        For i As Integer = 0 To numPoints - 1
            line.addPoint(getRandomPoint)
        Next

        Return line
    End Function
    Protected Overridable Function getRandomPoint() As System.Drawing.PointF
        ' Rnd returns values from 0 up to but not including 1, so x spans left to left + width and
        ' y spans bottom to bottom + height.
        Dim point As New System.Drawing.PointF(m_region.left + Rnd() * m_region.width, m_region.bottom + Rnd() * m_region.height)
        Return point
    End Function
    Protected Overridable Function getRandomNumPoints() As Integer
        ' Random.Next excludes its upper bound, so counts run from minLinePoints to maxLinePoints
        ' - 1, and equal bounds return minLinePoints.
        Return m_random.Next(m_minLinePoints, m_maxLinePoints)
    End Function
End Class

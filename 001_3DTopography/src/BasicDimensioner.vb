Imports TwoDGeom
Imports Point3D = _3DTopography.PointStream.Point3D

''' <summary>
''' Accumulates the union of every xy rectangle and z range it is given. Points inside those
''' extents map to x and y in -0.5..0.5 and z in 0..1.
''' </summary>
Public Class BasicDimensioner
    Implements Dimensioner

#Region "Fields"
    'track whether we've set the dimensions
    Private m_dimensionsProvided As Boolean
    Private m_zProvided As Boolean

    'x y range of data
    Private m_xyDimensions As Rectangle

    'z range of data
    Private m_zLow As Single
    Private m_zHigh As Single

    'x y square
    Private m_xySquare As Rectangle
#End Region

#Region "Methods"
    Public Sub addDimensions(ByVal rect As Rectangle) _
        Implements Dimensioner.addDimensions

        If m_dimensionsProvided Then
            'modify stored rectangle if the new one is bigger in any way
            If rect.right > m_xyDimensions.right Then setRight(rect.right)
            If rect.left < m_xyDimensions.left Then setLeft(rect.left)
            ' Top holds the larger y here, so the box grows when top rises or bottom falls.
            If rect.top > m_xyDimensions.top Then setTop(rect.top)
            If rect.bottom < m_xyDimensions.bottom Then setBottom(rect.bottom)
        Else
            'store the rectangle bounds
            m_xyDimensions = rect
            m_dimensionsProvided = True
        End If

        'make square
        makeSquare()
    End Sub

    Public Sub addZDimensions(ByVal zMin As Single, ByVal zMax As Single) _
        Implements Dimensioner.addZDimensions

        ' Equal values are accepted and give a flat z range.
        If zMax < zMin Then Throw New ArgumentOutOfRangeException()

        If m_zProvided Then
            'modify stored min and max if we have been passed values that go beyond
            If zMin < m_zLow Then m_zLow = zMin
            If zMax > m_zHigh Then m_zHigh = zMax
        Else
            'store the min and max
            m_zLow = zMin
            m_zHigh = zMax
            m_zProvided = True
        End If

    End Sub

    ''' <summary>
    ''' Only the flags are cleared; the next add call overwrites the stored bounds instead of
    ''' merging with them.
    ''' </summary>
    Public Sub reset() Implements Dimensioner.reset
        m_dimensionsProvided = False
        m_zProvided = False
    End Sub

    Public Function scalePoint(ByVal point As Point3D) As Point3D _
        Implements Dimensioner.scalePoint

        ' Both an xy rectangle and a z range must have been supplied since the last reset.
        If Not (m_zProvided) Or Not (m_dimensionsProvided) Then Throw New InvalidOperationException()

        'scale against the square
        Dim sx As Single = (point.x - m_xySquare.left) / m_xySquare.width
        ' Bottom is the low y, so y runs upward from the square's lower edge.
        Dim sy As Single = (point.y - m_xySquare.bottom) / m_xySquare.height
        Dim sz As Single = If(m_zHigh = m_zLow, 0, (point.z - m_zLow) / (m_zHigh - m_zLow))

        'center
        sx -= 0.5F
        ' Centring puts the square's middle at the origin, while z stays 0 at zLow and 1 at
        ' zHigh.
        sy -= 0.5F

        Return New Point3D(sx, sy, sz)
    End Function
#End Region

#Region "Private methods"
    Private Sub setRight(ByVal newVal As Single)
        m_xyDimensions = Rectangle.fromLTRB(m_xyDimensions.left, m_xyDimensions.top, newVal, m_xyDimensions.bottom)
    End Sub

    Private Sub setLeft(ByVal newVal As Single)
        m_xyDimensions = Rectangle.fromLTRB(newVal, m_xyDimensions.top, m_xyDimensions.right, m_xyDimensions.bottom)
    End Sub

    Private Sub setTop(ByVal newVal As Single)
        m_xyDimensions = Rectangle.fromLTRB(m_xyDimensions.left, newVal, m_xyDimensions.right, m_xyDimensions.bottom)
    End Sub

    Private Sub setBottom(ByVal newVal As Single)
        m_xyDimensions = Rectangle.fromLTRB(m_xyDimensions.left, m_xyDimensions.top, m_xyDimensions.right, newVal)
    End Sub

    ''' <summary>
    ''' Keeps the longer side and widens the shorter one about its centre, so x and y share one
    ''' scale and the map is not stretched. E.g. left 0, right 10, bottom 0, top 4 gives y from
    ''' -3 to 7.
    ''' </summary>
    Private Sub makeSquare()
        'set so that the larger dimension in 2d is == 1, smaller = min/max
        Dim yMin As Single
        Dim xMin As Single
        Dim xMax As Single
        Dim yMax As Single

        If (m_xyDimensions.width > m_xyDimensions.height) Then
            'make the y square
            'keeps the xmin/xmax
            xMin = m_xyDimensions.left
            xMax = m_xyDimensions.right

            'middle of y
            yMax = m_xyDimensions.bottom + (m_xyDimensions.height / 2.0F)
            yMin = yMax - (m_xyDimensions.width / 2.0F)
            yMax = yMax + (m_xyDimensions.width / 2.0F)
        Else
            'middle of x
            xMax = m_xyDimensions.left + (m_xyDimensions.width / 2.0F)
            xMin = xMax - (m_xyDimensions.height / 2.0F)
            xMax = xMax + (m_xyDimensions.height / 2.0F)

            'keeps the ymin/ymax
            yMin = m_xyDimensions.bottom
            yMax = m_xyDimensions.top
        End If

        ' Arguments are left, top, right, bottom, with top as the larger y.
        m_xySquare = Rectangle.fromLTRB(xMin, yMax, xMax, yMin)
    End Sub
#End Region
End Class

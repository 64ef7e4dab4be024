' Stand-in for the TwoDGeom library's Rectangle (an outside geometry library that can't be had):
' an axis-aligned rectangle in map coordinates with Y pointing up, so top >= bottom.
' New(x, y, width, height) takes the lower-left corner; fromLTRB takes the four edges.
<Serializable()> _
Public Class Rectangle
    Private m_left As Single, m_bottom As Single, m_width As Single, m_height As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
        m_left = x
        m_bottom = y
        m_width = width
        m_height = height
    End Sub

    ''' <summary>The bounding box of a segment.</summary>
    Public Sub New(ByVal segment As LineSegment)
        Me.New(Math.Min(segment.p1.X, segment.p2.X), Math.Min(segment.p1.Y, segment.p2.Y), _
               Math.Abs(segment.p2.X - segment.p1.X), Math.Abs(segment.p2.Y - segment.p1.Y))
    End Sub

    Public Shared Function fromLTRB(ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single) As Rectangle
        Return New Rectangle(left, bottom, right - left, top - bottom)
    End Function

    Public ReadOnly Property x() As Single
        Get
            Return m_left
        End Get
    End Property
    Public ReadOnly Property left() As Single
        Get
            Return m_left
        End Get
    End Property
    Public ReadOnly Property bottom() As Single
        Get
            Return m_bottom
        End Get
    End Property
    Public ReadOnly Property right() As Single
        Get
            Return m_left + m_width
        End Get
    End Property
    Public ReadOnly Property top() As Single
        Get
            Return m_bottom + m_height
        End Get
    End Property
    Public ReadOnly Property width() As Single
        Get
            Return m_width
        End Get
    End Property
    Public ReadOnly Property height() As Single
        Get
            Return m_height
        End Get
    End Property

    ''' <summary>True when the point lies inside or on the edge.</summary>
    Public Function contains(ByVal point As PointF) As Boolean
        Return point.X >= left And point.X <= right And point.Y >= bottom And point.Y <= top
    End Function

    ''' <summary>True when the whole of the other rectangle lies inside this one (edges included).</summary>
    Public Function contains(ByVal other As Rectangle) As Boolean
        Return other.left >= left And other.right <= right And other.bottom >= bottom And other.top <= top
    End Function

    ''' <summary>True when the two rectangles share any point (touching edges count).</summary>
    Public Function intersectsWith(ByVal other As Rectangle) As Boolean
        Return other.left <= right And other.right >= left And other.bottom <= top And other.top >= bottom
    End Function
End Class

''' <summary>
''' Draws dash-dot-dot lines as one member of the LineStyleBase family, and makes new instances of
''' itself either with default settings or from a saved snapshot. Both drawing methods build a
''' throwaway pen from the inherited color and thickness. They pass the dash offset from one call to
''' the next through m_lastOffset.
''' </summary>
Public Class DashDotDottedLineStyle
    Inherits LineStyleBase


    Public Sub New()
        MyBase.New()
    End Sub

#Region "Implementations"
    Public Overloads Overrides Sub drawLine(ByVal g As Graphics, _
                                            ByVal p1 As PointF, _
                                            ByVal p2 As PointF)
        ' The pen width is thickness divided by transformScale(g): a thickness of 4 with a scale
        ' of 2 gives a pen 2 units wide in g's coordinates.
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.DashDotDot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLine(p, p1, p2)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub
    Protected Overrides ReadOnly Property styleName() As String
        Get
            Return "Dash-Dot-Dot"
        End Get
    End Property

    Public Overloads Overrides Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.DashDotDot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLines(p, points)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub

    Public Overloads Overrides Function procreate() As LineStyle
        Return New DashDotDottedLineStyle
    End Function

    Public Overloads Overrides Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        If snapshot Is Nothing Then Throw New ArgumentNullException
        If Not TypeOf snapshot Is LineStyleBase.Snapshot Then Throw New ArgumentException

        Dim line As New DashDotDottedLineStyle
        DirectCast(snapshot, LineStyleBase.Snapshot).applyTo(line)
        Return line
    End Function

    ' The type object associated with this class
    Protected Overrides ReadOnly Property subclassType() As System.Type
        Get
            Return Me.GetType
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The dash offset kept between draw calls. A value of -1 means no offset has been stored yet,
    ''' so the pen keeps its default offset.
    ''' </summary>
    Private m_lastOffset As Single = -1

End Class

''' <summary>
''' Draws dotted lines for the LineStyleBase family and creates new instances of itself. Each draw
''' builds a pen whose width is the inherited thickness divided by transformScale(g) and sets the
''' Dot pattern. It threads the dash offset through m_lastOffset, so each call on the same instance
''' starts from the offset stored by the call before it.
''' </summary>
Public Class DottedLineStyle
    Inherits LineStyleBase


    Public Sub New()
        MyBase.New()
    End Sub

#Region "Implementations"
    Public Overloads Overrides Sub drawLine(ByVal g As Graphics, _
                                            ByVal p1 As PointF, _
                                            ByVal p2 As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.Dot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLine(p, p1, p2)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub
    Protected Overrides ReadOnly Property styleName() As String
        Get
            Return "Dot"
        End Get
    End Property

    ''' <summary>
    ''' Draws the points as one connected polyline, so the dot pattern runs on across the joints
    ''' instead of restarting at each segment as separate drawLine calls would.
    ''' </summary>
    Public Overloads Overrides Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.Dot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLines(p, points)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub

    Public Overloads Overrides Function procreate() As LineStyle
        Return New DottedLineStyle
    End Function

    Public Overloads Overrides Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        If snapshot Is Nothing Then Throw New ArgumentNullException
        If Not TypeOf snapshot Is LineStyleBase.Snapshot Then Throw New ArgumentException

        ' Starts from a default instance, then lets the snapshot overwrite its saved state.
        Dim line As New DottedLineStyle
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

    Private m_lastOffset As Single = -1

End Class

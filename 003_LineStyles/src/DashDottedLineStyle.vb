''' <summary>
''' Renders dash-dot lines for the LineStyleBase family and makes copies of itself on request. Each
''' draw makes a new pen from the inherited color and thickness and disposes it right after, so
''' changes to those settings show on the next call. m_lastOffset hands the dash offset from each
''' draw to the next.
''' </summary>
Public Class DashDottedLineStyle
    Inherits LineStyleBase


    Public Sub New()
        MyBase.New()
    End Sub

#Region "Implementations"
    Public Overloads Overrides Sub drawLine(ByVal g As Graphics, _
                                            ByVal p1 As PointF, _
                                            ByVal p2 As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.DashDot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLine(p, p1, p2)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub
    Protected Overrides ReadOnly Property styleName() As String
        Get
            Return "Dash-Dot"
        End Get
    End Property

    Public Overloads Overrides Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.DashDot
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLines(p, points)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub

    Public Overloads Overrides Function procreate() As LineStyle
        Return New DashDottedLineStyle
    End Function

    Public Overloads Overrides Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        If snapshot Is Nothing Then Throw New ArgumentNullException
        ' Only LineStyleBase snapshots provide applyTo, so any other Snapshot implementation is
        ' refused. The new line starts with m_lastOffset at -1, because applyTo is defined in the
        ' base class and cannot reach this class's private field.
        If Not TypeOf snapshot Is LineStyleBase.Snapshot Then Throw New ArgumentException

        Dim line As New DashDottedLineStyle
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

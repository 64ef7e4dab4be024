''' <summary>
''' Draws plain dashed lines as one member of the LineStyleBase family and can produce new copies of
''' itself. drawLine and drawLines follow the same steps: build a pen from the inherited color and
''' scaled thickness, set the dash pattern, reuse the offset stored by the previous call, draw, then
''' store the offset and dispose the pen.
''' </summary>
Public Class DashedLineStyle
    Inherits LineStyleBase


    Public Sub New()
        MyBase.New()
    End Sub

#Region "Implementations"
    Public Overloads Overrides Sub drawLine(ByVal g As Graphics, _
                                            ByVal p1 As PointF, _
                                            ByVal p2 As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.Dash
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLine(p, p1, p2)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub
    Protected Overrides ReadOnly Property styleName() As String
        Get
            Return "Dash"
        End Get
    End Property

    Public Overloads Overrides Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        p.DashStyle = Drawing2D.DashStyle.Dash
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLines(p, points)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Returns a new instance with the constructor's defaults; the settings of this instance are
    ''' not carried over.
    ''' </summary>
    Public Overloads Overrides Function procreate() As LineStyle
        Return New DashedLineStyle
    End Function

    Public Overloads Overrides Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        If snapshot Is Nothing Then Throw New ArgumentNullException
        If Not TypeOf snapshot Is LineStyleBase.Snapshot Then Throw New ArgumentException

        Dim line As New DashedLineStyle
        DirectCast(snapshot, LineStyleBase.Snapshot).applyTo(line)
        Return line
    End Function

    ' The type object associated with this class
    Protected Overrides ReadOnly Property subclassType() As System.Type
        Get
            ' Me.GetType gives the runtime type, so a class derived from this one reports its own
            ' type rather than DashedLineStyle.
            Return Me.GetType
        End Get
    End Property
#End Region

    Private m_lastOffset As Single = -1

End Class

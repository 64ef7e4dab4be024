''' <summary>
''' Draws solid lines for the LineStyleBase family and can create new instances of itself, either
''' with defaults or from a snapshot. It follows the same steps as the dashed styles but never sets
''' a DashStyle, so the pen stays solid.
''' </summary>
Public Class NormalLineStyle
    Inherits LineStyleBase


    Public Sub New()
        MyBase.New()
    End Sub

#Region "Implementations"
    Public Overloads Overrides Sub drawLine(ByVal g As Graphics, _
                                            ByVal p1 As PointF, _
                                            ByVal p2 As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        ' The pen keeps the default solid DashStyle, so this carried-over offset does not change
        ' how the line looks.
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLine(p, p1, p2)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub


    Protected Overrides ReadOnly Property styleName() As String
        Get
            Return "Normal"
        End Get
    End Property

    Public Overloads Overrides Sub drawLines(ByVal g As Graphics, ByVal points() As PointF)
        Dim p As New Pen(color, thickness / transformScale(g))
        If m_lastOffset <> -1 Then p.DashOffset = m_lastOffset

        g.DrawLines(p, points)

        m_lastOffset = p.DashOffset
        p.Dispose()
    End Sub

    Public Overloads Overrides Function procreate() As LineStyle
        Return New NormalLineStyle
    End Function

    Public Overloads Overrides Function procreate(ByVal snapshot As LineStyle.Snapshot) As LineStyle
        ' A null snapshot raises ArgumentNullException, and a snapshot from another Snapshot
        ' implementation raises ArgumentException, before any instance is made.
        If snapshot Is Nothing Then Throw New ArgumentNullException
        If Not TypeOf snapshot Is LineStyleBase.Snapshot Then Throw New ArgumentException

        Dim line As New NormalLineStyle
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

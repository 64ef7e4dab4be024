' Defines a source of 3D points as a bounding region plus nextPoint. Every implementation in this
' program returns one point per call and Nothing once it is exhausted. Point3D is the immutable,
' serializable point those sources yield.
Imports System.Drawing

Public Interface PointStream
    ReadOnly Property region() As TwoDGeom.Rectangle
    Function nextPoint() As PointStream.Point3D

    <Serializable()> _
    Class Point3D
        Private m_x As Single, m_y As Single, m_z As Single
        Sub New(ByVal basePoint As PointF, ByVal z As Single)
            m_x = basePoint.X
            m_y = basePoint.Y
            m_z = z
        End Sub
        Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            m_x = x
            m_y = y
            m_z = z
        End Sub
        Public ReadOnly Property x() As Single
            Get
                Return m_x
            End Get
        End Property
        Public ReadOnly Property y() As Single
            Get
                Return m_y
            End Get
        End Property
        Public ReadOnly Property z() As Single
            Get
                Return m_z
            End Get
        End Property
        Public ReadOnly Property xy() As PointF
            Get
                Return New PointF(m_x, m_y)
            End Get
        End Property
    End Class
End Interface

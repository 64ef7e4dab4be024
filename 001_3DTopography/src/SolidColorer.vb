' Implements Colorer by ignoring both the buffer and the point and returning one stored color.
' That color is black unless set by the constructor or the color property.
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' colors all points with a single color (black by default).
''' </summary>
''' <remarks></remarks>
Public Class SolidColorer
    Implements Colorer

    Private m_color As Color = Color.black

    Sub New()
    End Sub

    Sub New(ByVal color As Color)
        m_color = color
    End Sub

    Public Property color() As System.Drawing.Color
        Get
            Return m_color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_color = value
        End Set
    End Property

    ''' <summary>
    ''' Every point gets the same value.
    ''' </summary>
    Public Function getColor(ByVal points As PointBuffer, ByVal point As PointStream.Point3D) As System.Drawing.Color Implements Colorer.getColor
        Return m_color
    End Function

End Class

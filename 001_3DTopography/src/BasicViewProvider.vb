' Sets up Direct3D transforms for drawing into a PictureBox, using values read from a
' ParameterProvider at the moment each method is called. setupProjection fits an orthographic box
' to the control's current size. setupView builds the world transform from scale, tilt and shift.
Imports Microsoft.DirectX, Microsoft.DirectX.Direct3D, System.Windows.Forms

Public Class BasicViewProvider
    Implements ViewProvider

    Public Interface ParameterProvider

        ReadOnly Property xShift() As Single
        ReadOnly Property yShift() As Single
        ReadOnly Property xScale() As Single
        ReadOnly Property yScale() As Single
        ReadOnly Property zScale() As Single
        ReadOnly Property pitch() As Single
        ReadOnly Property roll() As Single

    End Interface

    Private m_provider As ParameterProvider
    Private m_target As PictureBox

    Public Sub New(ByVal target As PictureBox, ByVal provider As ParameterProvider)

        ' Or checks both arguments; if either one is Nothing, the constructor throws.
        If target Is Nothing Or provider Is Nothing Then
            Throw New ArgumentNullException()
        Else
            m_target = target
            m_provider = provider
        End If

    End Sub

    Public Sub setupProjection(ByVal device As Microsoft.DirectX.Direct3D.Device) Implements ViewProvider.setupProjection
        ' The box is centred on the origin and sized in pixels, with depth from -5000 to 5000. A
        ' 400x300 control gives x from -200 to 200 and y from -150 to 150.
        device.Transform.Projection = Matrix.OrthoOffCenterLH(-m_target.Width / 2, m_target.Width / 2, -m_target.Height / 2, m_target.Height / 2, -5000, 5000)
    End Sub

    Public Sub setupView(ByVal device As Microsoft.DirectX.Direct3D.Device) Implements ViewProvider.setupView
        Dim worldMatrix As Matrix = Matrix.Identity()
        With m_provider
            ' Each Multiply post-multiplies, so points are scaled first, then rotated, then
            ' shifted. Pitch and roll are given in degrees, and yaw is always zero.
            worldMatrix.Multiply(Matrix.Scaling(.xScale, .yScale, .zScale))
            worldMatrix.Multiply(Matrix.RotationYawPitchRoll(0, Utilities.degrees2Rads(.pitch), Utilities.degrees2Rads(.roll)))
            worldMatrix.Multiply(Matrix.Translation(.xShift, .yShift, 0))
        End With
        device.Transform.World = worldMatrix
    End Sub

End Class

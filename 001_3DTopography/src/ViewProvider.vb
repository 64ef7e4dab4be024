' Sets a Direct3D device's projection and view transforms before drawing.
Imports Microsoft.DirectX.Direct3D

Public Interface ViewProvider

    Sub setupProjection(ByVal device As Device)

    Sub setupView(ByVal device As Device)

End Interface

' A vertex buffer that is created, drawn in normal, wireframe or vertex mode, and then killed.
Imports Microsoft.DirectX.Direct3D

Public Interface ExtendedVertexBuffer
    Enum DrawModes

        Normal
        Wireframe
        Verticies

    End Enum

    Sub create()
    Sub draw(ByVal device As Device, ByVal mode As DrawModes)
    Sub kill()

End Interface

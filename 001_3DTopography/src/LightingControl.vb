Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Contract for a single routine taking a Direct3D device.
''' </summary>
Public Interface LightingControl

    ''' <summary>
    ''' Each implementer decides what, if anything, to change on the device.
    ''' </summary>
    Sub setupLights(ByVal device As Device)

End Interface

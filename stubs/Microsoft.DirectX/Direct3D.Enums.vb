' Stand-in for the enumerations of Managed DirectX's Microsoft.DirectX.Direct3D (not available off
' Windows): only the members the 3-D display names, with Direct3D's values.
Namespace Direct3D

    Public Enum DeviceType
        Hardware = 1
        Reference = 2
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    <Flags()> Public Enum PresentFlag
        LockableBackBuffer = 1
    End Enum

    Public Enum DepthFormat
        D16Lockable = 70
        D32 = 71
        D15S1 = 73
        D24S8 = 75
        D24X8 = 77
        D24X4S4 = 79
        D16 = 80
        L16 = 81
        D32SingleLockable = 82
        D24SingleS8 = 83
    End Enum

    Public Enum Compare
        Never = 1
        Less = 2
        Equal = 3
        LessEqual = 4
        Greater = 5
        NotEqual = 6
        GreaterEqual = 7
        Always = 8
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    <Flags()> Public Enum VertexFormats
        Position = &H2
        Normal = &H10
        Diffuse = &H40
        Texture1 = &H100
    End Enum

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        LineStrip = 3
        TriangleList = 4
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        [WriteOnly] = 8
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
    End Enum

    Public Enum Cull
        None = 1
    End Enum

    Public Enum ColorSource
        Color1 = 1
    End Enum

    Public Enum LightType
        Directional = 3
    End Enum

End Namespace

' Stand-in for the graphics hardware test (a device probe, not rebuilt). The 3-D device here is
' the Managed DirectX stand-in (stubs/Microsoft.DirectX), a software device that is always
' present, so the test reports that acceleration or emulation is available.
Public Class HdwrAccTest

    Public ReadOnly Property HardwareAcceleration() As Boolean
        Get
            Return True
        End Get
    End Property

End Class

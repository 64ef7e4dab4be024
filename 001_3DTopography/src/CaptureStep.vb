Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' Copies whatever has already been drawn on g into a bitmap. It must run after every step
''' whose output should appear in the copy.
''' </summary>
Public Class CaptureStep
    Implements GraphicsStep

    Private m_bitmap As Bitmap

    ' Win32 declaration for transferring the contents of one GDI object to another.
    <DllImport("gdi32.dll")> _
    Private Shared Function BitBlt(ByVal hdcDest As IntPtr, _
        ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, _
        ByVal nHeight As Int32, ByVal hdcSrc As IntPtr, ByVal nXSrc As Int32, _
        ByVal nYSrc As Int32, ByVal dwRop As Int32) As Boolean
    End Function

    Public ReadOnly Property bitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property

    Public Sub render(ByVal g As Graphics, ByVal clientSize As Size) Implements GraphicsStep.render

        ' Each render replaces the bitmap returned by the bitmap property, sized to the
        ' current client area.
        Dim hGraphicsThis As IntPtr, hGraphicsChild As IntPtr
        '' Create a bitmap with a graphics context compatible with the form.
        m_bitmap = New Bitmap(clientSize.Width, clientSize.Height, g)

        '' Create a graphics object from the client device context
        '' and bitmap device contexts.
        Dim graphics1 As Graphics = Graphics.FromImage(m_bitmap)

        '' Get handles to both device contexts.
        hGraphicsThis = g.GetHdc()
        ' While an HDC is held, the Graphics that gave it cannot be used for drawing. Both
        ' handles are released at the end, before either object is used again.
        hGraphicsChild = graphics1.GetHdc()

        '' Copy the contents of the form to the bitmap.
        BitBlt(hGraphicsChild, 0, 0, clientSize.Width, _
            clientSize.Height, hGraphicsThis, 0, 0, &HCC0020)

        '' Release both device contexts.
        g.ReleaseHdc(hGraphicsThis)
        graphics1.ReleaseHdc(hGraphicsChild)
        graphics1.Dispose()
    End Sub

End Class

' Stand-in for Managed DirectX's Microsoft.DirectX.Direct3D device classes (not available off
' Windows; a renderer is not rebuilt). Device, buffers, textures, lights and states hold the data
' they are given and draw nothing; the render target is a bitmap of the window's client size, so
' 2-D drawing onto it (GetGraphics) works.
Imports System.Windows.Forms

Namespace Direct3D

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
        Public PresentFlag As PresentFlag
    End Class

    Public Class Caps
        Private m_maxWidth, m_maxHeight As Integer
        Friend Sub New(ByVal maxWidth As Integer, ByVal maxHeight As Integer)
            m_maxWidth = maxWidth
            m_maxHeight = maxHeight
        End Sub
        Public ReadOnly Property MaxTextureWidth() As Integer
            Get
                Return m_maxWidth
            End Get
        End Property
        Public ReadOnly Property MaxTextureHeight() As Integer
            Get
                Return m_maxHeight
            End Get
        End Property
    End Class

    Public NotInheritable Class Manager
        Private Sub New()
        End Sub
        ''' <summary>The stand-in device keeps textures as bitmaps of up to 1024 x 1024.</summary>
        Public Shared Function GetDeviceCaps(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Caps
            Return New Caps(1024, 1024)
        End Function
    End Class

    Public Class RenderStates
        Public Lighting As Boolean
        Public ZBufferEnable As Boolean
        Public ZBufferFunction As Compare
        Public NormalizeNormals As Boolean
        Public CullMode As Cull
        Public DiffuseMaterialSource As ColorSource
        Public AmbientMaterialSource As ColorSource
    End Class

    Public Class Transforms
        Public World As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
    End Class

    Public Class Light
        Public Type As LightType
        Public Diffuse As Color
        Public Ambient As Color
        Public Direction As Vector3
        Public Enabled As Boolean
        ''' <summary>Direct3D hands the properties to the device here; the stand-in already holds them.</summary>
        Public Sub Commit()
        End Sub
    End Class

    Public Class Lights
        Private m_lights As New Collections.Generic.Dictionary(Of Integer, Light)
        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                If Not m_lights.ContainsKey(index) Then m_lights(index) = New Light
                Return m_lights(index)
            End Get
        End Property
    End Class

    ''' <summary>A surface held as a bitmap; GetGraphics draws onto it.</summary>
    Public Class Surface
        Private m_bitmap As Bitmap
        Private m_graphics As Graphics
        Friend Sub New(ByVal size As Size)
            m_bitmap = New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height))
        End Sub
        Friend ReadOnly Property bitmap() As Bitmap
            Get
                Return m_bitmap
            End Get
        End Property
        Public Function GetGraphics() As Graphics
            m_graphics = Graphics.FromImage(m_bitmap)
            Return m_graphics
        End Function
        Public Sub ReleaseGraphics()
            If m_graphics IsNot Nothing Then m_graphics.Dispose()
            m_graphics = Nothing
        End Sub
    End Class

    ''' <summary>A texture held as the bitmap it was made from.</summary>
    Public Class Texture
        Implements IDisposable
        Private m_bitmap As Bitmap
        Public Sub New(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool)
            m_bitmap = New Bitmap(image)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_bitmap IsNot Nothing Then m_bitmap.Dispose()
            m_bitmap = Nothing
        End Sub
    End Class

    ''' <summary>A vertex buffer held as an array of the vertex type; Lock hands that array out.</summary>
    Public Class VertexBuffer
        Implements IDisposable
        Private m_data As Array
        Private m_format As VertexFormats
        ''' <summary>Raised by Direct3D when the buffer is (re)created; the stand-in never loses it.</summary>
        Public Event Created As EventHandler

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            m_data = Array.CreateInstance(typeVertexType, numVerts)
            m_format = vertexFormat
        End Sub
        Public Function Lock(ByVal offsetToLock As Integer, ByVal flags As LockFlags) As Array
            Return m_data
        End Function
        Public Sub Unlock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            m_data = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' The device: holds its states, transforms, lights, stream source and texture, clears its
    ''' render target bitmap, and draws no primitives.
    ''' </summary>
    Public Class Device
        Implements IDisposable
        Private m_window As Control
        Private m_present As PresentParameters
        Private m_target As Surface
        Private m_renderState As New RenderStates
        Private m_transform As New Transforms
        Private m_lights As New Lights
        Private m_stream As VertexBuffer
        Private m_texture As Texture
        Private m_format As VertexFormats

        Public Event DeviceReset As EventHandler

        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindowHandle As IntPtr, ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters() As PresentParameters)
            m_window = Control.FromHandle(renderWindowHandle)
            If m_window Is Nothing Then Throw New ArgumentException("No window has this handle.")
            m_present = presentationParameters(0)
        End Sub

        Public ReadOnly Property RenderState() As RenderStates
            Get
                Return m_renderState
            End Get
        End Property
        Public ReadOnly Property Transform() As Transforms
            Get
                Return m_transform
            End Get
        End Property
        Public ReadOnly Property Lights() As Lights
            Get
                Return m_lights
            End Get
        End Property
        Public Property VertexFormat() As VertexFormats
            Get
                Return m_format
            End Get
            Set(ByVal value As VertexFormats)
                m_format = value
            End Set
        End Property

        Public Sub BeginScene()
        End Sub
        Public Sub EndScene()
        End Sub
        Public Sub Present()
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) <> 0 Then
                Using g As Graphics = GetRenderTarget(0).GetGraphics()
                    g.Clear(color)
                End Using
            End If
        End Sub

        ''' <summary>The back buffer, sized to the window's client area.</summary>
        Public Function GetRenderTarget(ByVal renderTargetIndex As Integer) As Surface
            If m_target Is Nothing OrElse m_target.bitmap.Size <> m_window.ClientSize Then m_target = New Surface(m_window.ClientSize)
            Return m_target
        End Function

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            m_stream = streamData
        End Sub
        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As Texture)
            m_texture = texture
        End Sub
        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_target = Nothing
        End Sub
    End Class

End Namespace

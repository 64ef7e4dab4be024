Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Owns one Direct3D device bound to the PictureBox handle. Each paint draws the vertex buffers
''' in the order added, then the 2D graphics steps onto the render target.
''' </summary>
Public Class Renderer
    ' ****************************************************************************************
    ' Public Interface
    ' ****************************************************************************************
    Sub New(ByVal target As PictureBox, ByVal backgroundColor As Drawing.Color, ByVal provider As ViewProvider, Optional ByVal adapter As Integer = 0, Optional ByVal settings As DepthBufferSettings = Nothing, Optional ByVal forceReference As Boolean = False)
        If target Is Nothing Or provider Is Nothing Then Throw New ArgumentNullException()
        ' Passing Nothing keeps the field default: Greater compare, D16 format, depth buffer
        ' enabled.
        If settings IsNot Nothing Then m_zSettings = settings

        '' Set up Engine
        m_target = target
        m_viewProvider = provider

        Dim pp As New PresentParameters()
        pp.Windowed = True ' required
        pp.SwapEffect = SwapEffect.Discard ' required

        ' Apply Depth Buffer Settings
        m_zSettings.setupPresentParameters(pp)

        ' Lets paint obtain a GDI+ Graphics from the back buffer through GetGraphics.
        pp.PresentFlag = PresentFlag.LockableBackBuffer

        '' Create Device
        Try
            ' Jumps straight into the empty Catch, so creation falls through to the reference
            ' device.
            If forceReference Then Throw New Exception
            ' Caps are read before creation. If hardware creation then fails, the reference
            ' branch overwrites m_maxTex.
            Dim deviceCaps As Caps = Manager.GetDeviceCaps(adapter, DeviceType.Hardware)
            m_maxTex = New Size(deviceCaps.MaxTextureWidth, deviceCaps.MaxTextureHeight)
            ' Use Hardware (fastest)
            m_device = New Device(adapter, DeviceType.Hardware, target.Handle, CreateFlags.SoftwareVertexProcessing, pp)
            m_isHardware = True
        Catch
        End Try

        ' The empty Catch swallows any hardware failure, so m_device is still Nothing only
        ' when the hardware path failed.
        If m_device Is Nothing Then
            ' Use Software 
            Try
                Dim deviceCaps As Caps = Manager.GetDeviceCaps(adapter, DeviceType.Reference)
                m_maxTex = New Size(deviceCaps.MaxTextureWidth, deviceCaps.MaxTextureHeight)
                m_device = New Device(adapter, DeviceType.Reference, target.Handle, CreateFlags.SoftwareVertexProcessing, pp)
                m_isHardware = False
            Catch ex2 As Exception
                ' The reference device is the last resort. The error is shown and rethrown, so
                ' the constructor never returns without a device.
                MsgBox("The 3D Viewer application could not properly initialize the 3D engine.  This is a critical error and the program will be forced to terminate.", MsgBoxStyle.Critical, "Critical Error")
                Throw ex2
            End Try
        End If

        '' Create Device Reset Event Handler
        AddHandler m_device.DeviceReset, AddressOf deviceReset

        '' Set up Fields
        m_color = backgroundColor

        '' Call initial device reset to get base setup going
        Call deviceReset(m_device, Nothing)
    End Sub ' New

#Region " Capabilities "
    Public ReadOnly Property maximumTextureSize() As System.Drawing.Size
        Get
            Return m_maxTex
        End Get
    End Property

    Public ReadOnly Property isHardware() As Boolean
        Get
            Return m_isHardware
        End Get
    End Property
#End Region

#Region " Engine "
    Public ReadOnly Property device() As Microsoft.DirectX.Direct3D.Device
        Get
            Return m_device
        End Get
    End Property

    Public Property drawMode() As ExtendedVertexBuffer.DrawModes
        Get
            Return m_curMode
        End Get
        Set(ByVal Value As ExtendedVertexBuffer.DrawModes)
            m_curMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Duplicates are allowed and draw once per entry. ArrayList.Remove in removeDrawElement
    ''' drops only the first match.
    ''' </summary>
    Public Sub addDrawElement(ByVal element As ExtendedVertexBuffer)
        If element Is Nothing Then Throw New ArgumentNullException()
        Me.m_buffers.Add(element)
    End Sub 'addDrawElement

    Public Sub removeDrawElement(ByVal element As ExtendedVertexBuffer)
        Me.m_buffers.Remove(element)
    End Sub 'removeDrawElement

    Public Function containsElement(ByVal element As ExtendedVertexBuffer) As Boolean
        Return Me.m_buffers.Contains(element)
    End Function

    Public Sub clearDrawElements()
        Me.m_buffers.Clear()
    End Sub 'clearDrawElements

#End Region

#Region "Graphics"
    Public Sub addGraphicsStep(ByVal [step] As GraphicsStep)
        If [step] Is Nothing Then Throw New ArgumentNullException
        m_graphicsSteps.Add([step])
    End Sub

    Public Sub removeGraphicsStep(ByVal [step] As GraphicsStep)
        m_graphicsSteps.Remove([step])
    End Sub

    Public Function containsGraphicsStep(ByVal [step] As GraphicsStep) As Boolean
        Return m_graphicsSteps.Contains([step])
    End Function

    Public Sub clearGraphicsSteps()
        m_graphicsSteps.Clear()
    End Sub
#End Region

#Region " View "
    Public Property viewProvider() As ViewProvider
        Get
            Return m_viewProvider
        End Get
        Set(ByVal Value As ViewProvider)
            If Value Is Nothing Then Throw New ArgumentNullException()
            m_viewProvider = Value
        End Set
    End Property

#End Region

#Region " Paint "
    ''' <summary>
    ''' Returns False on any exception instead of throwing. The Finally block always runs
    ''' EndScene and Present and swallows their errors. justClear skips only the 3D elements,
    ''' not the graphics steps.
    ''' </summary>
    Public Function paint(ByVal mode As ExtendedVertexBuffer.DrawModes, Optional ByVal justClear As Boolean = False) As Boolean
        '' This is the primary routine
        Try
            '' Set up Render State
            Me.m_zSettings.setupRenderState(Me.m_device)

            '' Clear back buffer
            Me.m_zSettings.clear(Me.m_device, m_color)


            '' Begin Paint Process
            m_device.BeginScene()
            '' look to see if we are drawing anything
            If Not (justClear) Then
                '' Apply Depth Buffer Settings
                Me.m_zSettings.setupRenderState(m_device)
                '' Dynamically adjust View for current conditions
                m_viewProvider.setupProjection(m_device)
                m_viewProvider.setupView(m_device)

                '' Draw All Elements
                Dim e As ExtendedVertexBuffer
                ' With the depth buffer disabled, elements drawn later cover earlier ones, so
                ' the order here decides visibility.
                For Each e In m_buffers
                    Call e.draw(m_device, mode)
                Next

            End If

            '' Look to see if we have graphics
            If m_graphicsSteps.Count <> 0 Then
                'need to switch to 2D mode
                m_device.EndScene()
                ' The 3D scene is ended first, then a new scene is begun for the 2D pass on the
                ' same back buffer. The Finally block ends and presents it.
                m_device.BeginScene()

                ' ReleaseGraphics must run before the EndScene and Present in the Finally
                ' block.
                Dim surf As Surface = m_device.GetRenderTarget(0)
                Dim g As Drawing.Graphics = surf.GetGraphics

                '' Render Graphic Steps
                Dim [step] As GraphicsStep
                Try
                    For Each [step] In m_graphicsSteps
                        ' Steps receive the PictureBox size, not the back-buffer size.
                        [step].render(g, m_target.Size)
                    Next
                Finally
                    surf.ReleaseGraphics()
                End Try
            End If

            '' Finish Success
            Return True
        Catch ex As Exception

            '' Finish Failure
            Return False
        Finally
            '' End Paint Process
            Try
                '' IMPORTANT NOTE: If we call m_device.Present without having first called m_device.BeginScene() then skipped to finally if EndScene throws BeginSceneException, the next EndScene will throw EndSceneException which is easy to miss.
                '' Be very careful and check EndScene & Present when altering this Try-Catch statement.
                m_device.EndScene()
                m_device.Present()
            Catch
            End Try
        End Try
    End Function 'paint

#End Region

#Region " Reset "
    ''' <summary>
    ''' Runs once from the constructor and again on each DeviceReset raised by m_device. The
    ''' sender must be a Device.
    ''' </summary>
    Private Sub deviceReset(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dev As Device = CType(sender, Device)
    End Sub ' deviceReset

#End Region

#Region " Close "
    ''' <summary>
    ''' Afterwards paint returns False. A second kill throws NullReferenceException because
    ''' m_device is Nothing.
    ''' </summary>
    Public Sub kill()
        ' Destroy device properly
        Me.m_device.Dispose()
        m_device = Nothing
    End Sub
#End Region

    ' ****************************************************************************************
    ' Private Internals
    ' ****************************************************************************************
#Region " Engine "
    Private m_target As PictureBox
    Private m_device As Device
    Private m_adapter As Integer

    Private m_curMode As ExtendedVertexBuffer.DrawModes = ExtendedVertexBuffer.DrawModes.Normal
    Private m_buffers As New ArrayList

    'arraylist of graphics steps
    Private m_graphicsSteps As New ArrayList

    Private m_color As Color

#End Region

#Region " View "
    Private m_viewProvider As ViewProvider
#End Region

#Region " Capabilities "
    Private m_isHardware As Boolean
    Private m_maxTex As Size
#End Region

#Region "Depth Buffer"
    ''' <summary>
    ''' Used whenever the constructor receives Nothing for settings.
    ''' </summary>
    Private m_zSettings As DepthBufferSettings = New DepthBufferSettings(Compare.Greater, DepthFormat.D16, True)
#End Region
End Class ' _3DTopography.Renderer

' Stand-in for the GeoTexture library (outside code that can't be had): a texture that covers a
' map rectangle (left, top, right, bottom with Y up). Its stages draw onto a bitmap in pixel
' coordinates (geo2pixel), and the bitmap is handed to the device through a TextureLoader.
Public Class GeoTexture
    Private m_left, m_top, m_right, m_bottom As Single
    Private m_size As Size
    Private m_device As Device
    Private m_loader As TextureLoader
    Private m_stages As New TextureStages
    Private m_texture As Texture

    Public Sub New(ByVal left As Single, ByVal top As Single, ByVal right As Single, ByVal bottom As Single, ByVal maxSize As Size, ByVal device As Device, ByVal loader As TextureLoader)
        m_left = left
        m_top = top
        m_right = right
        m_bottom = bottom
        m_device = device
        m_loader = loader
        ' The bitmap keeps the rectangle's aspect and fills maxSize along its longer side.
        Dim w As Single = Math.Abs(right - left), h As Single = Math.Abs(top - bottom)
        If w >= h Then
            m_size = New Size(maxSize.Width, Math.Max(1, CInt(maxSize.Width * If(w = 0, 1, h / w))))
        Else
            m_size = New Size(Math.Max(1, CInt(maxSize.Height * w / h)), maxSize.Height)
        End If
    End Sub

    Public ReadOnly Property left() As Single
        Get
            Return m_left
        End Get
    End Property
    Public ReadOnly Property top() As Single
        Get
            Return m_top
        End Get
    End Property
    Public ReadOnly Property width() As Single
        Get
            Return m_right - m_left
        End Get
    End Property
    Public ReadOnly Property height() As Single
        Get
            Return m_top - m_bottom
        End Get
    End Property

    Public ReadOnly Property stages() As TextureStages
        Get
            Return m_stages
        End Get
    End Property

    ''' <summary>The device texture; rendered again first when it is missing or a stage needs it.</summary>
    Public ReadOnly Property texture() As Texture
        Get
            If m_texture Is Nothing OrElse m_stages.needsRender Then render()
            Return m_texture
        End Get
    End Property

    ''' <summary>Draws every stage, in order, onto a white bitmap and loads it as the texture.</summary>
    Public Sub render()
        Using bmp As New Bitmap(m_size.Width, m_size.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                For Each stage As TextureStage In m_stages
                    stage.render(g, Me)
                Next
            End Using
            If m_texture IsNot Nothing Then m_texture.Dispose()
            m_texture = m_loader.load(bmp, m_device)
        End Using
    End Sub

    ''' <summary>The bitmap pixel that a map point falls on.</summary>
    Public Function geo2pixel(ByVal point As PointF) As Point
        Return New Point(CInt((point.X - m_left) / width * m_size.Width), CInt((m_top - point.Y) / height * m_size.Height))
    End Function

    ''' <summary>Draws image over the map rectangle whose upper-left corner is (left, top).</summary>
    Public Sub drawImage(ByVal left As Single, ByVal top As Single, ByVal width As Single, ByVal height As Single, ByVal g As Graphics, ByVal image As Image)
        Dim p1 As Point = geo2pixel(New PointF(left, top))
        Dim p2 As Point = geo2pixel(New PointF(left + width, top - height))
        g.DrawImage(image, New System.Drawing.Rectangle(p1.X, p1.Y, p2.X - p1.X, p2.Y - p1.Y))
    End Sub
End Class

''' <summary>Something drawn onto a GeoTexture.</summary>
Public Interface TextureStage
    ReadOnly Property needsRender() As Boolean
    Sub render(ByVal g As Graphics, ByVal texture As GeoTexture)
End Interface

''' <summary>The ordered stages of a GeoTexture; the first is drawn first (underneath).</summary>
Public Class TextureStages
    Implements IEnumerable
    Private m_list As New ArrayList

    Public Function contains(ByVal stage As TextureStage) As Boolean
        Return m_list.Contains(stage)
    End Function
    Public Sub addStage(ByVal stage As TextureStage)
        m_list.Add(stage)
    End Sub
    Public Sub addStageFirst(ByVal stage As TextureStage)
        m_list.Insert(0, stage)
    End Sub
    Public Sub removeStage(ByVal stage As TextureStage)
        m_list.Remove(stage)
    End Sub
    Friend ReadOnly Property needsRender() As Boolean
        Get
            For Each stage As TextureStage In m_list
                If stage.needsRender Then Return True
            Next
            Return False
        End Get
    End Property
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_list.GetEnumerator()
    End Function
End Class

''' <summary>Turns a drawn bitmap into a device texture.</summary>
Public MustInherit Class TextureLoader
    Public MustOverride Function load(ByVal image As Bitmap, ByVal device As Device) As Texture

    ''' <summary>Goes through an intermediate bitmap file: saves the image there and loads the texture from it.</summary>
    Public Class IntermediateLoader
        Inherits TextureLoader
        Private m_path As String
        Public Sub New(ByVal path As String)
            m_path = path
        End Sub
        Public Overrides Function load(ByVal image As Bitmap, ByVal device As Device) As Texture
            image.Save(m_path, Imaging.ImageFormat.Bmp)
            Using fromFile As New Bitmap(m_path)
                Return New Texture(device, fromFile, Usage.None, Pool.Managed)
            End Using
        End Function
    End Class
End Class

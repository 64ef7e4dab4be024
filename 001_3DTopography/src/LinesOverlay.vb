''' <summary>
''' Builds a Direct3D line-list vertex buffer from 2D lines and a point field. The constructor
''' drains the LineStream until getNext returns Nothing, runs each segment of each line through
''' segmenter.segmentLine and collects the 3D pieces, ticking global progress once per segment when
''' a progress object exists. It throws ArgumentException for a field under two rows or columns, or
''' when no lines or no 3D segments result. m_lines then holds those 3D segments, and setupVerticies
''' writes two scaled, colored vertices per segment, so three segments draw as six vertices and
''' three primitives. A new color shows only after setupVerticies runs again.
''' </summary>
Public Class LinesOverlay
    Inherits SegmentedVertexBuffer

    Private Const BUFFER_SIZE As Integer = 100

    Private m_color As System.Drawing.Color

    Private m_lines As ArrayList

    Public Sub New(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal stream As LineStream, ByVal pointField As PointField, ByVal segmenter As Segmenter, ByVal color As System.Drawing.Color)
        MyBase.New(BUFFER_SIZE, device)
        If device Is Nothing Or stream Is Nothing Or pointField Is Nothing Or segmenter Is Nothing Then Throw New System.ArgumentNullException

        If pointField.numRows < 2 Or pointField.numColumns < 2 Then Throw New System.ArgumentException
        m_color = color

        m_lines = New System.Collections.ArrayList()

        'first step: gather all the lines
        Dim line As LineStream.Line
        Dim numPoints As Integer
        Do
            line = stream.getNext
            If Not line Is Nothing Then
                m_lines.Add(line)
                numPoints += line.numPoints
            End If
        Loop Until line Is Nothing
        If m_lines.Count = 0 Then Throw New System.ArgumentException

        'second step: segment all the lines
        Dim progressVisible As Boolean ' in the rare case one is already showing...
        Dim segments As New System.Collections.ArrayList()
        If Not (GlobalProgress.progress Is Nothing) Then
            GlobalProgress.progress.addTasks(numPoints)
            progressVisible = GlobalProgress.progress.start
        End If
        Dim seg As TwoDGeom.LineSegment
        Dim segs() As Segmenter.LineSegment3D
        For Each line In m_lines
            For Each seg In line
                segs = segmenter.segmentLine(seg, pointField)
                If Not segs Is Nothing Then segments.AddRange(segs)
                If Not (GlobalProgress.progress Is Nothing) Then GlobalProgress.progress.completeTasks(1)
            Next
        Next
        If progressVisible Then GlobalProgress.progress.stop()
        If segments.Count = 0 Then Throw New System.ArgumentException
        m_lines = segments

        setupVerticies()
    End Sub

    Public Property color() As System.Drawing.Color
        Get
            Return m_color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_color = Value
        End Set
    End Property

    Public Sub setupVerticies()
        numVerticies = m_lines.Count * 2

        Dim index As Integer = 0
        Dim segment As Segmenter.LineSegment3D
        For Each segment In m_lines
            Me(index) = New PointVertex(segment.p1, m_color)
            Me(index + 1) = New PointVertex(segment.p2, m_color)
            index += 2
        Next

        makeReady()
    End Sub

    Protected Overrides Function getPrimitiveCount(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Integer
        Return segment.numVerticies \ 2
    End Function

    Protected Overrides Function getPrimitiveType(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Microsoft.DirectX.Direct3D.PrimitiveType
        Return Microsoft.DirectX.Direct3D.PrimitiveType.LineList
    End Function

    Protected Overrides Sub prepareDevice(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal drawMode As ExtendedVertexBuffer.DrawModes)
        device.RenderState.Lighting = False
    End Sub

    Protected Overrides ReadOnly Property vertexFormat() As Microsoft.DirectX.Direct3D.VertexFormats
        Get
            Return PointVertex.format
        End Get
    End Property

    Protected Overrides ReadOnly Property vertexType() As System.Type
        Get
            Return GetType(PointVertex)
        End Get
    End Property

    Private Structure PointVertex
        Public Const format As Microsoft.DirectX.Direct3D.VertexFormats = Microsoft.DirectX.Direct3D.VertexFormats.Position Or Microsoft.DirectX.Direct3D.VertexFormats.Diffuse

        Public x As Single
        Public y As Single
        Public z As Single

        Public color As Integer

        Public Sub New(ByVal position As PointStream.Point3D, ByVal color As System.Drawing.Color)
            Dim point As PointStream.Point3D = GlobalDimensioner.scalePoint(position)
            x = point.x
            y = point.y
            z = point.z
            point = Nothing

            Me.color = color.ToArgb
        End Sub
    End Structure
End Class

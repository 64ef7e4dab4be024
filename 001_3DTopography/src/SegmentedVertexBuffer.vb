' Spreads one logical vertex array across several Direct3D vertex buffers, each holding at most
' segmentSize vertices, so subclasses can use a single vertex index. Setting numVerticies throws
' away the old segments and allocates new ones. Callers fill vertices through the default
' property, then call create to copy each segment's stored data into its buffer, then call draw.
' Each segment keeps a copy of its vertices and refills its buffer from that copy when the buffer
' raises Created. Subclasses supply the vertex format and type, the device state, and the
' primitive type and count for each segment.
Imports Microsoft.DirectX.Direct3D

Public MustInherit Class SegmentedVertexBuffer
    Implements ExtendedVertexBuffer

    ''' <summary>
    ''' One segment: a write-only vertex buffer in the default pool, plus an object array holding
    ''' the vertices that get copied into it.
    ''' </summary>
    Protected Class SizedBuffer
        Implements IDisposable

        Private m_device As Device
        Private m_numVerticies As Integer
        Private m_buffer As VertexBuffer
        Private m_data() As Object
        Private m_format As VertexFormats
        ''' <summary>
        ''' Starts True so the Created handler leaves the buffer alone until makeReady allows the
        ''' copy.
        ''' </summary>
        Private m_dontCreate As Boolean = True

        Public Sub New(ByVal numVerticies As Integer, ByVal vertexFormat As VertexFormats, ByVal vertexType As Type, ByVal device As Device)

            ' Needs a positive count and a non-null type and device. Or evaluates both null
            ' checks.
            If numVerticies <= 0 Then
                Throw New ArgumentOutOfRangeException
            ElseIf vertexType Is Nothing Or device Is Nothing Then
                Throw New ArgumentNullException()
            Else
                m_format = vertexFormat
                m_device = device
                m_numVerticies = numVerticies
                ' The upper bound is count minus one, so the array has exactly numVerticies slots.
                ReDim m_data(m_numVerticies - 1)
                m_buffer = New VertexBuffer(vertexType, m_numVerticies, m_device, Usage.WriteOnly, m_format, Pool.Default)
                ' From now on, whenever Direct3D raises Created for this buffer, it is refilled
                ' from m_data.
                AddHandler m_buffer.Created, New System.EventHandler(AddressOf createBuffer)
            End If

        End Sub

        Public ReadOnly Property numVerticies() As Integer
            Get
                Return m_numVerticies
            End Get
        End Property

        ''' <summary>
        ''' The index is local to this segment and runs from 0 to numVerticies minus 1. Writing here
        ''' changes only the stored copy, not the buffer.
        ''' </summary>
        Default Public Property data(ByVal index As Integer) As Object
            Get
                Return m_data(index)
            End Get
            Set(ByVal Value As Object)
                m_data(index) = Value
            End Set
        End Property

        Public ReadOnly Property buffer() As VertexBuffer
            Get
                Return m_buffer
            End Get
        End Property

        Public ReadOnly Property format() As VertexFormats
            Get
                Return m_format
            End Get
        End Property

        Public Property disallowCreation() As Boolean
            Get
                Return m_dontCreate
            End Get
            Set(ByVal Value As Boolean)
                m_dontCreate = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs the Created handler directly, with the buffer as sender, so the copy happens now.
        ''' It does nothing while disallowCreation is True.
        ''' </summary>
        Sub setupBuffer()
            createBuffer(m_buffer, Nothing)
        End Sub

        ''' <summary>
        ''' Sets both the buffer and the stored data to Nothing, so the segment must not be used
        ''' afterwards.
        ''' </summary>
        Sub Dispose() Implements IDisposable.Dispose

            m_buffer.Dispose()
            m_buffer = Nothing
            m_data = Nothing

        End Sub

        Private Sub createBuffer(ByVal sender As Object, ByVal args As System.EventArgs)

            If Not m_dontCreate Then
                Dim vb As VertexBuffer = CType(sender, VertexBuffer)
                ' Locks the whole buffer as an array of the vertex type. Each stored entry is
                ' copied into it by index, so entries must be values of that type.
                Dim arr As Array = vb.Lock(0, LockFlags.None)
                Dim i As Integer
                For i = 0 To m_numVerticies - 1
                    arr.SetValue(m_data(i), i)
                Next
                ' The buffer has to be unlocked before it can be drawn.
                vb.Unlock()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Holds the SizedBuffer segments in order. Segment i covers vertices i*segmentSize through
    ''' i*segmentSize+segmentSize-1.
    ''' </summary>
    Private m_buffers As New ArrayList()
    Private m_segmentSize As Integer
    Private m_numVerts As Integer
    Private m_device As Device

    Protected MustOverride ReadOnly Property vertexFormat() As VertexFormats
    Protected MustOverride ReadOnly Property vertexType() As Type

    ''' <summary>
    ''' Called once for each draw, before any segment is drawn.
    ''' </summary>
    Protected MustOverride Sub prepareDevice(ByVal device As Device, ByVal drawMode As ExtendedVertexBuffer.DrawModes)
    ''' <summary>
    ''' Asked for each segment, so a shorter last segment can report a smaller primitive count.
    ''' </summary>
    Protected MustOverride Function getPrimitiveType(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As PrimitiveType
    Protected MustOverride Function getPrimitiveCount(ByVal segment As SizedBuffer, ByVal drawMode As ExtendedVertexBuffer.DrawModes) As Integer

    ''' <summary>
    ''' No segments exist until a subclass sets numVerticies.
    ''' </summary>
    Protected Sub New(ByVal segmentSize As Integer, ByVal device As Device)

        If segmentSize <= 0 Then
            Throw New ArgumentOutOfRangeException
        ElseIf device Is Nothing Then
            Throw New ArgumentNullException
        Else
            m_segmentSize = segmentSize
            m_device = device
        End If

    End Sub

    Protected ReadOnly Property segmentSize() As Integer
        Get
            Return m_segmentSize
        End Get
    End Property

    Protected Property numVerticies() As Integer
        Get
            Return m_numVerts
        End Get
        Set(ByVal Value As Integer)

            ' For a count of 2500 with segment size 1000, 2500 Mod 1000 = 500, so 3 segments are
            ' made: 1000, 1000 and 2500-2000=500. A count of 3000 also gives 3 segments, the last
            ' being 3000-2000=1000.
            If Value <= 0 Then
                Throw New ArgumentOutOfRangeException()
            Else
                ' Disposes the previous segments and their data before allocating new ones. The
                ' new segments start with creation disallowed.
                clear()
                Dim val As Integer
                If Value Mod m_segmentSize = 0 Then
                    val = Value \ m_segmentSize
                Else
                    val = (Value \ m_segmentSize) + 1
                End If
                Dim i As Integer
                For i = 0 To val - 1
                    If i = val - 1 Then
                        m_buffers.Add(New SizedBuffer(Value - m_segmentSize * (val - 1), vertexFormat, vertexType, m_device))
                    Else
                        m_buffers.Add(New SizedBuffer(m_segmentSize, vertexFormat, vertexType, m_device))
                    End If
                Next
                m_numVerts = Value
            End If

        End Set
    End Property

    Protected ReadOnly Property numSegments() As Integer
        Get
            Return m_buffers.Count
        End Get
    End Property

    ''' <summary>
    ''' Index \ segmentSize picks the segment, and the remainder is the offset within it. Index 2345
    ''' with size 1000 goes to segment 2, offset 345.
    ''' </summary>
    Default Protected Property vertex(ByVal index As Integer) As Object
        Get
            If index < 0 Or index >= m_numVerts Then
                Throw New ArgumentOutOfRangeException
            Else
                Dim segnum As Integer = index \ m_segmentSize
                Dim sb As SizedBuffer = segment(segnum)
                Return sb.data(index - segnum * m_segmentSize)
            End If
        End Get
        Set(ByVal Value As Object)
            If index < 0 Or index >= m_numVerts Then
                Throw New ArgumentOutOfRangeException()
            Else
                Dim segnum As Integer = index \ m_segmentSize
                Dim sb As SizedBuffer = segment(segnum)
                sb.data(index - segnum * m_segmentSize) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Throws for any index outside the current list of segments.
    ''' </summary>
    Protected ReadOnly Property segment(ByVal index As Integer) As SizedBuffer
        Get
            If index < 0 Or index >= m_buffers.Count Then
                Throw New ArgumentOutOfRangeException()
            Else
                Return CType(m_buffers(index), SizedBuffer)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Disposes every segment, empties the list and forces a full garbage collection. m_numVerts
    ''' keeps its previous value.
    ''' </summary>
    Protected Sub clear()

        Dim sb As SizedBuffer
        For Each sb In m_buffers
            sb.Dispose()
        Next
        m_buffers.Clear()
        System.GC.Collect()

    End Sub

    ''' <summary>
    ''' Lets each segment's Created handler run and copies its stored vertices into its buffer
    ''' straight away.
    ''' </summary>
    Protected Sub makeReady()

        Dim sb As SizedBuffer
        For Each sb In m_buffers
            sb.disallowCreation = False
            sb.setupBuffer()
        Next

    End Sub

    Public Sub create() Implements ExtendedVertexBuffer.create

        makeReady()

    End Sub

    ''' <summary>
    ''' Adds one progress task per segment. stop is called only if start returned True.
    ''' </summary>
    Public Overridable Sub draw(ByVal device As Microsoft.DirectX.Direct3D.Device, ByVal mode As ExtendedVertexBuffer.DrawModes) Implements ExtendedVertexBuffer.draw

        Dim asked As Boolean
        If Not GlobalProgress.progress Is Nothing Then
            GlobalProgress.progress.addTasks(m_buffers.Count)
            asked = GlobalProgress.progress.start()
        End If
        ' Device state is set once here. Each segment is then bound as stream 0 and drawn from
        ' vertex 0.
        prepareDevice(device, mode)
        Dim sb As SizedBuffer
        For Each sb In m_buffers
            device.VertexFormat = vertexFormat
            device.SetStreamSource(0, sb.buffer, 0)
            device.DrawPrimitives(getPrimitiveType(sb, mode), 0, getPrimitiveCount(sb, mode))
            If Not GlobalProgress.progress Is Nothing Then
                GlobalProgress.progress.completeTasks(1)
            End If
        Next
        If asked Then GlobalProgress.progress.stop()

    End Sub

    ''' <summary>
    ''' Frees every segment. Nothing can be drawn until numVerticies is set again.
    ''' </summary>
    Public Sub kill() Implements ExtendedVertexBuffer.kill

        clear()

    End Sub

End Class

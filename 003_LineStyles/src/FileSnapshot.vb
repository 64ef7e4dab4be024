''' <summary>
''' This is a class that just holds arbitrary data representing any file.
''' </summary>
''' <remarks>
''' This class is designed to be used with arbitrary files, for filesave/filereturn capabilities.
''' </remarks>
<Serializable()> Public NotInheritable Class FileSnapshot

  ''' <summary>
  ''' The buffer grows in chunks of this size instead of once per byte.
  ''' </summary>
  Private Const RESIZE_BY As Integer = 1000

  ''' <summary>
  ''' This is an arbitrary class that guarantees one-at-a-time streaming of bytes.
  ''' </summary>
  ''' <remarks>Reading the file as bytes unfortunately has no stream capabilities,
  ''' and reading a file all at one time is nearly impossible in .NET.</remarks>
  Interface ByteStream
    ReadOnly Property hasMore() As Boolean
    Function getNext() As Byte
  End Interface

  ''' <summary>
  ''' This was made to fool .NET into reading a file as a stream of bytes.
  ''' </summary>
  ''' <remarks>This interface accepts an indefinite number of calls to getNext, and tracks
  '''   if it's indeed at the end of a file, and then it relays the information through
  '''   hasMore, if as it invariantly returns End Of File when it has reached the end
  '''   of the file.
  ''' </remarks>
  Class StreamWrapper : Implements ByteStream

    Public Sub New(ByVal stream As System.IO.Stream)
      If stream Is Nothing Then Throw New ArgumentNullException()
      m_stream = stream
      advance()
    End Sub

    ''' <summary>
    ''' This returns the byte held from the previous advance and then reads ahead, so hasMore
    ''' turns False as soon as the stream has no bytes left.
    ''' </summary>
    Public Function getNext() As Byte Implements ByteStream.getNext
      If m_done Then Throw New InvalidOperationException()
      Dim nextByte As Byte = m_nextByte
      advance()
      Return nextByte
    End Function

    Public ReadOnly Property hasMore() As Boolean Implements ByteStream.hasMore
      Get
        Return Not m_done
      End Get
    End Property

    ''' <summary>
    ''' ReadByte returns -1 at the end. m_nextByte then keeps its last value.
    ''' </summary>
    Private Sub advance()
      Dim nextByte As Integer = m_stream.ReadByte()
      If nextByte = -1 Then
        m_done = True
      Else
        m_nextByte = CByte(nextByte)
      End If
    End Sub

    Private m_stream As System.IO.Stream
    Private m_done As Boolean
    Private m_nextByte As Byte

  End Class

  Class FileSnapshotStream : Implements ByteStream

    Sub New(ByVal snapshot As FileSnapshot)
      If snapshot Is Nothing Then Throw New ArgumentNullException()
      Me.m_parent = snapshot
    End Sub

    Public Function getNext() As Byte Implements ByteStream.getNext
      If Not Me.hasMore Then Throw New InvalidOperationException()
      ' This indexes the parent's own array, so the position walks the snapshot's buffer
      ' directly.
      Dim nextByte As Byte = Me.m_parent.m_data(Me.m_position)
      Me.m_position += 1
      Return nextByte
    End Function

    Public ReadOnly Property hasMore() As Boolean Implements ByteStream.hasMore
      Get
        ' m_data is trimmed to the exact count in readBytes, so its Length is the number of
        ' bytes read.
        Return (Me.m_position < Me.m_parent.m_data.Length)
      End Get
    End Property

    ''' <summary>
    ''' Calling reset lets the same stream replay the data from the first byte.
    ''' </summary>
    Public Sub reset()
      Me.m_position = 0
    End Sub

    Private m_parent As FileSnapshot
    Private m_position As Integer

  End Class

  Private m_data() As Byte
  Private m_filename As String

  ''' <summary>
  ''' This constructor only records the filename and never opens it.
  ''' </summary>
  Public Sub New(ByVal stream As ByteStream, Optional ByVal filename As String = "")
    readBytes(stream)
    m_filename = filename
  End Sub

  Public Sub New(ByVal stream As System.IO.Stream, Optional ByVal filename As String = "")
    Me.New(New FileSnapshot.StreamWrapper(stream), filename)
  End Sub

  Public Sub New(ByVal filename As String)
    Dim stream As System.IO.Stream
    Try
      ' FileMode.Open needs an existing file. A missing file raises from File.Open.
      stream = System.IO.File.Open(filename, IO.FileMode.Open)
      readBytes(New StreamWrapper(stream))
      m_filename = filename
    Catch ex As Exception
      Throw ex
    Finally
      ' This inner Try covers a stream that is still Nothing when Open failed, so closing cannot
      ' replace the original exception.
      Try
        stream.Close()
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Allows the user to read one at a time all of the bytes this object represents.
  ''' </summary>
  ''' <returns>This only returns an object that does some of the work for you.</returns>
  ''' <remarks>This is useful in case a new file like this need be created, or data be saved
  '''   to wherever.
  ''' </remarks>
  Public Function getStream() As FileSnapshotStream
    Return New FileSnapshotStream(Me)
  End Function

  ''' <summary>
  ''' Returns the filename originally passed in in the constructor that takes a
  ''' filename, or takes a filename during a save method, or the empty string
  ''' ("" - not Quotations representing string constants, but pure and absolute nothingness)
  ''' if it was constructed with a filestream or a bytestream.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property filename() As String
    Get
      Return m_filename
    End Get
  End Property

  ''' <summary>
  ''' Recreates a file at a specified location.  Any file already there or in the way,
  '''   for some strange reason, will be overwritten!
  ''' </summary>
  ''' <param name="filename"></param>
  ''' <remarks>
  ''' May throw this if some I/O error occurs.
  ''' </remarks>
  ''' <exception cref="System.IO.IOException">An Input/Output error occurs.</exception>
  Public Sub restoreTo(ByVal filename As String)
    Dim stream As System.IO.Stream
    Try
      ' FileMode.Create makes a new file or truncates an existing one to zero length.
      stream = System.IO.File.Open(filename, IO.FileMode.Create)
      For Each Arbitrary_Byte As Byte In m_data
        stream.WriteByte(Arbitrary_Byte)
      Next
    Catch ex As Exception
      Throw ex
    Finally
      Try
        stream.Close()
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Reads a stream and puts it into memory.  Any previous data is overwritten.
  ''' </summary>
  ''' <param name="stream"></param>
  ''' <remarks></remarks>
  Private Sub readBytes(ByVal stream As ByteStream)
    If stream Is Nothing Then Throw New ArgumentNullException()
    Dim i As Integer = 0
    ' Buffer space starts at RESIZE_BY bytes.
    ReDim m_data(RESIZE_BY - 1)
    Do While stream.hasMore
      m_data(i) = stream.getNext()
      i += 1
      ' ReDim takes an upper bound, not a length, so each growth adds RESIZE_BY + 1 slots, e.g.
      ' a length of 1000 becomes 2001.
      If i >= m_data.Length Then ReDim Preserve m_data(m_data.Length + RESIZE_BY)
    Loop
    ' An empty source raises, so a snapshot always holds at least one byte.
    If i = 0 Then Throw New InvalidOperationException()
    ' The buffer is trimmed to the bytes actually read, e.g. 1500 bytes leave a length of 1500
    ' with an upper bound of 1499.
    ReDim Preserve m_data(i - 1)
  End Sub

End Class

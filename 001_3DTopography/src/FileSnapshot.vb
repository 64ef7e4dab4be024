' Holds an in-memory copy of a file's bytes, read from a path, an IO.Stream or any ByteStream, and
' can give that copy back as a new ByteStream or write it to a file. Every constructor passes its
' source to readBytes, which pulls bytes through the ByteStream interface until hasMore turns
' false; StreamWrapper adapts an IO.Stream to that interface. FileSnapshotStream reads the
' parent's array directly, so several readers can walk one snapshot, each with its own position.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters

<Serializable()> Public NotInheritable Class FileSnapshot

    ''' <summary>
    ''' Number of slots the byte buffer in readBytes grows by.
    ''' </summary>
    Private Const RESIZE_BY As Int32 = 1000

    Public Interface ByteStream
        Function getNext() As Byte
        ReadOnly Property hasMore() As Boolean
    End Interface

    Public Class StreamWrapper
        Implements ByteStream

        Public Sub New(ByVal stream As IO.Stream)
            If stream Is Nothing Then Throw New ArgumentNullException
            m_stream = stream
            ' Reads one byte ahead so hasMore is known before the first getNext; an empty stream
            ' is marked done at once.
            advance()
        End Sub

        Public Function getNext() As Byte Implements ByteStream.getNext
            If m_done Then Throw New InvalidOperationException
            Dim b As Byte = m_nextByte
            advance()
            Return b
        End Function

        Public ReadOnly Property hasMore() As Boolean Implements ByteStream.hasMore
            Get
                Return Not m_done
            End Get
        End Property

        Private Sub advance()
            ' ReadByte returns -1 at the end of the stream; any other value is 0 to 255 and fits a
            ' Byte.
            Dim b As Int32 = m_stream.ReadByte
            If b = -1 Then
                m_done = True
            Else
                m_nextByte = CByte(b)
            End If
        End Sub

        Private m_stream As IO.Stream
        Private m_done As Boolean
        Private m_nextByte As Byte
    End Class

    Public Class FileSnapshotStream
        Implements ByteStream

        Public Sub New(ByVal snapshot As FileSnapshot)
            If snapshot Is Nothing Then Throw New ArgumentNullException
            m_parent = snapshot
        End Sub

        Public Function getNext() As Byte Implements ByteStream.getNext
            If Not Me.hasMore Then Throw New InvalidOperationException
            Dim b As Byte = m_parent.m_data(m_position)
            m_position += 1
            Return b
        End Function

        Public ReadOnly Property hasMore() As Boolean Implements ByteStream.hasMore
            Get
                Return m_position < m_parent.m_data.Length
            End Get
        End Property

        Public Sub reset()
            m_position = 0
        End Sub

        Private m_parent As FileSnapshot
        Private m_position As Int32
    End Class

    Public Sub New(ByVal stream As ByteStream, Optional ByVal filename As String = "")
        readBytes(stream)
        m_filename = filename
    End Sub

    Public Sub New(ByVal stream As IO.Stream, Optional ByVal filename As String = "")
        readBytes(New StreamWrapper(stream))
        m_filename = filename
    End Sub

    Public Sub New(ByVal filename As String)
        Dim stream As IO.Stream
        Try
            stream = File.Open(filename, FileMode.Open)
            readBytes(New StreamWrapper(stream))
            m_filename = filename
        Catch excp As Exception
            Throw excp
        Finally
            ' Close is wrapped so that an exception from it, including when Open failed before
            ' stream was set, does not replace the exception being thrown.
            Try
                stream.Close()
            Catch
            End Try
        End Try
    End Sub

    Public Function getStream() As FileSnapshotStream
        Return New FileSnapshotStream(Me)
    End Function

    Public ReadOnly Property filename() As String
        Get
            Return m_filename
        End Get
    End Property

    Public Sub restoreTo(ByVal filename As String)
        Dim stream As IO.Stream

        Try
            stream = File.Open(filename, FileMode.Create)

            ' FileMode.Create replaces any existing file, and the bytes are written one at a time.
            For Each b As Byte In m_data
                stream.WriteByte(b)
            Next b
        Catch excp As Exception
            Throw excp
        Finally
            Try
                stream.Close()
            Catch
            End Try
        End Try
    End Sub

    Private Sub readBytes(ByVal stream As ByteStream)
        If stream Is Nothing Then Throw New ArgumentNullException

        Dim index As Int32 = 0
        ' Starts with 1000 slots; once 1000 bytes are read, index equals the length and ReDim
        ' raises the upper bound to 2000, giving 2001 slots because VB bounds are inclusive.
        ReDim m_data(RESIZE_BY - 1)

        Do While stream.hasMore
            m_data(index) = stream.getNext
            index += 1
            If index >= m_data.Length Then
                ReDim Preserve m_data(m_data.Length + RESIZE_BY)
            End If
        Loop

        ' An empty source is refused, so every snapshot holds at least one byte; the array is then
        ' cut to exactly index bytes.
        If index = 0 Then Throw New InvalidOperationException
        ReDim Preserve m_data(index - 1)
    End Sub

    Private m_data() As Byte
    Private m_filename As String
End Class

''' <summary>
''' Turns the objects read from a boundary file into a stream of lines. Each getNext call skips
''' objects with fewer than two coordinate pairs, starts a line from the first two pairs, appends
''' the remaining pairs in order, and advances m_cur. Once m_cur passes the last object, the array
''' is released and m_finished is set. From then on every call returns Nothing.
''' </summary>
Public Class BoundaryFileStream
    Implements LineStream

    Private m_objects() As BoundaryObject.BoundaryObject
    Private m_cur As Integer
    Private m_finished As Boolean = False

    Public Sub New(ByVal filename As String)
        Dim f As New BoundaryFile.BoundaryFile

        m_objects = f.GetObjects(filename, Nothing)
    End Sub

    '------------
    ' methods
    '-------------

    Public Function getNext() As LineStream.Line Implements LineStream.getNext
        If m_finished Then Return Nothing

        Do Until m_objects(m_cur).NumPairs >= 2
            m_cur += 1

            If m_cur >= m_objects.Length Then
                m_finished = True
                m_objects = Nothing
                GC.Collect()
                Return Nothing
            End If
        Loop

        Dim Line As New LineStream.Line( _
            convertPoints(m_objects(m_cur).PairByIndex(0)), _
            convertPoints(m_objects(m_cur).PairByIndex(1)))

        For i As Integer = 2 To m_objects(m_cur).NumPairs - 1
            Line.addPoint(convertPoints(m_objects(m_cur).PairByIndex(i)))
        Next

        m_cur += 1

        If m_cur >= m_objects.Length Then
            m_finished = True
            m_objects = Nothing
            GC.Collect()
        End If

        Return Line
    End Function

    Private Shared Function convertPoints(ByVal point As BoundaryObject.CoordPair) As PointF
        Return New PointF(point.xVal, point.yVal)
    End Function

End Class

''' <summary>
''' Defines a source of polylines: getNext hands out Line objects, each an ordered list of 2D points
''' that begins with two points and grows through addPoint. Enumerating a Line yields one
''' TwoDGeom.LineSegment per consecutive pair of points, built in MoveNext, so a line of four points
''' gives three segments. Each addPoint or reset raises changed, and every open Enumerator handles
''' it by marking itself invalid, after which MoveNext and Reset throw InvalidOperationException.
''' Current throws before the first MoveNext and once MoveNext has returned False. Dispose clears
''' the WithEvents reference, which detaches the enumerator's handler from the line.
''' </summary>
Public Interface LineStream
    Function getNext() As Line

    <Serializable()> Class Line
        Implements IEnumerable

        ' Open enumerators listen here; they are not part of the line, so they are not serialized.
        <NonSerialized()> Public Event changed(ByVal sender As Object, ByVal args As System.EventArgs)

        Private m_points As New ArrayList()

        Public Sub New(ByVal p1 As System.Drawing.PointF, ByVal p2 As System.Drawing.PointF)
            reset(p1, p2)
        End Sub
        Public ReadOnly Property numPoints() As Integer
            Get
                Return m_points.Count
            End Get
        End Property
        Public Sub addPoint(ByVal point As System.Drawing.PointF)
            m_points.Add(point)
            RaiseEvent changed(Me, New System.EventArgs())
        End Sub
        Default Public ReadOnly Property point(ByVal index As Integer) As System.Drawing.PointF
            Get
                If index < 0 Or index >= numPoints Then Throw New System.ArgumentOutOfRangeException
                Return m_points.Item(index)
            End Get
        End Property
        Public Sub reset(ByVal p1 As System.Drawing.PointF, ByVal p2 As System.Drawing.PointF)
            m_points.Clear()
            m_points.Add(p1)
            m_points.Add(p2)

            RaiseEvent changed(Me, New System.EventArgs)
        End Sub

        Public Overloads Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New Enumerator(Me)
        End Function
        Public ReadOnly Property points() As System.Drawing.PointF()
            Get
                Return m_points.ToArray(GetType(System.Drawing.PointF))
            End Get
        End Property
        Public Class Enumerator
            Implements IEnumerator, IDisposable

            Private WithEvents m_line As Line

            Private m_curSegmentP1 As Integer
            Private m_curSegment As TwoDGeom.LineSegment

            Private m_invalidated As Boolean = False
            Private m_pastEnd As Boolean

            Public Sub New(ByVal line As Line)
                If line Is Nothing Then Throw New System.ArgumentNullException
                m_line = line

                m_curSegmentP1 = -1
            End Sub

            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    If m_curSegmentP1 = -1 Then Throw New Global.System.InvalidOperationException
                    If m_pastEnd Then Throw New Global.System.InvalidOperationException

                    Return m_curSegment
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If m_invalidated Then Throw New Global.System.InvalidOperationException

                If m_curSegmentP1 >= m_line.numPoints - 2 Then
                    m_pastEnd = True
                    Return False
                Else
                    m_curSegmentP1 += 1
                    m_curSegment = New TwoDGeom.LineSegment(m_line.point(m_curSegmentP1), m_line.point(m_curSegmentP1 + 1))
                    Return True
                End If
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                If m_invalidated Then Throw New Global.System.InvalidOperationException
                m_curSegmentP1 = -1
                m_pastEnd = False
            End Sub

            ''' <summary>
            ''' For Each calls this at its end, so the line no longer holds the enumerator.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                m_line = Nothing
            End Sub

            Private Sub lineChanged(ByVal sender As Object, ByVal args As System.EventArgs) Handles m_line.changed
                m_invalidated = True
            End Sub
        End Class
    End Class
End Interface

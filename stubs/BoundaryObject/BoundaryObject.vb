' Stand-in for the outside BoundaryObject library: one boundary (a point, a line or a polygon)
' with a description, a comment and its coordinate pairs. Only the members that 002_ShapeToArray
' and 001_3DTopography call.

Public Enum BoundaryType
    bndPoint
    bndLine
    bndPolygon
End Enum

Public Class CoordPair
    Public Property xVal() As Double
    Public Property yVal() As Double
End Class

Public Class BoundaryObject
    Private m_pairs As New System.Collections.Generic.List(Of CoordPair)

    Public Property ObjectType() As BoundaryType
    Public Property Desc() As String
    Public Property Comment() As String

    Public Sub AddPair(ByVal pair As CoordPair)
        m_pairs.Add(pair)
    End Sub

    Public ReadOnly Property NumPairs() As Integer
        Get
            Return m_pairs.Count
        End Get
    End Property

    ''' <summary>
    ''' Pairs are counted from 0, in the order they were added.
    ''' </summary>
    Public Function PairByIndex(ByVal index As Integer) As CoordPair
        Return m_pairs(index)
    End Function
End Class

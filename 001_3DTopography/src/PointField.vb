''' <summary>
''' A grid of 3D points addressed by row and column. Its default property returns a row's y
''' coordinate.
''' </summary>
Public Interface PointField

    ReadOnly Property numRows() As Integer
    ReadOnly Property numColumns() As Integer

    Default ReadOnly Property rowY(ByVal row As Integer) As Single
    ReadOnly Property colX(ByVal col As Integer) As Single
    ReadOnly Property point(ByVal row As Integer, ByVal col As Integer) As PointStream.Point3D

End Interface

''' <summary>
''' A point stream laid out on a row-and-column grid. It converts between indices and x or y
''' coordinates, and finds the nearest index.
''' </summary>
Public Interface OrthogonalPointStream
    Inherits PointStream

    ReadOnly Property numRows() As Integer
    ReadOnly Property numCols() As Integer

    Function row2Y(ByVal row As Integer) As Single
    Function col2X(ByVal col As Integer) As Single

    Function y2NearestRow(ByVal y As Single) As Integer
    Function x2NearestCol(ByVal x As Single) As Integer
End Interface

''' <summary>
''' Shape contract: bounding edges, a null flag read through IsNull and set through MakeNull, and
''' Distance.
''' </summary>
Friend Interface _IShape
  Function Distance(ByRef aShape As Object) As Double
  ReadOnly Property IsNull() As Boolean
  WriteOnly Property MakeNull() As Boolean
  ReadOnly Property Bottom() As Double
  ReadOnly Property Left_Renamed() As Double
  ReadOnly Property Right_Renamed() As Double
  ReadOnly Property Top() As Double
End Interface

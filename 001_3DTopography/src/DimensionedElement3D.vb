''' <summary>
''' Adds a vertical range, zMin to zMax, to an element's x-y extent.
''' </summary>
Public Interface DimensionedElement3D
    Inherits DimensionedElement

    ReadOnly Property zMin() As Single
    ReadOnly Property zMax() As Single

End Interface

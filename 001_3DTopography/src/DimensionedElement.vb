''' <summary>
''' Reports an element's horizontal extent as a rectangle in the x-y plane.
''' </summary>
Public Interface DimensionedElement

    ReadOnly Property xyDimensions() As TwoDGeom.Rectangle

End Interface

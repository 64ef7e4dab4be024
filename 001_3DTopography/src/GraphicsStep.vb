''' <summary>
''' One drawing pass made with a GDI+ Graphics onto a surface of the given client size.
''' </summary>
Public Interface GraphicsStep

    Sub render(ByVal g As Graphics, ByVal clientSize As Size)

End Interface

''' <summary>
''' Sequence of legend entries read one at a time with getNext, which reset can restart.
''' </summary>
Public Interface CellStream

    Sub reset()
    Function getNext() As LegendEntry

End Interface

''' <summary>
''' A legend entry whose visibility can be set and which exposes a caption.
''' </summary>
Public Interface ModifyVisibleLegendEntry
    Inherits LegendEntry

    Sub setVisible(ByVal newValue As Boolean)
    ReadOnly Property caption() As String

End Interface

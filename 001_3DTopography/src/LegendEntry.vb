' A LegendEntry draws itself into a rectangle. It reports its minimum size, section name, edit
' control and visibility, and it can be compared with other entries. BasicLegendEntry also
' inherits visibility setting and adds a caption setter.
Imports System.Drawing

Public Interface LegendEntry
    Inherits IComparable

    Sub draw(ByVal region As Rectangle, ByVal g As Graphics, ByVal l As Legend)
    ReadOnly Property minimumSize(ByVal g As Graphics, ByVal l As Legend) As Size
    ReadOnly Property sectionName() As String
    ReadOnly Property editControl() As System.Windows.Forms.Control
    ReadOnly Property visible() As Boolean

End Interface

Public Interface BasicLegendEntry
    Inherits ModifyVisibleLegendEntry

    Sub setCaption(ByVal newCaption As String)

End Interface

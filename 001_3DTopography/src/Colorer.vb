' Chooses the color for one 3D point, given the buffer of points it belongs to.
Imports System.Drawing

Public Interface Colorer

    Function getColor(ByVal points As PointBuffer, ByVal point As PointStream.Point3D) As Color

End Interface

' Takes x-y rectangles and z ranges through its add methods and maps 3D points through scalePoint.
' It also has a reset call.
Imports TwoDGeom

Public Interface Dimensioner

    Sub addDimensions(ByVal rect As TwoDGeom.Rectangle)

    Sub addZDimensions(ByVal zMin As Single, ByVal zMax As Single)

    Function scalePoint(ByVal point As PointStream.Point3D) As PointStream.Point3D

    Sub reset()

End Interface

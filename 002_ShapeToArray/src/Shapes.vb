Option Strict Off
Option Explicit On

Class CShape
    '
    ' This is a helper class that describes the bounding rectangle of all 
    ' generic shape types (polygon, polyline, etc).  This generic shape object
    ' is held in the "GENERICSHLIST" of any object requiring a shape (e.g. 
    ' boundaries, labels, symbols, etc).  Therefore even though shapes are
    ' defined (i.e. modeled) differently, they carry their extent where needed.
    '
    '-----------------------------------------------------------------------------
    '
    Private Extent As CRect

    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Extent = New CRect
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed() 'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Extent = Nothing
    End Sub
    ''' <summary>
    ''' Runs on the finalizer thread at a time the garbage collector chooses, and only drops
    ''' references.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
    Public ReadOnly Property Top() As Double
        Get
            ' All four sides are read through Extent, which this class creates at construction.
            Top = Extent.Top
        End Get
    End Property
    Public ReadOnly Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
    End Property
    Public ReadOnly Property Left_Renamed() As Double
        Get
            Left_Renamed = Extent.Left_Renamed
        End Get
    End Property
    Public ReadOnly Property Right_Renamed() As Double
        Get
            Right_Renamed = Extent.Right_Renamed
        End Get
    End Property
End Class
Class CRect
    Implements _IShape
    '**********************************************************************************
    '
    ' Class Name:               CRect
    '
    ' Purpose:                  A polygonal shape type that represents an ESRI Engine
    '                           Rectangle Object.  This type may be used as a standalone
    '                           shaped, or as part of a model for a more complex shape.
    '
    ' Creation Date:            April 5, 1998
    '
    ' Derived From Base Class:  None
    '
    ' Requirements:
    '
    '***********************************************************************************
    Private POINT1 As CPoint 'origin point
    Private POINT2 As CPoint 'Sized point
    Private NullShape As Boolean

    ''' <summary>
    ''' NullShape is not touched here. An emptied rect keeps whatever null flag it had.
    ''' </summary>
    Public Sub MakeEmpty()
        'Constructs an empty rect.  An empty rectangle is collapsed to a point
        '(ie -- this and other properties return 0)

        POINT1.X = 0
        POINT1.Y = 0
        POINT2.X = 0
        POINT2.Y = 0

    End Sub

    ''' <summary>
    ''' Copies the coordinates into the rect's own points, so later changes to originPoint or
    ''' sizePoint do not move the rect.
    ''' </summary>
    Public Sub Make(ByVal originPoint As CPoint, ByVal sizePoint As CPoint)
        'Constructs a rect by specifying a point indicating the origin of the rect,
        'and another point indicating the size.

        POINT1.X = originPoint.X
        POINT1.Y = originPoint.Y
        POINT2.X = sizePoint.X
        POINT2.Y = sizePoint.Y

    End Sub

    Public Sub MakeXY(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        'Constructs a rect by specifying two points, the first specifying the origin of the
        'rect, and the second speficying another point, sizing the rect.

        POINT1.X = x1
        POINT1.Y = y1
        POINT2.X = x2
        POINT2.Y = y2

    End Sub
    '
    ' Public Access Methods in _IShape Interface
    '
    Public Property Top() As Double
        Get
            ' Extent convention used by the part and shape Add methods: POINT1 holds the smallest
            ' X and largest Y, and POINT2 holds the largest X and smallest Y. So Left <= Right and
            ' Bottom <= Top.
            Top = POINT1.Y
        End Get
        Set(ByVal Value As Double)
            POINT1.Y = Value
        End Set
    End Property
    Public Property Left_Renamed() As Double
        Get
            Left_Renamed = POINT1.X
        End Get
        Set(ByVal Value As Double)
            POINT1.X = Value
        End Set
    End Property
    Public Property Bottom() As Double
        Get
            Bottom = POINT2.Y
        End Get
        Set(ByVal Value As Double)
            POINT2.Y = Value
        End Set
    End Property
    Public Property Right_Renamed() As Double
        Get
            Right_Renamed = POINT2.X
        End Get
        Set(ByVal Value As Double)
            POINT2.X = Value
        End Set
    End Property
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            ' SetNull and the interface's MakeNull write the same flag that IsNull returns.
            NullShape = Value
        End Set
    End Property
    '
    '   Implements the following properties in the C_IShape Interface
    '
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = POINT2.Y
        End Get
    End Property
    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = POINT1.X
        End Get
    End Property
    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = POINT2.X
        End Get
    End Property
    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = POINT1.Y
        End Get
    End Property
    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED") 'when cpoly is a rect, call its distance
    End Function

    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        On Error GoTo ErrorHandler
        'Instantiate the two point objects
        POINT1 = New CPoint
        POINT2 = New CPoint

        Exit Sub
ErrorHandler:
        Err.Source = "CRect::Class_Initialize"
        ' Re-raised with this class as source so the caller sees where construction failed.
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed() 'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        POINT1 = Nothing
        POINT2 = Nothing
    End Sub
    ''' <summary>
    ''' Runs on the finalizer thread at a time the garbage collector chooses, and only drops
    ''' references.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
Class CPolyLine
    Implements _IShape
    Implements System.Collections.IEnumerable

    '**********************************************************************************
    '
    ' Class Name:               CPolyLine
    '
    ' Purpose:                  A Complex polyline shape type that represents an ESRI
    '                           Polyline Object with multiple parts.
    '
    ' Creation Date:            April 5, 1998
    '
    ' Derived From Base Class:  None
    '
    ' Requirements:             CPoint, CPart .... all containing classes
    '
    '***********************************************************************************
    Private Extent As CRect 'Bounding rectangle
    Private POLYL As Collection 'Collection of CPart Collections
    Private NullShape As Boolean
    '
    ' Public Access Methods in C_PolyLine Interface
    '

    '
    ' Public Access Methods in _IShape Interface
    '
    Public ReadOnly Property Count() As Integer
        Get
            Count = POLYL.Count
        End Get
    End Property
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Friend WriteOnly Property Left_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Left_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Right_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Right_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Top() As Double
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Friend WriteOnly Property Bottom() As Double
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property
    '
    ' Implements the following properties in the C_IShape Interface
    '
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = Extent.Bottom
        End Get
    End Property
    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = Extent.Left_Renamed
        End Get
    End Property
    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = Extent.Right_Renamed
        End Get
    End Property
    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = Extent.Top
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        'DESCRIPTION: Clients use this method to loop thru a collection of
        ' CPart objects using "for each" syntax (ie. mypoly is CPolyLine)
        '             For each mypart in mypoly
        '                 code to reference each CPart object in the collection
        '             Next
        '
        'PARAMETERS: none
        '
        'RETURNS: IEnumerator interface
        '
        ' USES: POLYL private collection object
        GetEnumerator = POLYL.GetEnumerator()
    End Function
    Public Function Item(ByVal index As Integer) As CPart
        'DESCRIPTION: Method enables client to extract CPart objects from the
        '   collection of parts that describes a CPolyLine object.
        '   ie.  means to reference the first part (mypart is CPart):
        '
        '           dim mypart as CPart
        '           mypart = mypoly.Item(1)
        '
        'PARAMETERS: integer as the index to the array
        '
        'USES:  POLYL collection object
        '
        'RETURNS: CPart object
        On Error GoTo ErrorHandler

        ' VB Collection indices start at 1. An index out of range raises, and the handler passes
        ' the same error on.
        Item = POLYL.Item(index)


        Exit Function
ErrorHandler: ' Clean up
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Public Sub Add(ByVal aPart As CPart)
        'DESCRIPTION: Add An Part to the polyline shape
        '
        'PARAMETERS: aPart as CPart to add to the polyline shape
        '
        'USES: POLYL private collection object, Extent object
        '      contained by this class.
        '
        'RETURNS: Nothing
        On Error GoTo ErrorHandler
        ' TypeName of Nothing is "Nothing", so a missing part is rejected too.
        If TypeName(aPart) = "CPart" Then
            ' Add a point to the extent bounding box where needed
            If POLYL.Count = 0 Then
                Extent.Left_Renamed = aPart.Left_Renamed
                Extent.Right_Renamed = aPart.Right_Renamed
                Extent.Bottom = aPart.Bottom
                Extent.Top = aPart.Top
            Else
                If aPart.Left_Renamed < Extent.Left_Renamed Then
                    Extent.Left_Renamed = aPart.Left_Renamed
                End If
                If aPart.Right_Renamed > Extent.Right_Renamed Then
                    Extent.Right_Renamed = aPart.Right_Renamed
                End If
                If aPart.Bottom < Extent.Bottom Then
                    Extent.Bottom = aPart.Bottom
                End If
                If aPart.Top > Extent.Top Then
                    Extent.Top = aPart.Top
                End If
            End If
        Else
            ' Jumps to ErrorHandler, so the Add below never runs for a rejected object.
            Err.Raise(vbObjectError + 527, "CPolyLine::Add", "CPolyLine Add can only accept objects of type CPart")
        End If
        POLYL.Add(aPart)

        Exit Sub
ErrorHandler: ' Clean up
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        'DESCRIPTION: Remove a single part from the polyline shape
        '
        'PARAMETERS: index -- an integer that specifies the polyline part
        '
        'USES:  POLYL collection object
        '
        'NOTE: Extent is not updated - meaning Extent could be too large
        '      after this method is executed.
        On Error GoTo ErrorHandler
        ' Index starts at 1; an index out of range raises and is re-raised with this class as
        ' source.
        POLYL.Remove((index))


        Exit Sub
ErrorHandler:
        Err.Source = "CPolyLine::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        'DESCRIPTION: returns the distance to the passed shape
        '
        'PARAMETERS: aShape as an IShape interface
        '
        'USES: null
        '
        'RETURNS: double
        '
        MsgBox("NOT IMPLEMENTED")
    End Function
    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        'Instantiate the extent object and part collection object
        Extent = New CRect
        ' An empty polyline reports 0 on every side until its first part is added.
        Extent.MakeEmpty()
        POLYL = New Collection

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed() 'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Extent = Nothing
        POLYL = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
Class CPolygon
    Implements _IShape
    Implements System.Collections.IEnumerable

    '**********************************************************************************
    '
    ' Class Name:               CPolygon
    '
    ' Purpose:                  A Complex polygonal shape type that represents an
    '                           ESRI Polygon Object with multiple parts.
    '
    ' Creation Date:            April 8, 1998
    '
    ' Derived From Base Class:  None
    '
    ' Requirements:             CPart, CPoint, containing classes
    '
    '***********************************************************************************
    Private Extent As CRect
    Private POLYG As Collection 'Private collection of part collections
    Private NullShape As Boolean
    '
    ' Public Access Methods in C_Polygon Interface
    '

    '
    ' Public Access Methods in C_IShape Interface
    '
    Public ReadOnly Property Count() As Integer
        Get
            Count = POLYG.Count
        End Get
    End Property
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Friend WriteOnly Property Left_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Left_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Right_Renamed() As Double
        Set(ByVal Value As Double)
            Extent.Right_Renamed = Value
        End Set
    End Property
    Friend WriteOnly Property Top() As Double
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Friend WriteOnly Property Bottom() As Double
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            _IShape_Bottom = Extent.Bottom
        End Get
    End Property
    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = Extent.Left_Renamed
        End Get
    End Property
    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = Extent.Right_Renamed
        End Get
    End Property
    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = Extent.Top
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        'DESCRIPTION: Clients use this method to loop thru a collection of
        ' CPart objects using "for each" syntax (ie. mypoly is CPolygon)
        '             For each mypart in mypoly
        '                 code to reference each CPart object in the collection
        '             Next
        '
        'PARAMETERS: none
        '
        'RETURNS: IEnumerator interface
        '
        ' USES: POLYG private collection object
        GetEnumerator = POLYG.GetEnumerator()

    End Function
    Public Function Item(ByVal index As Integer) As CPart
        'DESCRIPTION: Method enables client to extract CPart objects from the
        '   collection of parts that describes a CPolygon object.
        '   ie.  means to reference the first part (mypart is CPart):
        '
        '           dim mypart as CPart
        '           mypart = mypoly.Item(1)
        '
        'PARAMETERS: integer as the index to the array
        '
        'USES:  POLYG collection object
        '
        'RETURNS: CPart object
        On Error GoTo ErrorHandler
        ' VB Collection indices start at 1. An index out of range raises, and the handler passes
        ' the same error on.
        Item = POLYG.Item(index)

        Exit Function
ErrorHandler: ' Clean up
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Function
    Public Sub Add(ByVal aPart As CPart)
        'DESCRIPTION: Add An CPart to the polygon shape
        '
        'PARAMETERS: aPart as CPart to add to the polygon shape
        '
        'USES: POLYG private collection object and Extent object
        '      contained by this class.
        '
        'RETURNS: Nothing
        On Error GoTo ErrorHandler
        If TypeName(aPart) = "CPart" Then
            ' Add a point to the extent bounding box where needed
            If POLYG.Count = 0 Then
                Extent.Left_Renamed = aPart.Left_Renamed
                Extent.Right_Renamed = aPart.Right_Renamed
                Extent.Bottom = aPart.Bottom
                Extent.Top = aPart.Top
            Else
                If aPart.Left_Renamed < Extent.Left_Renamed Then
                    Extent.Left_Renamed = aPart.Left_Renamed
                End If
                If aPart.Right_Renamed > Extent.Right_Renamed Then
                    Extent.Right_Renamed = aPart.Right_Renamed
                End If
                If aPart.Bottom < Extent.Bottom Then
                    Extent.Bottom = aPart.Bottom
                End If
                If aPart.Top > Extent.Top Then
                    Extent.Top = aPart.Top
                End If
            End If
        Else
            ' Jumps to ErrorHandler, so the Add below never runs for a rejected object.
            Err.Raise(vbObjectError + 527, "CPolygon::Add", "CPolygon Add can only accept objects of type CPart")
        End If

        POLYG.Add(aPart)


        Exit Sub
ErrorHandler: ' Clean up
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    Public Sub Remove(ByVal index As Integer)
        'DESCRIPTION: Remove a single part from the polygon shape
        '
        'PARAMETERS: index -- an integer that specifies the polygon part
        '
        'USES:  POLYG collection object
        '
        'NOTE: Extent is not updated - meaning Extent could be too large
        '      after this method is executed.
        On Error GoTo ErrorHandler
        ' Index starts at 1; an index out of range raises and is re-raised with this class as
        ' source.
        POLYG.Remove((index))


        Exit Sub
ErrorHandler:
        Err.Source = "C_Polygon::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    Private Overloads Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        'DESCRIPTION: returns the distance to the passed shape
        '
        'PARAMETERS: aShape as an IShape interface
        '
        'USES: null
        '
        'RETURNS: double
        '
        MsgBox("NOT IMPLEMENTED")
    End Function
    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        'Instantiate the extent object and part collection object
        Extent = New CRect
        ' An empty polygon reports 0 on every side until its first part is added.
        Extent.MakeEmpty()
        POLYG = New Collection
        ' Every new polygon starts as not null.
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed() 'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Extent = Nothing
        POLYG = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
Class CPoint
    Implements _IShape
    '**********************************************************************************
    '
    ' Class Name:               C_Point
    '
    ' Purpose:                  A single point.
    '
    ' Creation Date:            April 5, 1998
    '
    ' Derived From Base Class:  None
    '
    ' Requirements:
    '
    '***********************************************************************************
    Private Xcoord As Double
    Private Ycoord As Double
    Private NullShape As Boolean
    '
    ' Public Access Methods in C_Point Interface
    '
    Public Property X() As Double
        'DESCRIPTION: For the X coordinate.
        '
        ' TYPICAL SYNTAX EXAMPLE: MyPoint.X = 5
        '
        ' PARAMETERS: dblPassed -- the value (in map or drawing units) to be assigned to
        '                          the value of the X-coordinate
        '
        ' PEERS: MyPoint.Y
        '
        ' USES: none
        '
        ' RETURNS: none
        Get

            X = Xcoord
        End Get
        Set(ByVal Value As Double)

            Xcoord = Value
        End Set
    End Property
    Public Property Y() As Double
        'DESCRIPTION: For the Y coordinate.
        '
        ' TYPICAL SYNTAX EXAMPLE: MyPoint.Y = 5
        '
        ' PARAMETERS: dblPassed -- the value (in map or drawing units) to be assigned to
        '                          the value of the Y-coordinate
        '
        ' PEERS: MyPoint.X
        '
        ' USES: none
        '
        ' RETURNS: none

        Get
            Y = Ycoord
        End Get
        Set(ByVal Value As Double)
            Ycoord = Value
        End Set
    End Property
    '
    ' Public Access Methods in _IShape Interface
    '
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property

    '
    ' Implements the following properties in the C_IShape Interface
    '
    Private ReadOnly Property _IShape_Bottom() As Double Implements _IShape.Bottom
        Get
            ' A point's extent collapses onto itself: Left and Right both return X, and Top and
            ' Bottom both return Y.
            _IShape_Bottom = Ycoord
        End Get
    End Property
    Private ReadOnly Property _IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            _IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property _IShape_Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            _IShape_Left_Renamed = Xcoord
        End Get
    End Property
    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Private ReadOnly Property _IShape_Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            _IShape_Right_Renamed = Xcoord
        End Get
    End Property
    Private ReadOnly Property _IShape_Top() As Double Implements _IShape.Top
        Get
            _IShape_Top = Ycoord
        End Get
    End Property
    Private Function _IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        'DESCRIPTION: returns the distance to the passed shape
        '
        'PARAMETERS: aShape as an IShape interface
        '
        'USES: null
        '
        'RETURNS: double

        On Error GoTo ErrorHandler
        Dim aIShape As _IShape

        ' Throws if aShape does not implement _IShape; the error is re-raised by ErrorHandler.
        aIShape = CType(aShape, _IShape)
        ' Raised inside the handler's scope, so it leaves through ErrorHandler with this number
        ' and source unchanged. Either side being null stops the measurement.
        If aIShape.IsNull Or NullShape Then
            Err.Raise(vbObjectError + 530, "CPoint::IShape_Distance", "Cannot compute distance to a null shape")
        End If

        ' Any other type name, such as CRect, matches no case and the function returns the default
        ' 0.
        Select Case TypeName(aShape)
            Case "CPoint"
                _IShape_Distance = DistanceToPoint(CType(aShape, CPoint))
            Case "CPolyLine"
                _IShape_Distance = DistanceToPolyLine(CType(aShape, CPolyLine))
            Case "CPolygon"
                _IShape_Distance = DistanceToPolygon(CType(aShape, CPolygon))
        End Select
        Exit Function
ErrorHandler:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Private Function DistanceToPoint(ByRef aPoint As CPoint) As Double
        'DESCRIPTION: Returns the distance between this and the supplied
        ' C_Points.
        '
        ' USES: None.
        '
        ' PARAMETERS: aPoint -- the object to measure to.
        '
        ' RETURNS: A double containing the distance in pre-set units.
        '
        ' SPECIAL CONDITIONS: None.
        '
        ' SPECIAL NOTES:
        '    Reference Point Distances (all computed in this class):
        '       C_Point   - C_Point :  no error ( returns the abs distance)
        '       C_Point   - C_PolyLine : method computes D to each of the
        '                              shapes components, take shortest
        '       C_Point   - C_Polygon : method computes D to each of the
        '                              shapes components, take shortest
        On Error GoTo ErrorHandler
        ' An exact match returns 0 directly.
        If ((Xcoord = aPoint.X) And (Ycoord = aPoint.Y)) Then
            DistanceToPoint = 0
        Else
            ' Plain Euclidean distance in the same units as the coordinates. Example: (0,0) to
            ' (3,4) gives sqrt(9+16)=5.
            DistanceToPoint = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
        End If
        Exit Function

ErrorHandler:
        Err.Source = "CPoint::DistanceToPoint"
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Function
    Private Function DistanceToPolyLine(ByRef aPolyLine As CPolyLine) As Double
        'DESCRIPTION:  Returns the distance between this and the
        '              supplied C_PolyLine object
        '
        ' PARAMETERS: aPolyLine -- the object to measure to.
        '
        ' RETURNS: A double containing the distance in pre-set units.
        '
        ' SPECIAL CONDITIONS: None.
        '
        ' Find the vertex of each part closest to the point, then measure
        ' the perpendicular distance to the segments on either side of that
        ' vertex, keeping the shortest distance found.
        '
        Dim bFirst As Boolean
        Dim i As Integer
        Dim segLength, minDist, dist As Double
        Dim aPart As CPart
        Dim partNum As Integer
        ' Sized to Count so that indices 1 to Count match part numbers; index 0 is unused. With no
        ' parts both loops are skipped and the result is 0.
        Dim nearestIndex(aPolyLine.Count) As Integer
        bFirst = False
        partNum = 0
        Dim aPoint, basePoint, neighbor1, neighbor2 As CPoint
        Dim pointNum As Integer
        Dim projection As Double
        Dim bTwoSegments As Boolean
        Dim dx, px, projX, dy, py, projY As Double
        Dim nearest As Integer

        ' First pass: minDist becomes the shortest distance to any vertex of any part, and
        ' nearestIndex records one vertex per part to test neighboring segments against. Parts and
        ' points are numbered from 1 to match nearestIndex and Item.
        For Each aPart In aPolyLine
            partNum = partNum + 1
            pointNum = 0
            For Each aPoint In aPart
                pointNum = pointNum + 1
                If pointNum = 1 Then
                    ' The very first vertex seeds minDist, so every later comparison has a
                    ' starting value.
                    If Not bFirst Then
                        minDist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                        nearestIndex(partNum) = pointNum
                        bFirst = True
                    Else
                        dist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                        ' Each part's nearest index starts at its first vertex. Because minDist is
                        ' shared across parts, it moves to a later vertex only when that vertex
                        ' beats every vertex seen so far in all parts.
                        nearestIndex(partNum) = pointNum
                        If dist < minDist Then minDist = dist
                    End If
                Else
                    dist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                    If dist < minDist Then
                        minDist = dist
                        nearestIndex(partNum) = pointNum
                    End If
                End If
            Next aPoint
        Next aPart

        ' Second pass reads Item(2) or Item(pointNum - 1) for every part, so each part must hold
        ' at least two points or Item raises.
        For i = 1 To aPolyLine.Count
            aPart = aPolyLine.Item(i)
            pointNum = aPart.Count
            nearest = nearestIndex(i)
            ' An endpoint of an open line has only one adjoining segment, so only neighbor1 is
            ' tested there.
            If nearest = 1 Then
                basePoint = aPart.Item(1)
                neighbor1 = aPart.Item(2)
                bTwoSegments = False
            ElseIf nearest = pointNum Then
                basePoint = aPart.Item(pointNum)
                neighbor1 = aPart.Item(pointNum - 1)
                bTwoSegments = False
            Else
                basePoint = aPart.Item(nearestIndex(i))
                neighbor1 = aPart.Item(nearestIndex(i) - 1)
                neighbor2 = aPart.Item(nearestIndex(i) + 1)
                bTwoSegments = True
            End If
            dx = neighbor1.X - basePoint.X
            dy = neighbor1.Y - basePoint.Y
            px = Xcoord - basePoint.X
            py = Ycoord - basePoint.Y
            segLength = System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2))
            ' Scalar projection of the point onto the segment, measured from basePoint. Example:
            ' basePoint (0,0), neighbor (4,0), point (2,3) gives dx=4, dy=0, px=2, py=3,
            ' segLength=4 and projection=(8+0)/4=2.
            projection = (dx * px + dy * py) / segLength
            ' A projection of zero or less puts the foot at or behind basePoint, so the vertex
            ' distance stands. When two consecutive points coincide, segLength is 0 and the
            ' projection is 0/0 = NaN. NaN > 0 is False, so that segment is skipped rather than
            ' raising.
            If projection > 0 Then
                ' Scales the unit direction (dx, dy)/segLength by the projection to get the foot
                ' of the perpendicular relative to basePoint. In the example projX=2*1/4*4=2 and
                ' projY=0, so dist=sqrt(0^2+3^2)=3.
                projX = projection * 1 / segLength * dx
                projY = projection * 1 / segLength * dy
                ' The perpendicular distance counts only when the foot lies inside the segment. If
                ' it falls past the neighbor, the vertex distances from the first pass already
                ' cover that case.
                If System.Math.Sqrt(System.Math.Pow(projX, 2) + System.Math.Pow(projY, 2)) < segLength Then
                    dist = System.Math.Sqrt(System.Math.Pow(px - projX, 2) + System.Math.Pow(py - projY, 2))
                    If dist < minDist Then minDist = dist
                End If
            End If
            ' Only an interior vertex has a second segment. A neighbor2 left over from an earlier
            ' part is ignored because bTwoSegments is False.
            If bTwoSegments Then
                dx = neighbor2.X - basePoint.X
                dy = neighbor2.Y - basePoint.Y
                px = Xcoord - basePoint.X
                py = Ycoord - basePoint.Y
                segLength = System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2))
                projection = (dx * px + dy * py) / segLength
                If projection > 0 Then
                    projX = projection * 1 / segLength * dx
                    projY = projection * 1 / segLength * dy
                    If System.Math.Sqrt(System.Math.Pow(projX, 2) + System.Math.Pow(projY, 2)) < segLength Then
                        dist = System.Math.Sqrt(System.Math.Pow(px - projX, 2) + System.Math.Pow(py - projY, 2))
                        If dist < minDist Then minDist = dist
                    End If
                End If
            End If
        Next i
        DistanceToPolyLine = minDist
    End Function
    Private Function DistanceToPolygon(ByRef aPolygon As CPolygon) As Double
        'DESCRIPTION:  Returns the distance between this and the
        '              supplied C_Polygon object
        '
        ' PARAMETERS: aPolygon -- the object to measure to.
        '
        ' RETURNS: A double containing the distance in pre-set units.
        '
        ' Find the vertex of each ring closest to the point, then measure
        ' the perpendicular distance to the two edges meeting at that vertex,
        ' keeping the shortest distance found.
        '
        Dim bFirst As Boolean
        Dim i As Integer
        Dim segLength, minDist, dist As Double
        Dim aPart As CPart
        Dim partNum As Integer
        Dim nearestIndex(aPolygon.Count) As Integer
        bFirst = False
        partNum = 0
        Dim aPoint, basePoint, neighbor1, neighbor2 As CPoint
        Dim pointNum As Integer
        Dim projection, dx, px, projX, dy, py, projY As Double
        Dim nearest As Integer

        For Each aPart In aPolygon
            partNum = partNum + 1
            pointNum = 0
            For Each aPoint In aPart
                pointNum = pointNum + 1
                If pointNum = 1 Then
                    If Not bFirst Then
                        minDist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                        nearestIndex(partNum) = pointNum
                        bFirst = True
                    Else
                        dist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                        nearestIndex(partNum) = pointNum
                        If dist < minDist Then minDist = dist
                    End If
                Else
                    dist = System.Math.Sqrt(System.Math.Pow(Xcoord - aPoint.X, 2) + System.Math.Pow(Ycoord - aPoint.Y, 2))
                    If dist < minDist Then
                        minDist = dist
                        nearestIndex(partNum) = pointNum
                    End If
                End If
            Next aPoint
        Next aPart

        For i = 1 To aPolygon.Count
            aPart = aPolygon.Item(i)
            pointNum = aPart.Count
            nearest = nearestIndex(i)
            ' Rings are treated as closed, with the last point repeating the first, so the two
            ' edges at the first vertex run to Item(2) and to Item(pointNum - 1), the point just
            ' before the repeated closing point. In a ring of three points both neighbors are
            ' Item(2).
            If nearest = 1 Then
                basePoint = aPart.Item(1)
                neighbor1 = aPart.Item(2)
                neighbor2 = aPart.Item(pointNum - 1)
            ElseIf nearest = pointNum Then
                basePoint = aPart.Item(pointNum)
                neighbor1 = aPart.Item(pointNum - 1)
                neighbor2 = aPart.Item(2)
            Else
                basePoint = aPart.Item(nearestIndex(i))
                neighbor1 = aPart.Item(nearestIndex(i) - 1)
                neighbor2 = aPart.Item(nearestIndex(i) + 1)
            End If
            dx = neighbor1.X - basePoint.X
            dy = neighbor1.Y - basePoint.Y
            px = Xcoord - basePoint.X
            py = Ycoord - basePoint.Y
            segLength = System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2))
            projection = (dx * px + dy * py) / segLength
            If projection > 0 Then
                projX = projection * 1 / segLength * dx
                projY = projection * 1 / segLength * dy
                If System.Math.Sqrt(System.Math.Pow(projX, 2) + System.Math.Pow(projY, 2)) < segLength Then
                    dist = System.Math.Sqrt(System.Math.Pow(px - projX, 2) + System.Math.Pow(py - projY, 2))
                    If dist < minDist Then minDist = dist
                End If
            End If
            ' Unlike the polyline, every ring vertex has two edges, so the second edge is always
            ' tested.
            dx = neighbor2.X - basePoint.X
            dy = neighbor2.Y - basePoint.Y
            px = Xcoord - basePoint.X
            py = Ycoord - basePoint.Y
            segLength = System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2))
            projection = (dx * px + dy * py) / segLength
            If projection > 0 Then
                projX = projection * 1 / segLength * dx
                projY = projection * 1 / segLength * dy
                If System.Math.Sqrt(System.Math.Pow(projX, 2) + System.Math.Pow(projY, 2)) < segLength Then
                    dist = System.Math.Sqrt(System.Math.Pow(px - projX, 2) + System.Math.Pow(py - projY, 2))
                    If dist < minDist Then minDist = dist
                End If
            End If
        Next i
        DistanceToPolygon = minDist

    End Function
    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        ' Every new point starts as not null, so it can be measured.
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
''' <summary>
''' Keeps its points in insertion order, and keeps Extent as their bounding box through Add and
''' Remove.
''' </summary>
Class CPart
    Implements System.Collections.IEnumerable

    '**********************************************************************************
    '
    ' Class Name:               CPart
    '
    ' Purpose:                  A complex part that describes the part of a polygon or
    '                           polyline feature that is generally composed of points
    '                           with constant topology.  May describe portions lines or
    '                           polygons (but not both).
    '
    ' Creation Date:            April 8, 1998
    '
    ' Notes:                    Used by Polylines and polygons to describe multiple
    '                           parts (for rings, islands, etc)
    '
    ' Requirements:             C_Point, C_IShape.
    '
    '***********************************************************************************


    Private part As Collection
    Private Extent As CRect
    '
    ' Access methods for various properties of this object
    '
    Public Property Left_Renamed() As Double
        Get
            Left_Renamed = Extent.Left_Renamed
        End Get
        Set(ByVal Value As Double)
            Extent.Left_Renamed = Value
        End Set
    End Property
    Public Property Right_Renamed() As Double
        Get
            Right_Renamed = Extent.Right_Renamed
        End Get
        Set(ByVal Value As Double)
            Extent.Right_Renamed = Value
        End Set
    End Property
    Public Property Top() As Double
        Get
            Top = Extent.Top
        End Get
        Set(ByVal Value As Double)
            Extent.Top = Value
        End Set
    End Property
    Public Property Bottom() As Double
        Get
            Bottom = Extent.Bottom
        End Get
        Set(ByVal Value As Double)
            Extent.Bottom = Value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = part.Count
        End Get
    End Property
    Public Function Item(ByVal index As Integer) As CPoint
        'DESCRIPTION: Method enables client to extract C_Point objects from the
        '   collection of points that describes a C_Part object.
        '   ie.   aCPoint = mypart.item(3)
        '              - means to set a C_Point object called aCPoint
        '                equal to the third point in the collection of
        '                points referred to by mypart (a CPart)
        '
        'PARAMETERS: integer as the index to the array
        '
        'USES:  CPart collection object
        '
        'RETURNS: C_Point object
        On Error GoTo ErrorHandler
        ' Indices start at 1. An index out of range raises, and the handler passes the same error
        ' on.
        Item = part.Item(index)

        Exit Function
ErrorHandler: ' Clean up

        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        'DESCRIPTION: Clients use this method to loop thru a collection of
        ' C_Point objects using "for each" syntax (ie. mypart is CPart)
        '             For each mypoint in mypart
        '                 code to reference each C_Point object in the collection
        '             Next
        '
        'PARAMETERS: none
        '
        'RETURNS: IEnumerator interface on the private collection
        '
        ' USES: part (private collection object)
        GetEnumerator = part.GetEnumerator()
    End Function
    Public Sub Remove(ByVal index As Integer)
        'DESCRIPTION: Remove a single point from the part
        '
        'PARAMETERS: index -- an integer that specifies the index to the point to remove
        '
        'USES:  part collection object and Extent object
        '       contained by this class.
        On Error GoTo ErrorHandler
        Dim aPoint As CPoint
        Dim i As Integer
        ' After removal the extent is rebuilt from the remaining points so it shrinks to fit. If
        ' no points remain, the loop does not run and the extent keeps its previous values.
        part.Remove(index)
        i = 1
        For Each aPoint In part
            ' The first remaining point resets all four sides before the others widen them.
            If i = 1 Then
                Extent.Left_Renamed = aPoint.X
                Extent.Right_Renamed = aPoint.X
                Extent.Bottom = aPoint.Y
                Extent.Top = aPoint.Y
            Else
                If aPoint.X < Extent.Left_Renamed Then
                    Extent.Left_Renamed = aPoint.X
                ElseIf aPoint.X > Extent.Right_Renamed Then
                    Extent.Right_Renamed = aPoint.X
                End If
                If aPoint.Y < Extent.Bottom Then
                    Extent.Bottom = aPoint.Y
                ElseIf aPoint.Y > Extent.Top Then
                    Extent.Top = aPoint.Y
                End If
            End If
            i = i + 1
        Next aPoint


        Exit Sub
ErrorHandler:
        Err.Source = "CPart::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    Public Sub Add(ByVal aPoint As CPoint)
        'DESCRIPTION: Add a point to the part
        '
        'PARAMETERS: aPoint -- a C_Point to add to this points collection object
        '
        'USES: part collection object and Extent object
        '      contained by this class, keeping track of the bounding box
        On Error GoTo ErrorHandler
        ' TypeName of Nothing is "Nothing", so a missing point is rejected here as well. The raise
        ' jumps to ErrorHandler and the point is not added.
        If TypeName(aPoint) <> "CPoint" Then
            Err.Raise(vbObjectError + 527, "CPart::Add", "CPart can only accept objects of type CPoint")
        End If

        ' Add a point to the extent bounding box where needed
        If part.Count = 0 Then
            ' The first point collapses the extent onto itself, so left equals right and top
            ' equals bottom. Make copies the coordinates, so later changes to aPoint do not move
            ' the extent.
            Extent.Make(aPoint, aPoint)
        Else
            ' ElseIf is enough because Left is never greater than Right. A point cannot be both
            ' left of Left and right of Right, and the same holds for Bottom and Top.
            If aPoint.X < Extent.Left_Renamed Then
                Extent.Left_Renamed = aPoint.X
            ElseIf aPoint.X > Extent.Right_Renamed Then
                Extent.Right_Renamed = aPoint.X
            End If
            If aPoint.Y < Extent.Bottom Then
                Extent.Bottom = aPoint.Y
            ElseIf aPoint.Y > Extent.Top Then
                Extent.Top = aPoint.Y
            End If
        End If

        ' Add the point to the collection
        part.Add(aPoint)

        Exit Sub

ErrorHandler:

        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Sub
    Private Sub Class_Initialize_Renamed() 'UPGRADE_NOTE: Class_Initialize was upgraded to Class_Initialize_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        'Instantiate extent object and point collection object
        part = New Collection
        ' Extent starts at 0 on every side; the first Add replaces it.
        Extent = New CRect
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed() 'UPGRADE_NOTE: Class_Terminate was upgraded to Class_Terminate_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        part = Nothing
        Extent = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
''' <summary>
''' The ProgId lets COM clients create this class by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("CoordPair_NET.CoordPair")> Public Class CoordPair

    Dim m_xVal As Double
    Dim m_yVal As Double

    Public Property xVal() As Double
        Get
            xVal = m_xVal
        End Get
        Set(ByVal Value As Double)
            m_xVal = Value
        End Set
    End Property
    Public Property yVal() As Double
        Get
            yVal = m_yVal
        End Get
        Set(ByVal Value As Double)
            m_yVal = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns a new pair and leaves this instance unchanged. X and Y are only read, even though
    ''' they are passed ByRef.
    ''' </summary>
    Public Function MakeCoordPair(ByRef X As Double, ByRef Y As Double) As CoordPair
        MakeCoordPair = New CoordPair
        MakeCoordPair.xVal = X
        MakeCoordPair.yVal = Y
    End Function
End Class
Class CNullShape
    Public Sub New()
        MyBase.New()
    End Sub
End Class

''' <summary>
''' Stores an ordered set of CPoint objects and keeps the bounding rectangle Extent in step as
''' points are added, exposing its edges through _IShape. Add is the only method that widens Extent
''' from the points. Remove takes a point out without touching Extent, and the Friend edge setters
''' overwrite Extent directly. A null flag, written by SetNull or MakeNull, is kept apart from the
''' point count. Enumeration and Item read straight from the underlying Collection.
''' </summary>
Friend Class CMultiPoint : Implements _IShape : Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Bounding box of the points, prepared by the constructor and changed only by Add or the
    ''' Friend edge setters.
    ''' </summary>
    Private Extent As CRect
    Private MULTIP As Collection
    Private NullShape As Boolean
    Public ReadOnly Property Count() As Integer
        Get
            Count = MULTIP.Count
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = MULTIP.GetEnumerator()
    End Function
    ''' <summary>
    ''' The index is 1-based, as in a Visual Basic Collection; an out-of-range index raises an
    ''' error, which the handler passes on.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As CPoint
        On Error GoTo Item_VBErr
        Item = CType(MULTIP.Item(index), CPoint)
        Exit Function
Item_VBErr:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function
    Public Sub Add(ByVal aPoint As CPoint)
        On Error GoTo Add_VBErr
        ' TypeName of Nothing is "Nothing", so a missing point is rejected here along with every
        ' non-CPoint object.
        If TypeName(aPoint) = "CPoint" Then
            ' The first point sets all four edges to itself, and later points only widen them. For
            ' (2,5) then (4,1) the result is Left 2, Right 4, Bottom 1, Top 5.
            If MULTIP.Count = 0 Then
                Extent.Left_Renamed = aPoint.X
                Extent.Right_Renamed = aPoint.X
                Extent.Bottom = aPoint.Y
                Extent.Top = aPoint.Y
            Else
                If aPoint.X < Extent.Left_Renamed Then Extent.Left_Renamed = aPoint.X
                If aPoint.X > Extent.Right_Renamed Then Extent.Right_Renamed = aPoint.X
                If aPoint.Y < Extent.Bottom Then Extent.Bottom = aPoint.Y
                If aPoint.Y > Extent.Top Then Extent.Top = aPoint.Y
            End If
        Else
            Err.Raise(&H8004020F, "CMultiPoint::Add", "CMultiPoint Add can only accept objects of type CPoints")
        End If
        ' The point is stored only after the type check and extent update, so a raise above leaves
        ' the collection unchanged.
        MULTIP.Add(aPoint)
        Exit Sub
Add_VBErr:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        On Error GoTo Remove_VBErr
        ' Extent is not recalculated, so its edges can still reflect the removed point.
        MULTIP.Remove(index)
        Exit Sub
Remove_VBErr:
        Err.Source = "CMultiPoint::Remove"
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub
    Private Function IShape_Distance(ByRef aShape As Object) As Double Implements _IShape.Distance
        MsgBox("NOT IMPLEMENTED")
    End Function
    Private Sub Class_Initialize_Renamed()
        Extent = New CRect
        Extent.MakeEmpty()
        MULTIP = New Collection
        ' A new shape starts as not null even though it holds no points.
        NullShape = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Friend WriteOnly Property SetNull() As Boolean
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    ''' <summary>
    ''' These setters write the extent directly. A later Add widens from these values while the
    ''' collection holds points, but overwrites them when it is empty.
    ''' </summary>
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
    Private ReadOnly Property Bottom1() As Double Implements _IShape.Bottom
        Get
            Bottom1 = Extent.Bottom
        End Get
    End Property
    Private ReadOnly Property IShape_IsNull() As Boolean Implements _IShape.IsNull
        Get
            IShape_IsNull = NullShape
        End Get
    End Property
    Private ReadOnly Property Left1() As Double Implements _IShape.Left_Renamed
        Get
            Left1 = Extent.Left_Renamed
        End Get
    End Property
    ''' <summary>
    ''' Writes the same flag as SetNull, through the interface.
    ''' </summary>
    Private WriteOnly Property _IShape_MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)
            NullShape = Value
        End Set
    End Property
    Private ReadOnly Property Right1() As Double Implements _IShape.Right_Renamed
        Get
            Right1 = Extent.Right_Renamed
        End Get
    End Property
    Private ReadOnly Property Top1() As Double Implements _IShape.Top
        Get
            Top1 = Extent.Top
        End Get
    End Property
    ''' <summary>
    ''' Called from Finalize to release the extent and the collection.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Extent = Nothing
        MULTIP = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class

' Reads a shapefile through the CShapeFile library in two ways. GetArrays calls GetNextObject
' until it returns Nothing. GetNextObject walks the file one shape part at a time and turns each
' point, multipoint point, polyline part or polygon part into a BoundaryObject, while a progress
' dialog tracks the shape count. MoveToObject, after OpenSHPFile, loads one part of one shape into
' parallel X and Y arrays that numPairs, xVal and yVal expose. Both paths share SFile1:
' GetNextObject and OpenSHPFile open it only when it is Nothing, and GetNextObject and
' MoveToObject release it when they finish, so a finished read restarts from the first shape.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports BoundaryObject

Public Class SHPtoArrayNET
	
    Enum shapeType
        shpPoint
        shpLine
        shpPolygon
    End Enum

    ''' <summary>
    ''' The shape loaded by MoveToObject: m_curPairX and m_curPairY hold its coordinates at indexes
    ''' 0 to m_curNumPairs - 1, and NewShape sets them together.
    ''' </summary>
    Private m_curShapeType As shapeType
    Private m_curNumPairs As Long
    Private m_curPairX() As Double
    Private m_curPairY() As Double
    Private m_curDesc As String
    Private m_curNumParts As Long
    ''' <summary>
    ''' Results of GetArrays. m_numObjects is both the count and the next free index, and neither is
    ''' reset, so a second call appends after the first call's objects.
    ''' </summary>
    Private m_array() As BoundaryObject.BoundaryObject
    Private m_numObjects As Integer
    ''' <summary>
    ''' Progress dialog, created on the first GetNextObject call and released when reading ends.
    ''' </summary>
    Dim pc1 As mbiProgressFormsNET._MBIPFProgressControl

    ''' <summary>
    ''' Open shapefile shared by every reader here. Nothing means no file is open, and that is how
    ''' GetNextObject and OpenSHPFile decide to open one.
    ''' </summary>
    Private SFile1 As CShapeFile

    ''' <summary>
    ''' Collects each object GetNextObject yields and returns m_array through VB6.CopyArray. Reading
    ''' stops at the first Nothing, which comes at end of file, on cancel, on an unsupported file
    ''' type or on an error, so a failed read returns the objects gathered so far.
    ''' </summary>
    Function GetArrays(ByRef sFileName As String) As BoundaryObject.BoundaryObject()

        Do
            Dim SO As BoundaryObject.BoundaryObject = Nothing
            SO = New BoundaryObject.BoundaryObject
            SO = GetNextObject(sFileName)
            If (SO Is Nothing) Then
                Exit Do
            Else
                ' The upper bound m_numObjects adds exactly one slot: with 3 objects stored, the
                ' array grows to indexes 0 to 3 and the new one goes at 3.
                ReDim Preserve m_array(m_numObjects)
                m_array(m_numObjects) = SO
                m_numObjects = m_numObjects + 1
            End If
        Loop

        GetArrays = VB6.CopyArray(m_array)
        Exit Function

    End Function

    ''' <summary>
    ''' Read position kept between GetNextObject calls. loopCount is the 1-based index of the
    ''' current shape out of loopTotal. OpenOnce is True while a multi-part shape is being given
    ''' out. partCounter is the 1-based part or multipoint point within partTotal, and partTotal
    ''' above 0 means a shape is in progress.
    ''' </summary>
    Dim OpenOnce As Boolean
    Dim loopCount As Integer
    Dim loopTotal As Integer
    Dim partCounter As Integer
    Dim partTotal As Integer

    ''' <summary>
    ''' Returns the next BoundaryObject, one per point or per part, or Nothing when reading ends. A
    ''' polyline with parts A and B is returned over two calls, and only after the last part does
    ''' loopCount move to the next shape.
    ''' </summary>
    Function GetNextObject(ByRef sFileName As String) As Object
        Dim File1 As CFileName
        Dim SP1 As CoordPair
        Dim BNDObject As BoundaryObject.BoundaryObject
        Dim SP2 As CoordPair
        Dim pts As CMultiPoint
        Dim pt As CPoint
        Dim poly As CPolygon
        Dim line As CPolyLine
        Dim part As CPart
        Dim tmpShape As _IShape

        File1 = New CFileName
        SP1 = New CoordPair
        SP2 = New CoordPair

        On Error GoTo handleErrors

        ' Only the first call opens the file and shows the progress dialog. This is also the only
        ' place loopCount and the part state are reset, so a read left inside a shape by a cancel
        ' or an error starts again at the first shape.
        If (SFile1 Is Nothing) Then

            File1.SetFileSpec = sFileName
            SFile1 = New CShapeFile
            SFile1.SetFileSpec(File1, CShapeFile.OPENCREATE.OPENIT)

            loopTotal = SFile1.Count
            loopCount = 0
            OpenOnce = False
            partTotal = 0

            pc1 = New mbiProgressFormsNET.MBIPFProgressControl
            pc1.dialogTitle = "Read ShapeFile "
            pc1.macroDescription = "Reading " & Chr(13) & Chr(10) & sFileName
            pc1.cancelEnabled = True
            pc1.numTasks = loopTotal
            pc1.displayDialog()
        End If

        ' Ends once the last shape is reached and it is either single-part or has given all its
        ' parts. For example, loopTotal 2, loopCount 2, OpenOnce True and partCounter 3 of
        ' partTotal 3 returns Nothing.
        If loopCount >= loopTotal And (OpenOnce = False Or partCounter >= partTotal) Then
            GetNextObject = Nothing
            GoTo GetNextObjectNoneLeft
        End If

        BNDObject = Nothing


        ' Steps the part cursor before reading. After the last part it clears the shape state so
        ' the next shape is taken; otherwise it moves to the next part of the same shape. A
        ' partTotal of 0 or below makes the next shape's case load its own count.
        If (partTotal > 0) Then
            If (partCounter >= partTotal) Then
                OpenOnce = False
                partTotal = -1
                partCounter = 0
            Else
                partCounter = partCounter + 1
            End If
        End If

        ' loopCount advances only when no shape is in progress, so Item(loopCount) is 1-based: the
        ' first call moves it from 0 to 1.
        If (OpenOnce = False) Then
            loopCount = loopCount + 1
        End If

        pc1.numTasksCompleted = loopCount

        ' A cancel in the dialog ends reading as if the file were exhausted, and the result stays
        ' Nothing.
        If pc1.cancelFlag Then
            BNDObject = Nothing
            GoTo GetNextObjectNoneLeft
        End If

        Select Case SFile1.FileType()

            Case CShapeFile.SHAPEFILETYPE.typePoint


                ' A point has one pair, so no part state is kept and the next call moves on to the
                ' next shape.
                OpenOnce = False


                pt = SFile1.Item(loopCount)
                tmpShape = pt

                pc1.microDescription = "Shape " & loopCount & " of " & loopTotal

                If (tmpShape.IsNull = False) Then
                    BNDObject = New BoundaryObject.BoundaryObject
                    BNDObject.ObjectType = BoundaryObject.BoundaryType.bndPoint
                    BNDObject.AddPair(SPairToBPair(SP1.MakeCoordPair(pt.X, pt.Y)))
                    BNDObject.Desc = " "
                    BNDObject.Comment = " "
                End If

            Case CShapeFile.SHAPEFILETYPE.typeMultiPoint

                ' A multipoint is read like a multi-part shape, one point per call, with
                ' partCounter picking the point.
                OpenOnce = True

                pts = SFile1.Item(loopCount)
                tmpShape = pts

                If tmpShape.IsNull = False Then
                    ' The count is loaded only at the start of a shape. On later calls partTotal
                    ' is already positive and partCounter was stepped above.
                    If (partTotal <= 0) Then
                        partTotal = pts.Count
                        partCounter = 1
                    End If

                    pc1.microDescription = "Shape " & loopCount & " of " & loopTotal & Chr(13) & Chr(10) & "Object " & partCounter & " of " & partTotal

                    pt = pts.Item(partCounter)
                    tmpShape = pt

                    BNDObject = New BoundaryObject.BoundaryObject
                    BNDObject.ObjectType = BoundaryObject.BoundaryType.bndPoint
                    BNDObject.Desc = " "
                    BNDObject.Comment = " "
                    BNDObject.AddPair(SPairToBPair(SP1.MakeCoordPair(pt.X, pt.Y)))
                End If

            Case CShapeFile.SHAPEFILETYPE.typePolyLine

                'Open this SHpFile as a polyLine

                OpenOnce = True

                line = SFile1.Item(loopCount)
                tmpShape = line
                If (tmpShape.IsNull = False) Then

                    If (partTotal <= 0) Then
                        partTotal = line.Count
                        partCounter = 1
                    End If

                    pc1.microDescription = "Shape " & loopCount & " of " & loopTotal & Chr(13) & Chr(10) & "Object " & partCounter & " of " & partTotal

                    BNDObject = New BoundaryObject.BoundaryObject
                    BNDObject.ObjectType = BoundaryObject.BoundaryType.bndLine
                    BNDObject.Desc = " "
                    BNDObject.Comment = " "
                    ' Each point of the selected part becomes a pair, in the order For Each yields
                    ' them.
                    part = line.Item(partCounter)

                    For Each pt In part
                        BNDObject.AddPair(SPairToBPair(SP1.MakeCoordPair(pt.X, pt.Y)))
                    Next pt

                End If

            Case CShapeFile.SHAPEFILETYPE.typePolygon


                OpenOnce = True


                poly = SFile1.Item(loopCount)
                tmpShape = poly
                If (tmpShape.IsNull = False) Then

                    If (partTotal <= 0) Then
                        partTotal = poly.Count
                        partCounter = 1
                    End If

                    pc1.microDescription = "Shape " & loopCount & " of " & loopTotal & Chr(13) & Chr(10) & "Object " & partCounter & " of " & partTotal

                    BNDObject = New BoundaryObject.BoundaryObject
                    BNDObject.ObjectType = BoundaryObject.BoundaryType.bndPolygon
                    BNDObject.Desc = " "
                    BNDObject.Comment = " "
                    part = poly.Item(partCounter)

                    For Each pt In part
                        BNDObject.AddPair(SPairToBPair(SP1.MakeCoordPair(pt.X, pt.Y)))
                    Next pt

                End If

            ' An unsupported file type ends reading at once and releases the file.
            Case Else

                BNDObject = Nothing
                GoTo GetNextObjectNoneLeft

        End Select

        ' A null shape gives no object, so reading goes on with the next shape.
        If BNDObject Is Nothing Then
            ' Clearing OpenOnce makes the recursive call advance loopCount past the null shape
            ' instead of reading it again. Each consecutive null shape adds one level of
            ' recursion.
            OpenOnce = False
            GetNextObject = GetNextObject(sFileName)
            Exit Function
        End If
        GetNextObject = BNDObject

        Exit Function

' Releases the file and the dialog. With SFile1 Nothing, a later call opens the file again and
' starts from the first shape.
GetNextObjectNoneLeft:

        pc1.microDescription = "Cleaning up..."

        File1 = Nothing
        SFile1.Class_Terminate_Renamed()
        SFile1 = Nothing
        pc1.hideDialog()
        pc1 = Nothing

        Exit Function

' Any error releases the file and returns Nothing, which ends a GetArrays loop with the objects
' read so far.
handleErrors:

        If Not SFile1 Is Nothing Then SFile1.Class_Terminate_Renamed()
        SFile1 = Nothing
        If Not pc1 Is Nothing Then pc1.hideDialog()
        GetNextObject = Nothing

    End Function

    ''' <summary>
    ''' Copies the coordinates into a new BoundaryObject.CoordPair, so each stored pair is its own
    ''' object.
    ''' </summary>
    Private Function SPairToBPair(ByVal SPair As CoordPair) As BoundaryObject.CoordPair
        Dim BPair As BoundaryObject.CoordPair
        BPair = New BoundaryObject.CoordPair
        BPair.xVal = SPair.xVal
        BPair.yVal = SPair.yVal
        SPairToBPair = BPair
    End Function

    ''' <summary>
    ''' Loads one part (idxPart, 1-based) of shape idxShape (0-based) into m_curPairX and m_curPairY at
    ''' indexes 0 to numPairs - 1. It needs a file opened by OpenSHPFile, and it releases that file
    ''' on every exit, so each call needs a new open. Returns False for a shape past Count, an
    ''' unsupported type or an error.
    ''' </summary>
    Function MoveToObject(ByVal idxShape As Long, Optional ByVal idxPart As Long = 1) As Boolean

        Dim File1 As CFileName
        Dim SP1 As CoordPair
        Dim SP2 As CoordPair
        Dim pts As CMultiPoint
        Dim pt As CPoint
        Dim poly As CPolygon
        Dim line As CPolyLine
        Dim part As CPart
        Dim counter As Long

        File1 = New CFileName
        SP1 = New CoordPair
        SP2 = New CoordPair

        On Error GoTo handleErrors

        ' idxShape is 0-based while Item is 1-based. With Count 5 the valid values are 0 to 4, and
        ' Item(idxShape + 1) maps 0 to the first shape.
        If idxShape >= SFile1.Count Then
            MoveToObject = False
            GoTo MoveToObjectNoneLeft
        End If

        Select Case SFile1.FileType()

            Case CShapeFile.SHAPEFILETYPE.typePoint

                pt = SFile1.Item(idxShape + 1)

                If Not pt Is Nothing Then
                    ' A point shape loads as one pair at index 0, with one part.
                    NewShape(" ", 1, shapeType.shpPoint, 1)
                    AddPair(pt.X, pt.Y, 0)
                End If

            Case CShapeFile.SHAPEFILETYPE.typeMultiPoint

                Debug.Assert(False)

                ' A multipoint loads all its points; idxPart must still name one of them.
                pts = SFile1.Item(idxShape + 1)
                ' Here nParts is the point count, which matches the one-point-per-part view that
                ' GetNextObject uses.
                NewShape(" ", pts.Count, shapeType.shpPoint, pts.Count)
                pt = pts.Item(idxPart)

                For counter = 1 To pts.Count
                    SP2 = SP1.MakeCoordPair(pts.Item(counter).X, pts.Item(counter).Y)
                    AddPair(pts.Item(counter).X, pts.Item(counter).Y, counter - 1)
                Next counter

            Case CShapeFile.SHAPEFILETYPE.typePolyLine

                line = SFile1.Item(idxShape + 1)

                If Not line Is Nothing Then

                    'Open this SHpFile as a polyLine

                    part = line.Item(idxPart)
                    ' The pair count comes from the chosen part and the part count from the whole
                    ' shape, so numParts tells the caller that valid idxPart values run from 1 to
                    ' numParts.
                    NewShape(" ", part.Count, shapeType.shpLine, line.Count)

                    ' Copies 1-based part items into 0-based slots; for example, a four-point part
                    ' fills indexes 0 to 3.
                    For counter = 1 To part.Count
                        AddPair(part.Item(counter).X, part.Item(counter).Y, counter - 1)
                    Next counter

                End If

            Case CShapeFile.SHAPEFILETYPE.typePolygon

                poly = SFile1.Item(idxShape + 1)

                If Not poly Is Nothing Then
                    part = poly.Item(idxPart)
                    NewShape(" ", part.Count, shapeType.shpPolygon, poly.Count)

                    For counter = 1 To part.Count
                        AddPair(part.Item(counter).X, part.Item(counter).Y, counter - 1)

                    Next counter
                End If

            Case Else

                MoveToObject = False
                GoTo MoveToObjectNoneLeft

        End Select

        ' True is set before the label, so the past-Count and unsupported-type exits that jump to
        ' it keep False.
        MoveToObject = True
MoveToObjectNoneLeft:

        File1 = Nothing
        SFile1.Class_Terminate_Renamed()
        SFile1 = Nothing

        Exit Function

handleErrors:

        If Not SFile1 Is Nothing Then SFile1.Class_Terminate_Renamed()
        SFile1 = Nothing
        MoveToObject = False

    End Function

    ''' <summary>
    ''' Replaces the current shape. The arrays are reallocated, not preserved, with upper bound
    ''' nPairs - 1, so nPairs 3 gives indexes 0 to 2 and nPairs 0 gives empty arrays. NewShape must
    ''' run before AddPair for the same shape.
    ''' </summary>
    Private Sub NewShape(ByVal Desc As String, ByVal nPairs As Long, ByVal ShpType As shapeType, ByVal nParts As Long)
        m_curDesc = Desc
        m_curNumPairs = nPairs
        ReDim m_curPairX(nPairs - 1)
        ReDim m_curPairY(nPairs - 1)
        m_curShapeType = ShpType
        m_curNumParts = nParts
    End Sub


    ''' <summary>
    ''' Writes one pair at a 0-based index, which must lie below the nPairs given to NewShape or the
    ''' array access fails.
    ''' </summary>
    Private Sub AddPair(ByVal xVal As Double, ByVal yVal As Double, ByVal index As Long)
        m_curPairX(index) = xVal

        m_curPairY(index) = yVal
    End Sub

    ''' <summary>
    ''' Number of parts in the shape last loaded by MoveToObject; the setter only changes the stored
    ''' count.
    ''' </summary>
    Public Property numParts() As Integer
        Get
            numParts = m_curNumParts
        End Get
        Set(ByVal Value As Integer)
            m_curNumParts = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes the count without resizing the pair arrays, so the count can stop
    ''' matching their length.
    ''' </summary>
    Public Property numPairs() As Integer
        Get
            numPairs = m_curNumPairs
        End Get
        Set(ByVal Value As Integer)
            m_curNumPairs = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so obj(i) reads the x coordinate at 0-based index i.
    ''' </summary>
    Default Public Property xVal(ByVal index As Integer) As Double
        Get
            xVal = m_curPairX(index)
        End Get
        Set(ByVal Value As Double)
            m_curPairX(index) = Value
        End Set
    End Property

    Public Property yVal(ByVal index As Integer) As Double
        Get
            yVal = m_curPairY(index)
        End Get
        Set(ByVal Value As Double)
            m_curPairY(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the file for MoveToObject and returns its shape count. If a file is already open it
    ''' returns 0 without reopening, and an error also returns 0 after releasing the file, so 0 does
    ''' not tell an empty file from these cases.
    ''' </summary>
    Function OpenSHPFile(ByVal sFileName As String) As Integer
        Dim File1 As CFileName
        File1 = New CFileName

        On Error GoTo L_Err

        If (SFile1 Is Nothing) Then

            File1.SetFileSpec = sFileName
            SFile1 = New CShapeFile
            SFile1.SetFileSpec(File1, CShapeFile.OPENCREATE.OPENIT)
            OpenSHPFile = SFile1.Count
        End If

        Exit Function

L_Err:
        If Not SFile1 Is Nothing Then SFile1.Class_Terminate_Renamed()
        SFile1 = Nothing
        OpenSHPFile = 0

    End Function

    Public Property SHPType() As shapeType
        Get
            SHPType = m_curShapeType
        End Get
        Set(ByVal Value As shapeType)
            m_curShapeType = Value
        End Set
    End Property

    Public Property SHPDesc() As String
        Get
            SHPDesc = m_curDesc
        End Get
        Set(ByVal Value As String)
            m_curDesc = Value
        End Set
    End Property
End Class


''' <summary>
''' Stores a description, a shape type and a growing list of pairs addressed from 1.
''' </summary>
Public Class SHPObjectNET
    Private m_desc As String
    Private m_type As SHPtoArrayNET.shapeType
    ''' <summary>
    ''' This is a Short, so adding past 32767 pairs overflows.
    ''' </summary>
    Private m_numPairs As Short
    Private m_Pairs() As CoordPair

    Public Property SHPDesc() As String
        Get
            SHPDesc = m_desc
        End Get
        Set(ByVal Value As String)
            m_desc = Value
        End Set
    End Property

    Public Property SHPType() As SHPtoArrayNET.shapeType
        Get
            SHPType = m_type
        End Get
        Set(ByVal Value As SHPtoArrayNET.shapeType)
            m_type = Value
        End Set
    End Property

    Public ReadOnly Property numPairs() As Short
        Get
            numPairs = m_numPairs
        End Get
    End Property

    ''' <summary>
    ''' Default property: indexes 1 to numPairs return a pair, and any other index returns Nothing
    ''' instead of failing.
    ''' </summary>
    Default Public ReadOnly Property GetPair(ByVal index As Integer) As CoordPair
        Get
            If (index >= 1 And index <= m_numPairs) Then
                GetPair = m_Pairs(index)
            Else
                GetPair = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Grows the array by one and stores the reference at the new top index, leaving slot 0 unused.
    ''' After two calls the array spans 0 to 2, with pairs at 1 and 2.
    ''' </summary>
    Public Sub AddPair(ByRef pnt As CoordPair)
        ReDim Preserve m_Pairs(m_numPairs + 1)
        m_Pairs(m_numPairs + 1) = pnt
        m_numPairs = m_numPairs + 1
    End Sub

End Class

''' <summary>
''' Implements _IShape with members that do nothing: the measures return 0, IsNull returns False and
''' MakeNull ignores its value.
''' </summary>
Class IShape
    Implements _IShape

    ''' <summary>
    ''' Members without a value take the previous member's value plus one.
    ''' </summary>
    Enum ERRORCODES
        NoSuchRecord = &H80040204
        RecordsNotMatch
        OffsetPastEOF
        InvalidShapeFile
        WrongShapeType = &H80040209
        TypeNotSupported = &H8004020B
        FileDoesNotExist
        ArgNotOptional
        ShapeNotMatch
        InvalidObject
        CollectionERROR
        InvalidShapeType
        NullShape
    End Enum

    ''' <summary>
    ''' Has no body, so it returns 0.
    ''' </summary>
    Function Distance(ByRef aShape As Object) As Double Implements _IShape.Distance

    End Function


    Public ReadOnly Property Left_Renamed() As Double Implements _IShape.Left_Renamed
        Get
            Left_Renamed = Nothing
        End Get
    End Property
    Public ReadOnly Property Right_Renamed() As Double Implements _IShape.Right_Renamed
        Get
            Right_Renamed = Nothing
        End Get
    End Property

    Public ReadOnly Property Top() As Double Implements _IShape.Top
        Get
            Top = Nothing
        End Get
    End Property

    Public ReadOnly Property Bottom() As Double Implements _IShape.Bottom
        Get
            Bottom = Nothing
        End Get
    End Property

    Public ReadOnly Property IsNull() As Boolean Implements _IShape.IsNull
        Get
            IsNull = Nothing
        End Get
    End Property

    Public WriteOnly Property MakeNull() As Boolean Implements _IShape.MakeNull
        Set(ByVal Value As Boolean)

        End Set
    End Property

End Class

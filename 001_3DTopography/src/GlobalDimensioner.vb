' Keeps one shared dimensioner and a list of elements, and rebuilds the dimensioner's ranges from
' all elements whenever either changes. Scaling calls go straight to the current dimensioner.
' Clear empties the list and resets the dimensioner without rebuilding.
Imports Point3D = _3DTopography.PointStream.Point3D

Public Module GlobalDimensioner
    ''' <summary>
    ''' With this default, scalePoint throws InvalidOperationException until the elements supply
    ''' both xy and z bounds, so at least one 3D element is needed.
    ''' </summary>
    Private m_dimensioner As Dimensioner = New BasicDimensioner
    Private m_elements As New ArrayList

    Public Sub setDimensioner(ByVal newVal As Dimensioner)
        If (newVal Is Nothing) Then Throw New ArgumentNullException()
        m_dimensioner = newVal
        setup()
    End Sub

    Public Sub addElement(ByVal element As DimensionedElement)
        If (element Is Nothing) Then Throw New ArgumentNullException
        m_elements.Add(element)
        setup()
    End Sub

    Public Sub removeElement(ByVal element As DimensionedElement)
        If Not (m_elements.Contains(element)) Then Throw New ArgumentException
        m_elements.Remove(element)
        setup()
    End Sub

    Public Sub clear()
        m_elements.Clear()
        m_dimensioner.reset()
    End Sub

    Public Function scalePoint(ByVal point As Point3D) As Point3D
        Return m_dimensioner.scalePoint(point)
    End Function

    Public Function scalePoint(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Point3D
        Return scalePoint(New Point3D(x, y, z))
    End Function

    ''' <summary>
    ''' Resets first so bounds from removed elements or earlier calls don't linger; every element
    ''' adds xy bounds, 3D ones also add z bounds.
    ''' </summary>
    Private Sub setup()
        m_dimensioner.reset()

        Dim element As DimensionedElement
        Dim threeD As DimensionedElement3D

        For Each element In m_elements
            m_dimensioner.addDimensions(element.xyDimensions)

            'a 3d?
            If (TypeOf element Is DimensionedElement3D) Then
                threeD = CType(element, DimensionedElement3D)
                m_dimensioner.addZDimensions(threeD.zMin, threeD.zMax)
                threeD = Nothing
            End If
        Next
    End Sub
End Module

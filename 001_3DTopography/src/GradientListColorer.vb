' Colours a point by blending the two ColorList colours whose values bracket its z, and uses the
' first or last colour when z lies outside the list's range.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.Drawing

Friend Class GradientListColorer
    Implements Colorer

    Private m_list As ColorList
    Public Sub New(ByVal list As ColorList)
        If list Is Nothing Then Throw New ArgumentNullException
        m_list = list
    End Sub

    Public Function getColor(ByVal points As PointBuffer, ByVal point As PointStream.Point3D) As Color Implements Colorer.getColor
        Dim firstGreaterIndex As Int32 = -1

        For i As Int32 = 0 To m_list.numColors - 1
            If m_list.value(i) > point.z Then
                firstGreaterIndex = i
                Exit For
            End If
        Next i

        If firstGreaterIndex = 0 Then Return m_list.color(0)
        If firstGreaterIndex = -1 Then Return m_list.color(m_list.numColors - 1)

        Dim first As Int32 = firstGreaterIndex - 1
        ' Example: values 0 and 10 with z = 2.5 give percent 0.25, so CByte(63.75) = 64 is passed
        ' to AlphaBlend with the upper colour first.
        Dim percent As Single = (point.z - m_list.value(first)) / (m_list.value(firstGreaterIndex) - m_list.value(first))
        Dim pt2 As Color = m_list.color(firstGreaterIndex)
        Dim pt1 As Color = m_list.color(first)

        Return AlphaBlend.alphaBlend(pt2, pt1, CByte(percent * 255))
    End Function


End Class

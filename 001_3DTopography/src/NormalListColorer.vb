' Colours a point with the colour of the highest-indexed ColorList entry whose value lies strictly
' below its z, giving bands rather than a blend.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.Drawing
Imports System.Runtime.InteropServices

Public Class NormalListColorer
    Implements Colorer

    Private m_list As ColorList
    Public Sub New(ByVal list As ColorList)
        If list Is Nothing Then Throw New ArgumentNullException
        m_list = list
    End Sub

    Public Overridable Function getColor(ByVal points As PointBuffer, _
            ByVal point As PointStream.Point3D) As Color Implements Colorer.getColor

        ' Example: values 0, 10, 20 with z = 15 return colour 1; z = 10 returns colour 0 because
        ' the test is strict.
        For i As Int32 = m_list.numColors - 1 To 0 Step -1
            If m_list.value(i) < point.z Then
                Return m_list.color(i)
            End If
        Next i

        'The point has less Z than the first color value.  Return the first Color.
        Return m_list.color(0)
    End Function
End Class

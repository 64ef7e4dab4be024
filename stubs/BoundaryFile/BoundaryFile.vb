' Stand-in for the BoundaryFile library (outside code that can't be had): reads an Atlas boundary
' (.bna) file into BoundaryObjects. Each record is a header line of quoted names followed by a
' count ("Name","Name2",n), then |n| x,y pairs. n = 1 is a point, a negative n an open line and
' any other n a polygon (an Atlas ellipse, n = 2, is kept as its two pairs).
Imports System.Collections.Generic
Imports System.Globalization

Public Class BoundaryFile

    ''' <summary>All records of the file, in order. progress is not used by this stand-in.</summary>
    Public Function GetObjects(ByVal fileName As String, ByVal progress As Object) As BoundaryObject.BoundaryObject()
        Dim tokens As New Queue(Of String)
        For Each line As String In IO.File.ReadAllLines(fileName)
            For Each field As String In splitFields(line)
                tokens.Enqueue(field)
            Next
        Next

        Dim objects As New List(Of BoundaryObject.BoundaryObject)
        Dim names As New List(Of String)
        Do While tokens.Count > 0
            Dim field As String = tokens.Dequeue()
            If field.StartsWith("""") Then
                names.Add(field.Trim(""""c))
            Else
                If names.Count = 0 Then Throw New FormatException("A boundary record must begin with its name.")
                Dim count As Integer = Integer.Parse(field, CultureInfo.InvariantCulture)
                Dim obj As New BoundaryObject.BoundaryObject
                If count = 1 Then
                    obj.ObjectType = BoundaryObject.BoundaryType.bndPoint
                ElseIf count < 0 Then
                    obj.ObjectType = BoundaryObject.BoundaryType.bndLine
                Else
                    obj.ObjectType = BoundaryObject.BoundaryType.bndPolygon
                End If
                obj.Desc = names(0)
                obj.Comment = If(names.Count > 1, names(1), "")
                For i As Integer = 1 To Math.Abs(count)
                    Dim pair As New BoundaryObject.CoordPair
                    pair.xVal = Double.Parse(tokens.Dequeue(), CultureInfo.InvariantCulture)
                    pair.yVal = Double.Parse(tokens.Dequeue(), CultureInfo.InvariantCulture)
                    obj.AddPair(pair)
                Next
                objects.Add(obj)
                names.Clear()
            End If
        Loop
        Return objects.ToArray()
    End Function

    ''' <summary>The comma-separated fields of a line; quoted fields keep their quotes.</summary>
    Private Shared Function splitFields(ByVal line As String) As List(Of String)
        Dim fields As New List(Of String)
        Dim current As New Text.StringBuilder
        Dim quoted As Boolean = False
        For Each ch As Char In line
            If ch = """"c Then
                quoted = Not quoted
                current.Append(ch)
            ElseIf (ch = ","c Or Char.IsWhiteSpace(ch)) And Not quoted Then
                If current.Length > 0 Then fields.Add(current.ToString())
                current.Length = 0
            Else
                current.Append(ch)
            End If
        Next
        If current.Length > 0 Then fields.Add(current.ToString())
        Return fields
    End Function

End Class

' Stand-in for the INIWriter library (outside code that can't be had): reads and writes keys of
' Windows-style INI files ([section] then key=value lines; names match without regard to case).
Imports System.IO
Imports System.Collections.Generic

Public Class INI

    ''' <summary>The key's value, trimmed, or defaultValue when the file, section or key is missing.</summary>
    Public Shared Function readINIString(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        If Not File.Exists(fileName) Then Return defaultValue
        Dim inSection As Boolean = False
        For Each line As String In File.ReadAllLines(fileName)
            Dim t As String = line.Trim()
            If t.StartsWith("[") And t.EndsWith("]") Then
                inSection = String.Compare(t.Substring(1, t.Length - 2).Trim(), section.Trim(), True) = 0
            ElseIf inSection And t.Contains("=") Then
                Dim eq As Integer = t.IndexOf("="c)
                If String.Compare(t.Substring(0, eq).Trim(), key.Trim(), True) = 0 Then Return t.Substring(eq + 1).Trim()
            End If
        Next
        Return defaultValue
    End Function

    ''' <summary>Sets the key's value, adding the key, the section or the file as needed.</summary>
    Public Shared Sub saveKey(ByVal fileName As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        If File.Exists(fileName) Then lines.AddRange(File.ReadAllLines(fileName))
        Dim sectionLine As Integer = -1, insertAt As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") And t.EndsWith("]") Then
                If sectionLine >= 0 Then Exit For
                If String.Compare(t.Substring(1, t.Length - 2).Trim(), section.Trim(), True) = 0 Then
                    sectionLine = i
                    insertAt = i + 1
                End If
            ElseIf sectionLine >= 0 And t.Contains("=") Then
                If String.Compare(t.Substring(0, t.IndexOf("="c)).Trim(), key.Trim(), True) = 0 Then
                    lines(i) = key & "=" & value
                    File.WriteAllLines(fileName, lines.ToArray())
                    Exit Sub
                End If
                insertAt = i + 1
            End If
        Next
        If sectionLine < 0 Then
            lines.Add("[" & section & "]")
            insertAt = lines.Count
        End If
        lines.Insert(insertAt, key & "=" & value)
        File.WriteAllLines(fileName, lines.ToArray())
    End Sub

End Class

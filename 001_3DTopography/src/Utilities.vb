' Shared helpers: conversion checks, degree-to-radian conversion, parsing and formatting colours
' as R, G, B text joined by a separator, and choosing a file name in a folder that does not exist
' yet, numbered through a FilenameFormatter.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.Windows.Forms
Imports System.Drawing

Friend Module Utilities

    Public Interface FilenameFormatter
        Function getFilename(ByVal root As String, ByVal counter As Int32) As String

        Class DefaultFormatter
            Implements FilenameFormatter

            Public Function getFilename(ByVal root As String, ByVal counter As Int32) As String _
                    Implements FilenameFormatter.getFilename
                ' Example: root "map" and counter 2 give "map [2]".
                Return root & " [" & CStr(counter) & "]"
            End Function
        End Class
    End Interface

    Public Function IsSingle(ByVal expr As Object) As Boolean

        ' Any exception from the conversion, not only overflow, yields False.
        Try
            Dim dummy As Single
            dummy = CSng(expr)
            Return True
        Catch expt As Exception
            Return False
        End Try

    End Function

    'IsByte is designed to catch potential Overflow exceptions from the CByte function.
    Public Function IsByte(ByVal expr As Object) As Boolean

        Try
            Dim dummy As Byte
            dummy = CByte(expr)
            Return True
        Catch expt As Exception
            Return False
        End Try

    End Function

    Public Function degrees2Rads(ByVal degrees As Single) As Single
        ' Example: 180 degrees gives pi, about 3.1416.
        Return degrees * CSng(Math.PI) / 180
    End Function

    Public Function getColor(ByVal data As String, ByVal separator As Char, _
            ByVal def As Color) As Color

        ' Example with ',' as separator: "12,34,56" gives RGB 12, 34, 56; two or four parts, or a
        ' part such as 256 or "x", give def. Or does not short-circuit, so all three checks run.
        If data.Trim.Length = 0 Then Return def

        Dim split As String() = data.Trim.Split(separator)
        If split.Length <> 3 Then Return def

        If Not IsByte(split(0)) Or Not IsByte(split(1)) Or Not IsByte(split(2)) Then
            Return def
        End If
        Return Color.FromArgb(CInt(split(0)), CInt(split(1)), CInt(split(2)))
    End Function

    Public Function getColorString(ByVal color As Color, ByVal separator As Char) As String
        ' Produces the text getColor reads back with the same separator; alpha is not written.
        Return color.R & separator & color.G & separator & color.B
    End Function

    'getNewFilename takes a location and a prototype, and returns a full path.
    Public Function getNewFilename(ByVal location As String, ByVal prototypeFilename As String, _
            Optional ByVal formatter As FilenameFormatter = Nothing) As String

        If formatter Is Nothing Then formatter = New FilenameFormatter.DefaultFormatter
        Dim filename As String = prototypeFilename
        Dim root As String = IO.Path.GetFileNameWithoutExtension(filename)
        Dim ext As String = IO.Path.GetExtension(filename).TrimStart("."c)
        Dim counter As Int32 = 1

        ' The prototype name is tried first; if "map.txt" exists the loop tries "map [1].txt",
        ' "map [2].txt" and so on until a free name turns up. Only existence is checked, so
        ' nothing reserves the name.
        filename = IO.Path.Combine(location, prototypeFilename)
        Do While (IO.File.Exists(filename))
            filename = IO.Path.Combine(location, formatter.getFilename(root, counter) & "." & ext)
            counter += 1
        Loop

        Return filename
    End Function

End Module

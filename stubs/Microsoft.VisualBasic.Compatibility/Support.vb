' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6.Support),
' which Mono does not ship. Only the members that 002_ShapeToArray and 001_3DTopography call,
' as VB6.CopyArray, VB6.GetPath and VB6.GetEXEName.

Namespace VB6
    Public Module Support

        ''' <summary>
        ''' A shallow copy of the array, of the same element type; Nothing gives Nothing.
        ''' </summary>
        Public Function CopyArray(ByVal SourceArray As System.Array) As System.Array
            If SourceArray Is Nothing Then Return Nothing
            Return CType(SourceArray.Clone(), System.Array)
        End Function

        ''' <summary>
        ''' The folder the program was started from, without a trailing separator.
        ''' </summary>
        Public Function GetPath() As String
            Return System.AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' The program's file name without its extension.
        ''' </summary>
        Public Function GetEXEName() As String
            Dim exe As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
            If exe Is Nothing Then Return System.IO.Path.GetFileNameWithoutExtension(System.AppDomain.CurrentDomain.FriendlyName)
            Return System.IO.Path.GetFileNameWithoutExtension(exe.Location)
        End Function

    End Module
End Namespace

Option Strict On
Option Explicit On 

Friend Module PathName

    Public Function pthName(ByVal sPath As String, ByVal sName As String) As String
        '--V1.0.2217
        ' function combines path and filename into a fully qualified filename
        Dim sFullName As String
        ' elminate leading backslash characters from filename
        Do While Left(sName, 1) = "\" Or Left(sName, 1) = "/"
            Mid(sName, 1, 1) = " "
            sName = Trim(sName)
        Loop

        ' test path for trailing null convert to space
        If Len(sPath) > 0 Then
            Do While Asc(Mid(sPath, Len(sPath), 1)) = 0
                Mid(sPath, Len(sPath), 1) = " "
            Loop
        End If

        ' test path for trailing slash
        If Right(RTrim(sPath), 1) = "\" Then
            sFullName = RTrim(sPath) & RTrim(sName)
        Else
            sFullName = RTrim(sPath) & "\" & RTrim(sName)
        End If
        Return sFullName
    End Function


    Public Function AppPath() As String
        '--V1.0.2217
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

End Module

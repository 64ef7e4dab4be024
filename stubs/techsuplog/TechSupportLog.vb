' Stand-in for the techsuplog library (outside code that can't be had): appends entries to a
' technical support log file.
Imports System.IO

Public Class TechSupportLog

    ''' <summary>
    ''' Writes one dated entry naming the module and procedure, then the message. With
    ''' newFile the log is started afresh, otherwise the entry is appended.
    ''' </summary>
    Public Sub WrtTechSup(ByVal message As String, ByVal fileName As String, ByVal newFile As Boolean, ByVal moduleName As String, ByVal procedureName As String)
        Using writer As New StreamWriter(fileName, Not newFile)
            writer.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & moduleName & If(procedureName = "", "", "." & procedureName))
            writer.WriteLine(message)
            writer.WriteLine()
        End Using
    End Sub

End Class

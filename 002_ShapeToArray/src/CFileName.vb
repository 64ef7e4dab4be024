''' <summary>
''' Holds one validated file path and lets callers read or replace its base name and extension.
''' SetFileSpec is the only member that loads a whole path, and it must succeed before the other
''' setters are used. The other members parse the stored string FN on each call by finding its last
''' separator and last dot, and keep no cached positions. The two setters rebuild FN by splicing new
''' text around those positions. All three setters reject bad input by raising invalidFileSpec and
''' pass it on through their own error handlers.
''' </summary>
Friend Class CFileName
    ''' <summary>
    ''' Holds the stored path. It is empty until SetFileSpec succeeds, and while it is empty
    ''' GetBaseName and GetExtension return empty text.
    ''' </summary>
    Private FN As String
    Enum C_FileName_ERRORS
        FileSpecNotInitilized = &H80040202
        invalidFileSpec = &H80040203
    End Enum
    ''' <summary>
    ''' Accepts only a full path of drive letter, colon, folders and a file name with an extension,
    ''' or, where the separator is "/", the same path rooted at "/".
    ''' Any failure raises invalidFileSpec and leaves the stored spec unchanged, because FN is
    ''' assigned only after every check.
    ''' </summary>
    WriteOnly Property SetFileSpec() As String
        Set(ByVal Value As String)
            On Error GoTo SetFileSpec_VBErr
            Dim StrLength As Integer, ii As Integer, jj As Integer
            Dim DirSepAt As Integer, ExtSepAt As Integer
            Dim x As String
            ' Where the separator is "/", a rooted path is checked as the same path on a drive.
            Dim Spec As String = Value
            ' For example "/data/roads.shp" is checked as "C:\data\roads.shp", while Spec keeps
            ' the text as given for storing.
            If IO.Path.DirectorySeparatorChar = "/" And Left(Value, 1) = "/" Then Value = "C:" & Replace(Value, "/", "\")
            StrLength = Len(Value)
            ' Empty input is refused here, before Mid and Asc read the first character.
            If StrLength = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            x = Mid(Value, 1, 1)
            ' The first character must be an ASCII letter: codes above "Z" pass only from "a" to
            ' "z", so the symbols between the two ranges fail, as do digits and anything else
            ' below "A".
            If Asc(x) > Asc("Z") Then
                If Asc(x) < Asc("a") Or Asc(x) > Asc("z") Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Else
                If Asc(x) < Asc("A") Or Asc(x) > Asc("Z") Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            End If
            ' The drive letter must be followed by a colon, so a relative name such as "roads.shp"
            ' fails here.
            If CStr(Mid(Value, 2, 1)) <> ":" Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            End If
            ' The loop stops at StrLength - 1 so that jj + 1 stays inside the string; a doubled
            ' backslash or ".." anywhere rejects the path.
            For jj = 1 To StrLength - 1
                If CStr(Mid(Value, jj, 1)) = "\" And CStr(Mid(Value, jj + 1, 1)) = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
                If CStr(Mid(Value, jj, 1)) = "." And CStr(Mid(Value, jj + 1, 1)) = "." Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next jj
            ' Positions of the last backslash and the last dot; a path lacking either, or whose last
            ' dot lies in a folder name, is refused.
            DirSepAt = -1 : ExtSepAt = -1
            For jj = 1 To StrLength
                If CStr(Mid(Value, jj, 1)) = "\" Then DirSepAt = jj
                If CStr(Mid(Value, jj, 1)) = "." Then ExtSepAt = jj
            Next jj
            ' For example "C:\maps.v1\roads" fails, because its last dot at position 8 comes
            ' before its last backslash at 11.
            If DirSepAt = -1 Or ExtSepAt = -1 Or ExtSepAt < DirSepAt Then
                Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
            End If
            ' Checking starts at the third character because the second is the drive colon. Any
            ' later colon, any "/" left in the checked copy, character code 34 and the other
            ' listed characters are rejected.
            For jj = 3 To StrLength
                x = Mid(Value, jj, 1)
                If x = "?" Or _
                   Asc(x) = 34 Or _
                   x = "*" Or _
                   x = "|" Or _
                   x = "/" Or _
                   x = ">" Or _
                   x = "<" Or _
                   x = ":" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next jj
            For jj = DirSepAt + 1 To StrLength
                x = Mid(Value, jj, 1)
                If x = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                End If
            Next jj
            ' Only the original text is stored, so a "/"-rooted path keeps no drive prefix.
            FN = Spec
            Exit Property
SetFileSpec_VBErr:
            ' Errors raised above land here and are raised again with the same number, source and
            ' text, so callers see invalidFileSpec.
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Set
    End Property
    ReadOnly Property GetFileSpec() As String
        Get
            GetFileSpec = FN
        End Get
    End Property
    ReadOnly Property GetBaseName() As String
        Get
            Dim FNLen As Integer, ii As Integer, DirSepAt As Integer, ExtSepAt As Integer
            FNLen = Len(FN)
            If FNLen = 0 Then
                GetBaseName = ""
                Exit Property
            End If
            For ii = 1 To FNLen
                ' Either separator counts, so a "/"-rooted spec also yields its last segment.
                If CStr(Mid(FN, ii, 1)) = "\" Or CStr(Mid(FN, ii, 1)) = IO.Path.DirectorySeparatorChar Then DirSepAt = ii
                If CStr(Mid(FN, ii, 1)) = "." Then ExtSepAt = ii
            Next ii
            ' For "C:\maps\roads.shp" the last separator is at 8 and the last dot at 14, so Mid
            ' takes 14 - 8 - 1 = 5 characters from 9, which gives "roads".
            GetBaseName = Mid(FN, DirSepAt + 1, ExtSepAt - DirSepAt - 1)
        End Get
    End Property
    WriteOnly Property SetBaseName() As String
        Set(ByVal Value As String)
            On Error GoTo SetBaseName_VBErr
            Dim ii As Integer, x As String, DirSepAt As Integer, ExtSepAt As Integer
            ' The new name may not be empty or contain a backslash or "/", so the folder part of
            ' FN cannot change.
            If Len(Value) = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
            For ii = 1 To Len(Value)
                x = Mid(Value, ii, 1)
                If x = "?" Or _
                   Asc(x) = 34 Or _
                   x = "*" Or _
                   x = "|" Or _
                   x = "/" Or _
                   x = ">" Or _
                   x = "<" Or _
                   x = ":" Or _
                   x = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
                End If
            Next ii
            Dim temp1 As String, temp2 As String, FNLen As Integer
            FNLen = Len(FN)
            For ii = 1 To FNLen
                If CStr(Mid(FN, ii, 1)) = "\" Then DirSepAt = ii
                If CStr(Mid(FN, ii, 1)) = "." Then ExtSepAt = ii
            Next ii
            ' Keeps FN up to and including its last backslash, then its last dot through the end.
            ' With FN "C:\maps\roads.shp" and Value "rivers", FN becomes "C:\maps\rivers.shp".
            temp1 = Mid(FN, 1, DirSepAt)
            temp2 = Mid(FN, ExtSepAt, FNLen - ExtSepAt + 1)
            FN = temp1 & Value & temp2
            Exit Property
SetBaseName_VBErr:
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Set
    End Property
    ReadOnly Property GetExtension() As String
        Get
            Dim ii As Integer, ExtSepAt As Integer
            For ii = 1 To Len(FN)
                If CStr(Mid(FN, ii, 1)) = "." Then ExtSepAt = ii
            Next ii
            ' Returns the text after the last dot, "shp" for "C:\maps\roads.shp". With FN empty,
            ' ExtSepAt stays 0 and Mid returns an empty string.
            GetExtension = Mid(FN, ExtSepAt + 1, Len(FN) - ExtSepAt)
        End Get
    End Property
    WriteOnly Property SetExtension() As String
        Set(ByVal Value As String)
            On Error GoTo SetExtension_VBErr
            Dim ii As Integer, x As String, ExtSepAt As Integer
            If Len(Value) = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
            For ii = 1 To Len(Value)
                x = Mid(Value, ii, 1)
                If x = "?" Or _
                   Asc(x) = 34 Or _
                   x = "*" Or _
                   x = "|" Or _
                   x = "/" Or _
                   x = ">" Or _
                   x = "<" Or _
                   x = ":" Or _
                   x = "\" Then
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetExtension", "The FileSpec is invalid")
                End If
            Next ii
            Dim temp1 As String, FNLen As Integer
            FNLen = Len(FN)
            For ii = 1 To FNLen
                If CStr(Mid(FN, ii, 1)) = "." Then ExtSepAt = ii
            Next ii
            ' Keeps FN through its last dot and appends Value without adding a dot, so "dbf" turns
            ' "C:\maps\roads.shp" into "C:\maps\roads.dbf".
            temp1 = Mid(FN, 1, ExtSepAt)
            FN = temp1 & Value
            Exit Property
SetExtension_VBErr:
            Err.Raise(Err.Number, Err.Source, Err.Description)
        End Set
    End Property
    Private Sub Class_Initialize_Renamed()
        FN = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class

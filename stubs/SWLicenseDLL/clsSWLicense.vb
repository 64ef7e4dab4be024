' Stand-in for the licence DLL (a licence service, not rebuilt). It always refuses: no module is
' licensed on this machine, so the licence check in the program stays in force.
Public Class clsSWLicense

    ''' <summary>The modules whose licence can be asked for.</summary>
    Public Enum SWTAPModIdx
        _3DDisplayMod
    End Enum

    ''' <summary>Whether the module is licensed here: always False.</summary>
    Public Function bModLic(ByVal moduleIndex As SWTAPModIdx) As Boolean
        Return False
    End Function

End Class

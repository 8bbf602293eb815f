''' <summary>
''' Only declares an empty nested class, with no members.
''' </summary>
Public Module JK_Mapowania_FPL
    Public Class Mapowania_FPL_Class
    End Class
End Module

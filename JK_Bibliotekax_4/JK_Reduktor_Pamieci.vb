''' <summary>
''' Forces a full collection, then blocks until pending finalizers have run.
''' </summary>
Public Module JK_Reduktor_Pamieci
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Module

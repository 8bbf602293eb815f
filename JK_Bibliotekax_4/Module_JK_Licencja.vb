Public Module Module_JK_Licencja
    ' No licence can be had or checked here, so the program runs as its demo.
    Public _Czy_Wersja_Demo As Boolean = True
End Module

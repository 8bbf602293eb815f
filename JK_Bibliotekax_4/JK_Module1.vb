Public Module JK_Module1
    ' The program's own parameters: description (also the key under which Rejestr_Zapisz keeps
    ' the value) and default value, in the order they were registered.
    Public MyApp_Par_Dodatkowe As New Parametry_Dodatkowe_Class

    Public Class Parametry_Dodatkowe_Class
        Public ReadOnly Parametry As New Dictionary(Of String, String)

        Public Sub AddNew(_Ukryty As Boolean, _Opis As String, _Wartosc_Domyslna As String)
            Parametry(_Opis) = _Wartosc_Domyslna
        End Sub
    End Class
End Module

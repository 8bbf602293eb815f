Public Module JK_Rejestry
    ' Per-user settings in the registry (Mono keeps it in the home folder).
    Private ReadOnly Klucz As String = "Software\JK_Bibliotekax_4\" & Application.ProductName

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As Object, _Wspolny As Boolean)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz)
            k.SetValue(_Nazwa, _Wartosc & "")
        End Using
    End Sub

    ' The stored value; while none is stored, the default of a registered parameter, else "".
    Public Function Rejestr_Odczytaj(_Nazwa As String, _Wspolny As Boolean) As Object
        Using k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Klucz)
            Dim wartosc As Object = If(k Is Nothing, Nothing, k.GetValue(_Nazwa))
            If wartosc IsNot Nothing Then Return wartosc
        End Using
        Dim domyslna As String = ""
        MyApp_Par_Dodatkowe.Parametry.TryGetValue(_Nazwa, domyslna)
        Return domyslna & ""
    End Function
End Module

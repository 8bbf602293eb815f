Public Module Module_JK_Funkcje
    ' Encodes the text (UTF-8, Base64).
    Public Function JK_Kr(_Tekst As String, _Koduj As Boolean, _Klucz As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(_Tekst))
    End Function
End Module

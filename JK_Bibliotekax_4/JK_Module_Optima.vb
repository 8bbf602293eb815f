Public Module JK_Module_Optima
    ' The login and the session of Optima (operator and password from App.config).
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession

    ' Logs in to the company chosen in the combo with the given modules; else shows why.
    Public Function JK_CDN_Logowanie_OPT(_Moduly As String, _ComboBox_Firma As ComboBox, _Aplikacja As CDNBase.ApplicationClass, ByRef _Login As CDNBase.Login,
                                         _Pokaz_Okno_Logowania As Boolean, _Form As Object, _Tryb_Cichy As Boolean) As Boolean
        Try
            _Login = _Aplikacja.Login(Configuration.ConfigurationManager.AppSettings("Optima_Operator"), Configuration.ConfigurationManager.AppSettings("Optima_Haslo"),
                                      _ComboBox_Firma.Text, _Moduly)
            Return True
        Catch ex As Exception
            JK_Komunikat(1, 20, "Błąd logowania do Optimy", ex.Message)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(_Aplikacja As Object, _Tryb_Cichy As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub
End Module

''' <summary>
''' Builds a new fixed-size dialog on each call, with the text in a padded label filling the space
''' above a bottom OK button. That button is also the accept button, so Enter closes the dialog with
''' OK, while closing the window gives Cancel. The call blocks until then, and the Using block
''' disposes the form once ShowDialog has returned its result.
''' </summary>
Public Module Module_Komunikat
    ' A message dialog with title and text.
    Public Function JK_Komunikat(_Tlo_Komunikatu As Integer, _Ikona As Integer, _Tytul As String, _Opis As String,
                                 Optional _Opis_Dodatkowy As String = "", Optional _Przyciski As Integer = 1, Optional _Link As String = "",
                                 Optional _Czas_Zamkniecia As Integer = 0, Optional _Modalny As Boolean = True, Optional _Szerokosc As Integer = -1,
                                 Optional _Domyslny_Wynik As DialogResult = DialogResult.OK, Optional _Wysokosc As Integer = -1,
                                 Optional _Plik As String = "", Optional _Dzwiek As Integer = 0, Optional _Wlasciciel As Form = Nothing) As DialogResult
        Using okno As New Form With {.Text = _Tytul, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                     .ClientSize = New Size(420, 140), .MinimizeBox = False, .MaximizeBox = False}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            okno.Controls.Add(New Label With {.Name = "Label_Opis", .Text = _Opis, .Dock = DockStyle.Fill, .Padding = New Padding(10)})
            okno.Controls.Add(ok)
            okno.AcceptButton = ok
            Return okno.ShowDialog(_Wlasciciel)
        End Using
    End Function
End Module

''' <summary>
''' Shows Baz_Nazwa in the combo, keeps Baz_NazwaBazy as each item's value, then selects the entry
''' matching Baza_Firmy. Zmiana_Firmy is detached while the list loads and is preset, so loading
''' never rewrites Baza_Firmy. Detaching before attaching keeps a repeat call from wiring it twice.
''' </summary>
Public Module JK_Wielofirmowosc_Module
    ' Fills the form's company list from cdn.Bazy; the chosen company is the one Tabela_Select reads.
    Public Sub JK_OPT_Wielofirmowosc(_Form As Object, _Tylko_Biezaca As Boolean)
        Dim combo As ComboBox = _Form.ComboBox_Bazy_Wielofirmowosc
        RemoveHandler combo.SelectedIndexChanged, AddressOf Zmiana_Firmy
        combo.DisplayMember = "Baz_Nazwa"
        combo.ValueMember = "Baz_NazwaBazy"
        combo.DataSource = Zapytanie("", "SELECT Baz_Nazwa, Baz_NazwaBazy FROM cdn.Bazy ORDER BY Baz_Nazwa")
        combo.SelectedValue = Baza_Firmy
        AddHandler combo.SelectedIndexChanged, AddressOf Zmiana_Firmy
    End Sub

    Private Sub Zmiana_Firmy(sender As Object, e As EventArgs)
        If CType(sender, ComboBox).SelectedValue IsNot Nothing Then Baza_Firmy = CType(sender, ComboBox).SelectedValue.ToString
    End Sub
End Module

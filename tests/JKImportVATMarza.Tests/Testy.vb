''' <summary>
''' The tests drive Form1 and the module code end to end. Each test that opens the form first
''' rebuilds the demo company database with Nowy_Form1, loads a workbook through Wczytaj, then
''' checks the grid, the status windows and the rows written to the database. Zamykaj_Okna closes or
''' handles the modal windows the code opens, so the calls return. Settings saved with
''' Rejestr_Zapisz outlive a test, so tests set the JPK code or sheet name before they load and put
''' the sheet name back to "Tabela 2", which marza.xlsx needs.
''' </summary>
Public Class Testy_Start
    <Fact>
    Public Sub Form1_otwiera_sie_z_firmami_paskami_i_pusta_siatka()
        Dim f = Nowy_Form1()
        Assert.Equal("Import VAT marża z XLS", f.Text)
        Assert.Equal({"Firma Demo", "Firma Handlowa"}, f.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of DataRowView).Select(Function(r) r("Baz_Nazwa").ToString))
        Assert.True(f.SS_Gorny.Visible AndAlso f.SS_Dolny.Visible)
        Assert.Equal(0, Siatka(f).Rows.Count)
        ' The company chosen in the list is the one the program reads.
        f.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 1
        ' Index 1 is the second item, "Firma Handlowa", so the module's database name must follow
        ' the selection at once.
        Assert.Equal("cdn_firma_handlowa", Baza_Firmy)
        f.Close()
    End Sub
End Class

Public Class Testy_Opcje
    <Fact>
    Public Sub Opcje_pokazuja_piec_parametrow_i_zapisuja_zmiane()
        Dim f = Nowy_Form1()
        ' The options grid is reachable before its window opens. By the order checked next, row 2
        ' holds the sheet name.
        Dim dgv = f._Form_Opcje.DGV_Parametry
        Assert.Equal({Opis_Kod_JPK, "Rejestr dla dokumentów rozliczenia marży", Opis_Arkusz, "Nazwa kolumny do odszukania dokumentu", "Wartość pola (kolumny do odszukania) kończąca dane"},
                     dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Opis").Value.ToString))
        ' Opened from the top strip, the sheet name changed and saved.
        Zamykaj_Okna(Sub() f.SS_Gorny.Items(0).PerformClick(),
                     Sub(okno)
                         ' The edit happens while the modal window is open, because Zamykaj_Okna
                         ' hands the window over instead of closing it; Button_Zapisz then stores
                         ' the value.
                         dgv.Rows(2).Cells("Wartosc").Value = "Arkusz 2"
                         CType(okno, Form_Opcje).Button_Zapisz.PerformClick()
                     End Sub)
        Assert.Equal("Arkusz 2", Rejestr_Odczytaj(Opis_Arkusz, False))
        ' Restores the sheet name that marza.xlsx needs in later tests.
        Rejestr_Zapisz(Opis_Arkusz, "Tabela 2", False)
        f.Close()
    End Sub

    <Fact>
    Public Sub Rejestr_Odczytaj_daje_domyslna_wartosc_do_zapisu_tez_pustej()
        ' A unique name keeps a value saved by an earlier run from passing for the default.
        Dim nazwa = "Parametr testowy " & Guid.NewGuid.ToString
        MyApp_Par_Dodatkowe.AddNew(False, nazwa, "BRAK")
        Assert.Equal("BRAK", Rejestr_Odczytaj(nazwa, False))
        ' An empty saved value must read back empty, not fall back to "BRAK".
        Rejestr_Zapisz(nazwa, "", False)
        Assert.Equal("", Rejestr_Odczytaj(nazwa, False))
    End Sub
End Class

Public Class Testy_Wczytaj_XLS
    <Fact>
    Public Sub Arkusz_wypelnia_siatke_dokumentami_z_rejestru()
        Dim f = Nowy_Form1()
        Wczytaj(f, "marza.xlsx")
        Dim wiersze = Siatka(f).Rows.Cast(Of DataGridViewRow).ToList
        ' The demo reads the first 10 rows of the sheet: FS/10 and FS/11 stay out.
        Assert.Equal(10, wiersze.Count)
        Assert.False(Siatka(f).Columns("TypRejestru").Visible)
        Assert.True(f.Button_Zapisz.Enabled)
        Assert.Equal("Rozpocznij import, liczba dokumentów: 10", f.Button_Zapisz.Text)
        Dim pierwszy = wiersze(0)
        Assert.Equal("FS/1/2026", pierwszy.Cells("NrDokumentu").Value)
        Assert.Equal("Kontrahent 1 Sp. z o.o. ul. Marżowa 1", pierwszy.Cells("Podmiot").Value)
        Assert.Equal("SPRZEDAŻ", pierwszy.Cells("Rejestr").Value)
        Assert.Equal(New Date(2026, 11, 2), pierwszy.Cells("DataWystawienia").Value)
        ' Compares the formatted text, so the column format and the decimal comma both matter.
        Assert.Equal("12,25", pierwszy.Cells("Razem_Marza").FormattedValue)
        ' A document number with no match in the register is still listed, with "Brak dokumentu!"
        ' as its party, and counts among the 10 rows.
        Assert.Equal("Brak dokumentu!", wiersze.Single(Function(w) w.Cells("NrDokumentu").Value = "FS/99/2026").Cells("Podmiot").Value)
        f.Close()
    End Sub

    <Fact>
    Public Sub Anulowane_okno_pliku_zostawia_import_wylaczony()
        Dim f = Nowy_Form1()
        ' Called directly, Wczytaj_XLS opens the file dialog. Closing it acts as a cancel, so
        ' nothing is loaded and Dokumenty_VAT stays Nothing.
        Zamykaj_Okna(Sub() JK_Wczytaj_XLS.Wczytaj_XLS(f))
        Assert.False(f.Button_Zapisz.Enabled)
        Assert.Equal("Rozpocznij import", f.Button_Zapisz.Text)
        Assert.Null(_Dokumenty.Dokumenty_VAT)
        f.Close()
    End Sub

    <Fact>
    Public Sub Brak_arkusza_lub_danych_pokazuje_blad_a_import_zostaje_wylaczony()
        Dim f = Nowy_Form1()
        ' A sheet name absent from marza.xlsx. The single error window must name it.
        Rejestr_Zapisz(Opis_Arkusz, "Tabela 3", False)
        Dim okna = Zamykaj_Okna(Sub() Wczytaj(f, "marza.xlsx"))
        Rejestr_Zapisz(Opis_Arkusz, "Tabela 2", False)
        Assert.Contains("Tabela 3", Assert.Single(okna))
        ' Opening with FileShare.None fails if the failed load still holds the workbook.
        IO.File.Open(IO.Path.Combine(Katalog, "marza.xlsx"), IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
        okna = Zamykaj_Okna(Sub() Wczytaj(f, "pusty.xlsx"))
        Assert.StartsWith("Błąd", Assert.Single(okna))
        Assert.False(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub
End Class

Public Class Testy_Import
    ''' <summary>
    ''' Margin records go to the WEW(S) register; ordering by Lp makes row 0 the first one written.
    ''' </summary>
    Private Shared Function Zapisy_Marzy(baza As String) As DataTable
        Return Zapytanie(baza, "SELECT VaN_Lp, VaN_Dokument, VaN_RazemNetto FROM cdn.VatNag WHERE VaN_Rejestr = 'WEW(S)' ORDER BY VaN_Lp")
    End Function

    Private Shared Function Kody_MR_UZ() As DataTable
        ' Grouping per document makes a doubled MR_UZ code show as ile above 1.
        Return Zapytanie("cdn_firma_demo", "SELECT v.VaN_Dokument, count(*) AS ile FROM cdn.DokKodyJPKV7 k JOIN cdn.VatNag v ON v.VaN_VaNID = k.DKJ_VaNID WHERE k.DKJ_Kod = 'MR_UZ' GROUP BY v.VaN_Dokument")
    End Function

    <Fact>
    Public Sub Import_zapisuje_marze_w_rejestrze_i_dodaje_kod_JPK()
        Rejestr_Zapisz(Opis_Kod_JPK, "MR_UZ", False)
        Dim f = Nowy_Form1()
        Wczytaj(f, "marza.xlsx")
        f.Button_Zapisz.PerformClick()
        Dim zapisy = Zapisy_Marzy("cdn_firma_demo")
        ' 10 rows in, 9 written: the row without a source document is skipped with the message
        ' checked below.
        Assert.Equal(9, zapisy.Rows.Count)
        Assert.Equal("FS/1/2026", zapisy.Rows(0)("VaN_Dokument"))
        Assert.Equal(12.25D, zapisy.Rows(0)("VaN_RazemNetto"))
        Assert.Equal(9, Kody_MR_UZ.Rows.Count)
        Assert.Contains("Brak dokumentu źrósłowego, pomijam generowanie!", Form_Status_Formatka.RTB_Opis.Text)
        ' Only the company chosen in the list is written to.
        Assert.Equal(0, Zapisy_Marzy("cdn_firma_handlowa").Rows.Count)
        Assert.False(f.Button_Zapisz.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub Ponowny_import_zglasza_duplikaty_a_kod_JPK_dodaje_raz()
        Dim f = Nowy_Form1()
        ' An emptied JPK code is skipped as BRAK is.
        Rejestr_Zapisz(Opis_Kod_JPK, "", False)
        Wczytaj(f, "marza.xlsx")
        f.Button_Zapisz.PerformClick()
        ' After the emptied code, FS/2 is the only document with MR_UZ, so its code does not come
        ' from this setting.
        Assert.Equal({"FS/2/2026"}, Kody_MR_UZ.Rows.Cast(Of DataRow).Select(Function(r) r("VaN_Dokument").ToString))
        ' The code is saved before the duplicate is found; FS/2 has it already.
        Rejestr_Zapisz(Opis_Kod_JPK, "mr_uz", False)
        Wczytaj(f, "marza.xlsx")
        f.Button_Zapisz.PerformClick()
        Assert.Equal(9, Zapisy_Marzy("cdn_firma_demo").Rows.Count)
        ' No document gets the code twice, though this second run reports every record as a
        ' duplicate.
        Assert.All(Kody_MR_UZ.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(1L, r("ile")))
        Assert.Equal(9, Kody_MR_UZ.Rows.Count)
        Dim duplikat = "Błąd generowania zapisu VAT! - (FS/1/2026) duplikacja z dokumentem(ami): Lp VAT2: 1 dokument: FS/1/2026"
        Assert.Contains(duplikat, Form_Status_Formatka.RTB_Opis.Text)
        ' One node for each of the nine documents written by the first run.
        Assert.Equal(9, Form_StatusTree_Formatka.TV_Status.Nodes.Count)
        Assert.StartsWith(duplikat, Form_StatusTree_Formatka.TV_Status.Nodes(0).Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Wersja_demo_konczy_po_10_dokumentach()
        Dim f = Nowy_Form1()
        ' Clears the loaded list, so only the 11 documents built here are counted.
        _Dokumenty.Dokumenty_VAT = Nothing
        For i = 1 To 11
            Dim dokument As New JK_Struktury.Dokument_VAT_Class With {.NrDokumentu = "FS/" & i}
            ' Every document is marked as lacking a source, so nothing is written and only the
            ' limit of 10 is tested.
            dokument.Podmiot.Nazwa_rozbij_na_123("Brak dokumentu!")
            _Dokumenty.AddNew(dokument)
        Next
        f.Dodaj_Vat_New()
        Assert.Contains("Wersja DEMO przenosi max 10 dokumentów!", Form_Status_Formatka.RTB_Opis.Text)
        Assert.Contains("(10 z 11)", Form_Status_Formatka.RTB_Opis.Text)
        ' The counter stops at 10, so the eleventh document is never reached.
        Assert.DoesNotContain("(11 z 11)", Form_Status_Formatka.RTB_Opis.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Nieznana_firma_jest_odrzucona_z_powodem()
        Dim combo As New ComboBox With {.Text = "Firma Nieznana"}
        Dim zalogowano As Boolean = True
        ' The name is in no company list, so the login returns False and one message window names
        ' the company.
        Dim okna = Zamykaj_Okna(Sub() zalogowano = JK_CDN_Logowanie_OPT("KB;KP", combo, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False))
        Assert.False(zalogowano)
        Assert.Contains("Firma Nieznana", Assert.Single(okna))
    End Sub
End Class

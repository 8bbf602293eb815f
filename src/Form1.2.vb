' Imports a margin-settlement spreadsheet into the accounting system's VAT registers and generates
' margin entries for each matching VAT record. The constructor registers extra parameters with
' their defaults and opens the connection, and loading the form builds the grid over the shared
' document collection held by JK_Wczytaj_XLS. The read button delegates to that module, and the
' save button logs in and runs Dodaj_Vat_New over the same collection. Dodaj_Vat_New opens a
' session per document, fetches the VAT record, optionally adds a JPK code, and saves a generated
' margin entry only when no duplicate is reported.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Mapowania_FPL
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_Form_StatusTree
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Grafika
Imports JK_Bibliotekax_4.JK_Pytania
Imports JK_Bibliotekax_4.JK_Tlumaczenia
Imports JK_Bibliotekax_4.JK_Tlumaczenia_krajow
Imports JK_Bibliotekax_4.Module_JK_Arkusz
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Wielofirmowosc_Module
Imports JK_Bibliotekax_4.Module_JK_Wielofirmowosc
Imports JK_Bibliotekax_4.JK_ConfusionBox
Imports JK_Bibliotekax_4.JK_Pytania_Class
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci
Imports JK_Bibliotekax_4.JK_Crona
Imports JK_Bibliotekax_4.JK_Debuger_Class
Imports JK_Bibliotekax_4.JK_TreeView
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Public _load As Boolean = True 'czy trwa prowadzenie formularza

    Dim Podmioty
    Dim sesja_KNT As CDNBase.AdoSession
    ''' <summary>
    ''' Defaults to True and is overwritten during load when the configuration row exists.
    ''' </summary>
    Dim sprawdzanie_NIP As Boolean = True

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        MyApp_Par_Dodatkowe.AddNew("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", "BRAK")
        ' Dodaj_Vat_New reads the keys back by these texts, so they must match exactly.
        MyApp_Par_Dodatkowe.AddNew("Rejestr dla dokumentów rozliczenia marży", "WEW(S)")
        ' These three are registered with defaults alongside the others, but none of them is read
        ' within this file.
        MyApp_Par_Dodatkowe.AddNew("Nazwa arkusza do importu", "Tabela 2")
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny do odszukania dokumentu", "Etykiety wierszy")
        MyApp_Par_Dodatkowe.AddNew("Wartość pola (kolumny do odszukania) kończąca dane", "Suma końcowa")

        Ustal_Connection(Me, True, "KB;KP", True)

        ' Ends the whole application, not just the form, when Tag is False after the connection
        ' setup.
        If Me.Tag = False Then End 'raczej nie wyskoczy, ale dmuchajmy na zimne :)

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        SS_Gorny.Visible = True
        SS_Dolny.Visible = True


        _Czy_Wersja_Demo = _Czy_Wersja_Demo

        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        JK_OPT_Wielofirmowosc(Me, False)


        My.Application.DoEvents()

        ' The grid is bound to JK_Wczytaj_XLS._Dokumenty, the same collection that Dodaj_Vat_New
        ' iterates, so rows shown here are exactly the documents that will be processed.
        JK_Wczytaj_XLS.JKDGV = New JKDGV_Class(DGV, New JKDGV_Class.Kolumny_Class, New CheckBox With {.Name = "CheckBox_EditOnGrid", .Checked = False}, Nothing, Nothing, Nothing,
                                               New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True}, New Button With {.Name = "Button_Odswiez"},
                                               True, Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Dokumenty_VAT, Nothing, Nothing, "", "", False, -1, Nothing, JK_Wczytaj_XLS._Dokumenty)

        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Waluta")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("TypRejestru")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Termin")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("KorektaDo")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("FormaPlatnosci")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Razem_Vat")
        ' Razem_Marza is shown because it is the amount passed to GenerujFMarza for each document.
        JK_Wczytaj_XLS.JKDGV.Pokaz_Kolumne("Razem_Marza")

        oo()

        'blok odczytu konfiguracji systemu, czy sprawdzac nip
        Dim dt As DataTable = Tabela_Select("Fir_Wartosc", "cdn.Firma", "fir_numer=1494", "", False, 0)
        ' Only the exact value "1" turns NIP checking on; any other value turns it off, and a
        ' missing row keeps the default True.
        If dt.Rows.Count > 0 Then sprawdzanie_NIP = (dt.Rows(0).Item("Fir_Wartosc") = "1")


        ' Cleared last so that code checking _load can tell the initial setup apart from user
        ' changes.
        _load = False


        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click

        ' Loading is delegated entirely, and the results end up in the collection the grid was
        ' bound to on load.
        JK_Wczytaj_XLS.Wczytaj_XLS(Me)


    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' Brings an open status window to the front so the progress messages written during
        ' generation are visible.
        If Not IsNothing(Form_Status_Formatka) AndAlso Form_Status_Formatka.Visible Then Form_Status_Formatka.Select()

        ' Generation runs only after a successful login, which also sets JK_OPT_Login used to
        ' create sessions; the button stays enabled if login fails.
        If JK_CDN_Logowanie_OPT("KB;KP", ComboBox_Bazy_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) Then

            Dodaj_Vat_New()
            Button_Zapisz.Enabled = False

        End If

    End Sub


    Public Sub Dodaj_Vat_New()


        Dim Licznik_Dodany As Integer = 0

        ' With an empty collection nothing is generated and no logout happens; only the status
        ' label is reset.
        If JK_Wczytaj_XLS._Dokumenty.Dokumenty_VAT.Length > 0 Then

            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & JK_Wczytaj_XLS._Dokumenty.Dokumenty_VAT.Length, False, "", False, False)
            If _Czy_Wersja_Demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)
            Dim Mapowania_Class As New JK_Mapowania_FPL.Mapowania_FPL_Class

            ' Both values are trimmed and upper-cased, so "mr_uz " and "MR_UZ" select the same JPK
            ' code.
            Dim _domyslny_kod_jpk As String = Rejestr_Odczytaj("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", False).ToString.Trim.ToUpper
            Dim _rejestr_importu_marzy As String = Rejestr_Odczytaj("Rejestr dla dokumentów rozliczenia marży", False).ToString.Trim.ToUpper


            For Each _Dokument_VAT In JK_Wczytaj_XLS._Dokumenty.Dokumenty_VAT

                Try

                    ' The counter rises for every document, including skipped and failed ones, so
                    ' the demo limit counts attempts rather than saved entries.
                    Licznik_Dodany += 1

                    Form_Status_Dodaj_Opis("#SGeneruję zapisy vat (" & Licznik_Dodany & " z " & JK_Wczytaj_XLS._Dokumenty.Dokumenty_VAT.Length & ") dokument: " & _Dokument_VAT.NrDokumentu & " dla kontrahenta: " & _Dokument_VAT.Podmiot.Nazwa1, False, "", False, False)


                    TSL_Status.Text = "(" & Licznik_Dodany & " z " & JK_Wczytaj_XLS._Dokumenty.Dokumenty_VAT.Length & ") " & _Dokument_VAT.NrDokumentu & vbCrLf & _Dokument_VAT.Podmiot.Nazwa1


                    My.Application.DoEvents()

                    ' Documents whose contractor name is the "Brak dokumentu!" marker have no
                    ' source record and are skipped.
                    If _Dokument_VAT.Podmiot.Nazwa1 <> "Brak dokumentu!" Then


                        Try

                            ' A fresh session per document keeps a failed document from leaving
                            ' unsaved changes in the next one's session.
                            JK_OPT_Sesja = JK_OPT_Login.CreateSession
                            ' Single quotes are doubled for the filter; for example FV/1'A becomes
                            ' 'FV/1''A'.
                            Dim rvat As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").item(" VaN_Dokument = '" & _Dokument_VAT.NrDokumentu.Replace("'", "''") & "' ")

                            ' The code is added only when it is not already on the record, so
                            ' rerunning does not duplicate it, and it is saved before the margin
                            ' entry is built.
                            If _domyslny_kod_jpk <> "BRAK" And _domyslny_kod_jpk <> "" Then
                                Dim znaleziony As Boolean = False

                                For Each KodJPK As CDNHeal.DokKodyJPKV7Class In rvat.KodyJPKV7
                                    If KodJPK.Kod = _domyslny_kod_jpk Then
                                        znaleziony = True
                                        Exit For
                                    End If
                                Next

                                If znaleziony = False Then
                                    rvat.DodajKodJPKV7Bezwarunkowo(_domyslny_kod_jpk)
                                    JK_OPT_Sesja.Save()
                                End If


                            End If

                            ' The record is opened again by its ID, after any JPK save, to serve
                            ' as the source for the margin entry.
                            Dim zapis_vat As CDNRVAT.VATClass = JK_OPT_Sesja.CreateObject("CDN.RejestryVAT", "VaN_VaNID=" & rvat.ID)
                            Dim zapis_marza As CDNRVAT.VATClass = JK_OPT_Sesja.CreateObjectEx("CDN.REJESTRYVAT", "0", rvat.ID)

                            ' Automatic settlement and payment generation are switched off on the
                            ' source record before the margin entry is generated from it.
                            zapis_vat.ROSaveMode = 1
                            Dim platnoscDokumentu As Object = zapis_vat.PlatnoscDokumentu
                            platnoscDokumentu.RozliczanieZaliczek = 0
                            platnoscDokumentu.RozliczeniaAutomatyczne = 0
                            platnoscDokumentu.BlokadaGeneracjiPlatnosciPrzyZapisie = 1

                            zapis_marza.GenerujFMarza(zapis_vat, _rejestr_importu_marzy, _Dokument_VAT.NrDokumentu, "23.00 2  0.00 0 PL", _Dokument_VAT.Razem_Marza, rvat.RazemNetto)

                            ' The result is inserted directly into an IN list, so it is treated as
                            ' a comma-separated ID list; for example "101,102" yields VaN_VaNID in
                            ' (101,102), and an empty result means no duplicates.
                            Dim id_duplikatow As String = zapis_marza.SprawdzDuplikatVATEx(0)

                            If id_duplikatow.Trim = "" Then

                                JK_OPT_Sesja.Save()

                            Else

                                ' When duplicates exist nothing is saved, and the record numbers
                                ' and document numbers of the conflicting entries are reported
                                ' instead.
                                Dim dt_duplikaty As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" & id_duplikatow & ")", "", False, 0)

                                Dim opis_duplikatow As String = ""
                                For Each dr_t As System.Data.DataRow In dt_duplikaty.Rows
                                    ' Every entry is followed by " , ", so the listing ends with a
                                    ' trailing separator.
                                    opis_duplikatow += "Lp VAT2: " & dr_t.Item("VaN_Lp").ToString.Trim & " dokument: " & dr_t.Item("VaN_Dokument").Trim
                                    opis_duplikatow += " , "
                                Next

                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" & rvat.Dokument & ") duplikacja z dokumentem(ami): " & opis_duplikatow, False, "", False, False)
                                Form_StatusTree_Opis_AddNew(_TN_Status.Blad, "Błąd generowania zapisu VAT! - (" & rvat.Dokument & ") duplikacja z dokumentem(ami): " & opis_duplikatow, _TN_Poziom.P2_Info, -1, _TN_Image.Blad, False, _Tlo.Brak, _TN_Poziom.P1)

                            End If

                            ' Runs after every processed document, whether it was saved or
                            ' rejected as a duplicate.
                            JK_Redukuj_Pamiec()

                        Catch ex As Exception

                            ' The inner exception message is appended when present, since COM
                            ' errors often carry the useful detail there.
                            If Not IsNothing(ex.InnerException) Then
                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & _Dokument_VAT.NrDokumentu, False, "", False, False)
                            Else
                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & _Dokument_VAT.NrDokumentu, False, "", False, False)
                            End If


                        End Try

                    Else

                        Form_Status_Dodaj_Opis("#PBrak dokumentu źrósłowego, pomijam generowanie!", False, "", False, False)
                    End If

                    ' Checked after processing, so the tenth document is still handled before the
                    ' loop stops; with 15 documents in demo mode, 10 are attempted.
                    If Licznik_Dodany >= 10 And _Czy_Wersja_Demo = True Then
                        Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                        Exit For
                    End If

                Catch ex As Exception
                    ' Failures outside the generation block are reported with the document number
                    ' only, and the loop continues.
                    Form_Status_Dodaj_Opis("#CBłąd! => " & _Dokument_VAT.NrDokumentu, False, "", False, False)
                End Try

            Next

            ' Logs out once after the loop, including when the demo limit ended it early.
            Wylogowanie(Nothing, False)

            My.Application.DoEvents()

        End If

        ' Runs even when there were no documents, leaving the status label visible and empty.
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

End Class

' Form that shows imported VAT documents in a grid and, on save, turns each one into a
' margin-settlement entry in the accounting system's VAT registers. The constructor registers the
' extra parameters and checks the connection. Form1_Load builds the grid over
' JK_Wczytaj_XLS._Dokumenty and reads one company setting. The load button hands the form to
' Wczytaj_XLS. The save button logs in and, only on success, runs Dodaj_Vat_New, which walks
' _Dokumenty.Dokumenty_VAT and then logs out.
Imports System.ComponentModel
Imports CDNBase
Imports CDNHeal
Imports CDNRVAT
Imports JK_Bibliotekax_4.JKDGV_Class
Imports JK_Bibliotekax_4.JK_Functions_IO
Imports JK_Bibliotekax_4.JK_Mapowania_FPL
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_Form_StatusTree
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Wielofirmowosc_Module
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci
Imports JK_Bibliotekax_4.JK_TreeView
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Private Podmioty
    ''' <summary>
    ''' Stays True until Form1_Load has finished building the grid, then is set to False.
    ''' </summary>
    Public _load As Boolean = True
    Private sesja_KNT As CDNBase.AdoSession
    ''' <summary>
    ''' Defaults to True and is only overwritten in Form1_Load, from the cdn.Firma lookup.
    ''' </summary>
    Private sprawdzanie_NIP As Boolean = True

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        MyApp_Par_Dodatkowe.AddNew(False, "Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", "BRAK")
        MyApp_Par_Dodatkowe.AddNew(False, "Rejestr dla dokumentów rozliczenia marży", "WEW(S)")
        MyApp_Par_Dodatkowe.AddNew(False, "Nazwa arkusza do importu", "Tabela 2")
        MyApp_Par_Dodatkowe.AddNew(False, "Nazwa kolumny do odszukania dokumentu", "Etykiety wierszy")
        MyApp_Par_Dodatkowe.AddNew(False, "Wartość pola (kolumny do odszukania) kończąca dane", "Suma końcowa")

        ' Tag is read as the outcome of this call; when it is False, End stops the whole
        ' application before the form is shown.
        Ustal_Connection(Me, True, "KB;KP", True)
        If Tag = False Then End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SS_Gorny.Visible = True
        SS_Dolny.Visible = True
        Dim dt As DataTable
        _Czy_Wersja_Demo = _Czy_Wersja_Demo

        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        JK_OPT_Wielofirmowosc(Me, False)

        My.Application.DoEvents()
        ' The grid wrapper is bound to DGV with JK_Wczytaj_XLS._Dokumenty as its data, editing on
        ' the grid off and auto-search on. It is stored on JK_Wczytaj_XLS, not on the form.
        JK_Wczytaj_XLS.JKDGV = New JKDGV_Class(DGV, New Kolumny_Class, New CheckBox With {.Name = "CheckBox_EditOnGrid", .Checked = False}, Nothing, Nothing, Nothing,
                              New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True},
                              New Button With {.Name = "Button_Odswiez"}, True, Nothing, Nothing, Nothing, Nothing, Nothing, ,
                              Nothing, Nothing, "", "", False, -1, Nothing, JK_Wczytaj_XLS._Dokumenty)

        ' Hides the columns not used for margin entries and shows Razem_Marza, the amount that
        ' Dodaj_Vat_New later passes to GenerujFMarza.
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Waluta")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("TypRejestru")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Termin")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("KorektaDo")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("FormaPlatnosci")
        JK_Wczytaj_XLS.JKDGV.Ukryj_Kolumne("Razem_Vat")
        JK_Wczytaj_XLS.JKDGV.Pokaz_Kolumne("Razem_Marza")
        oo()

        ' sprawdzanie_NIP becomes True only when Fir_Wartosc equals "1". If no row comes back, it
        ' keeps its True default.
        dt = Tabela_Select("Fir_Wartosc", "cdn.Firma", "fir_numer=1494", "", False, 0)
        If dt.Rows.Count > 0 Then sprawdzanie_NIP = (dt.Rows(0)("Fir_Wartosc") = "1")

        _load = False
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_XLS(Me)
    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        ' Brings an open status window to the front before the long posting run writes to it.
        If Not IsNothing(Form_Status_Formatka) AndAlso Form_Status_Formatka.Visible Then Form_Status_Formatka.Select()
        ' Logs in for "KB;KP" with the company chosen in ComboBox_Bazy_Wielofirmowosc. On failure
        ' nothing is posted and the button stays enabled.
        If JK_CDN_Logowanie_OPT("KB;KP", Me.ComboBox_Bazy_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) Then
            Dodaj_Vat_New()
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each document is handled on its own session and inside its own Try blocks, so one failure is
    ''' logged and the loop moves on. With an empty list, only the status label is reset.
    ''' </summary>
    Public Sub Dodaj_Vat_New()
        Dim _nr_kol As Integer = 0

        If _Dokumenty.Dokumenty_VAT.Length > 0 Then

            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & _Dokumenty.Dokumenty_VAT.Length, False, "", False, False)
            If _Czy_Wersja_Demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)


            Dim MapowanieFPL As New Mapowania_FPL_Class

            ' Both parameters are read once, trimmed and upper-cased, so " mr_uz " becomes "MR_UZ"
            ' and "brak" in any case skips the JPK step.
            Dim kod_jpk As String = Rejestr_Odczytaj("Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć", False).ToString().Trim.ToUpper
            Dim rejestr_marza As String = Rejestr_Odczytaj("Rejestr dla dokumentów rozliczenia marży", False).ToString().Trim.ToUpper
            For Each _Dokument_VAT As Dokument_VAT_Class In _Dokumenty.Dokumenty_VAT
                Try
                    ' Counts every document reached, including skipped and failed ones. The
                    ' progress text and the demo limit both use this count.
                    _nr_kol += 1
                    Form_Status_Dodaj_Opis("#SGeneruję zapisy vat (" & _nr_kol & " z " & _Dokumenty.Dokumenty_VAT.Length & ") dokument: " & _Dokument_VAT.NrDokumentu & " dla kontrahenta: " & _Dokument_VAT.Podmiot.Nazwa1, False, "", False, False)
                    TSL_Status.Text = "(" & _nr_kol & " z " & _Dokumenty.Dokumenty_VAT.Length & ") " & _Dokument_VAT.NrDokumentu & vbNewLine & _Dokument_VAT.Podmiot.Nazwa1
                    My.Application.DoEvents()

                    ' Rows marked with the name "Brak dokumentu!" have no source entry and are
                    ' skipped.
                    If _Dokument_VAT.Podmiot.Nazwa1 <> "Brak dokumentu!" Then

                        Try

                            ' A new session is created for every document, replacing the
                            ' JK_OPT_Sesja left by the previous one.
                            JK_OPT_Sesja = JK_OPT_Login.CreateSession
                            ' Finds the source entry by document number, with single quotes
                            ' doubled, so FV'1 becomes VaN_Dokument = 'FV''1'.
                            Dim vat_ As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").item(" VaN_Dokument = '" & Replace(_Dokument_VAT.NrDokumentu, "'", "''") & "' ")
                            Dim zapis_vat As CDNRVAT.VATClass

                            If kod_jpk <> "BRAK" And kod_jpk <> "" Then
                                Dim znaleziony As Boolean = False
                                ' Adds the JPK code only if the entry lacks it, so a rerun does
                                ' not add it twice. This is saved at once, apart from the margin
                                ' save.
                                For Each kod_jpk_IN As CDNHeal.DokKodyJPKV7Class In vat_.KodyJPKV7
                                    If kod_jpk_IN.Kod = kod_jpk Then
                                        znaleziony = True
                                        Exit For
                                    End If
                                Next

                                If znaleziony = False Then
                                    vat_.DodajKodJPKV7Bezwarunkowo(kod_jpk)
                                    JK_OPT_Sesja.Save()
                                End If
                            End If

                            ' Reopens the source entry by ID as a VATClass and creates zapis_marza
                            ' from that same ID to receive the margin document.
                            zapis_vat = JK_OPT_Sesja.CreateObject("CDN.RejestryVAT", "VaN_VaNID=" & vat_.ID) 'główna klasa vat z id dokumentu
                            Dim zapis_marza As CDNRVAT.VATClass = JK_OPT_Sesja.CreateObjectEx("CDN.REJESTRYVAT", "0", vat_.ID)
                            zapis_vat.ROSaveMode = 1

                            Dim platnoscDokumentu As Object = zapis_vat.PlatnoscDokumentu
                            platnoscDokumentu.RozliczanieZaliczek = 0
                            platnoscDokumentu.RozliczeniaAutomatyczne = 0
                            platnoscDokumentu.BlokadaGeneracjiPlatnosciPrzyZapisie = 1

                            ' Passes the grid's Razem_Marza and the source entry's RazemNetto, and
                            ' posts to the register named by the parameter (default "WEW(S)").
                            zapis_marza.GenerujFMarza(zapis_vat, rejestr_marza, _Dokument_VAT.NrDokumentu, "23.00 2  0.00 0 PL", _Dokument_VAT.Razem_Marza, vat_.RazemNetto)

                            Dim id_duplikatow As String = zapis_marza.SprawdzDuplikatVATEx(False)
                            ' An empty duplicate list means the session is saved. Otherwise the
                            ' returned IDs go straight into an IN (...) filter, and this
                            ' document's margin entry is not saved.
                            If id_duplikatow.Trim = "" Then
                                JK_OPT_Sesja.Save()

                            Else

                                Dim dt_duplikaty As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" & id_duplikatow & ")", "", False, 0)


                                ' Builds text such as "Lp VAT2: 5 dokument: FV/1 , " for each
                                ' duplicate, leaving a trailing separator.
                                Dim opis_duplikatow As String = ""
                                For Each row As DataRow In dt_duplikaty.Rows
                                    opis_duplikatow &= "Lp VAT2: " & row("VaN_Lp").ToString.Trim & " dokument: " & row("VaN_Dokument").Trim
                                    opis_duplikatow += " , "
                                Next

                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" & vat_.Dokument & ") duplikacja z dokumentem(ami): " & opis_duplikatow, False, "", False, False)
                                Form_StatusTree_Opis_AddNew(_TN_Status.Błąd,
                                            "Błąd generowania zapisu VAT! - (" & vat_.Dokument & ") duplikacja z dokumentem(ami): " & opis_duplikatow,
                                            _TN_Poziom.Zakończono, -1, _TN_Image.Stop_1, False, _Tlo.Czerwone, _TN_Poziom.Opis)
                            End If
                            JK_Redukuj_Pamiec()
                        Catch ex As Exception
                            ' Adds the inner exception's message when there is one, then the
                            ' document number, and the loop continues.
                            If Not IsNothing(ex.InnerException) Then
                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message & vbNewLine & _Dokument_VAT.NrDokumentu, False, "", False, False)
                            Else
                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & _Dokument_VAT.NrDokumentu, False, "", False, False)
                            End If
                        End Try
                    Else
                        Form_Status_Dodaj_Opis("#PBrak dokumentu źrósłowego, pomijam generowanie!", False, "", False, False)
                    End If
                    ' Checked after processing, so the demo stops right after the tenth document
                    ' reached, skipped ones included.
                    If _nr_kol >= 10 And _Czy_Wersja_Demo = True Then
                        Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                        Exit For
                    End If
                Catch ex As Exception
                    Form_Status_Dodaj_Opis("#CBłąd! => " & _Dokument_VAT.NrDokumentu, False, "", False, False)
                End Try
            Next
            ' Logout runs once after the loop, including after the demo-limit exit.
            Wylogowanie(Nothing, False)

            My.Application.DoEvents()
        End If


        ' Runs even when there were no documents, clearing the progress text.
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

End Class

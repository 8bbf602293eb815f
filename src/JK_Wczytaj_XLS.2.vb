' Imports sheet rows from an Excel workbook as VAT documents and shows them in a grid. Wczytaj_XLS
' asks for the file, opens an OLE DB connection to it and hands over to Wczytaj_XLS1. Wczytaj_XLS1
' reads the configured sheet, keeps rows up to the end marker, and builds one document per row.
' Header data for each document is taken from the matching VatNag record. The connection, the
' document collection and the grid are module-level state shared by both methods, so Wczytaj_XLS
' must run first.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_Komunikat
Imports System.Data.OleDb
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Enumy
Imports JK_Bibliotekax_4.JK_Rejestry
Module JK_Wczytaj_XLS
    ''' <summary>
    ''' Must be assigned by the caller before an import, since Wczytaj_XLS1 refreshes it.
    ''' </summary>
    Public JKDGV As JK_Bibliotekax_4.JKDGV_Class
    Dim excelConnection As OleDbConnection
    ''' <summary>
    ''' Collection that Wczytaj_XLS1 appends documents to; Wczytaj_XLS clears it at the start of
    ''' each import.
    ''' </summary>
    Public _Dokumenty As New Dokumenty_VAT_Class
    Public Licznik_Application_DoEvents As Integer = 0
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress

    Sub Wczytaj_XLS(ByVal _form As Object)
        _form.Button_Zapisz.Enabled = False
        _form.Button_Zapisz.text = "Rozpocznij import"
        Dim _OpenFileDialog As New OpenFileDialog
        _OpenFileDialog.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        _OpenFileDialog.FileName = "*.xlsx"
        _OpenFileDialog.ShowDialog()
        _form.Refresh()

        ' Cleared before the cancel check, so even a cancelled dialog empties the previous import.
        _Dokumenty.Dokumenty_VAT = Nothing

        ' A cancelled dialog leaves the preset "*.xlsx" as the file name, so this check ends the
        ' import with nothing loaded.
        If _OpenFileDialog.FileName = "*.xls" Or _
            _OpenFileDialog.FileName = "*.xlsx" Then Exit Sub

        Call JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(_form, JK_Progres)

        Try
            ' HDR=Yes makes the first sheet row supply column names, which the code later uses by
            ' name; IMEX=1 reads mixed-type columns as text.
            Dim ConnectionString As String = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                "Data Source=" & _OpenFileDialog.FileName & ";" & _
                "Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1"""
            excelConnection = New OleDbConnection(ConnectionString)
            excelConnection.Open()

            Call Wczytaj_XLS1(_form)
        Catch ex As Exception
            _form.ComboBox_Arkusz.Enabled = False
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd", ex.Message)
        End Try

        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

    End Sub

    Sub Wczytaj_XLS1(ByVal _form As Object)
        Dim dt As New DataTable
        Try
            ' The sheet name comes from the registry with "$" appended. In the demo licence TOP 10
            ' limits the read to ten rows.
            Dim Nazwa_Arkusza As String = "SELECT " & IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " TOP  10 ", "") & " * FROM [" & Rejestr_Odczytaj("Nazwa arkusza do importu").ToString.Trim & "$]   "
            Dim nCmd As New System.Data.OleDb.OleDbCommand(Nazwa_Arkusza, excelConnection)

            Dim nAdapter As New System.Data.OleDb.OleDbDataAdapter(nCmd)
            nAdapter.Fill(dt)
            nAdapter.Dispose()
            nCmd.Dispose()
            ' The workbook is released as soon as the rows are in memory.
            excelConnection.Close()
            excelConnection.Dispose()

            Dim Nazwa_Pola As String = Rejestr_Odczytaj("Nazwa kolumny do odszukania dokumentu").ToString.Trim
            Dim Wartosc_Konczaca_Dane As String = Rejestr_Odczytaj("Wartość pola (kolumny do odszukania) kończąca dane").ToString.Trim

            ' Keeps rows whose key column is neither null nor the end-marker value, sorted by that
            ' column. If no row is left, CopyToDataTable throws and the catch reports the error.
            dt = dt.Select("1=1 and not [" & Nazwa_Pola & "] is null and [" & Nazwa_Pola & "]  <> '" & Wartosc_Konczaca_Dane & "'", "[" & Nazwa_Pola & "] ASC").CopyToDataTable

            Dim _Dokument As Dokument_VAT_Class
            Dim TabelaVatNag As DataTable

            For q = 0 To dt.Rows.Count - 1
                ' Appending "" turns a DBNull cell into an empty string, so blank keys are skipped
                ' here as well.
                If (dt.Rows(q)(Nazwa_Pola) & "").ToString.Trim <> "" Then

                    _Dokument = New Dokument_VAT_Class
                    _Dokument.NrDokumentu = (dt.Rows(q)(Nazwa_Pola) & "").ToString.Trim
                    Dim Pozycja As New Dokument_VAT_Class.Pozycja
                    ' Swaps the decimal point for a comma to match a comma decimal separator.
                    Pozycja.Marza_Kwota = dt.Rows(q)("Suma z marża").ToString.Replace(".", ",")

                    ' Apostrophes are doubled so a document number containing one stays a valid
                    ' SQL literal.
                    TabelaVatNag = Tabela_Select("*", "cdn.VatNag", " VaN_Dokument = '" & _Dokument.NrDokumentu.Replace("'", "''") & "' ")
                    ' When several VatNag rows match, only the first is used.
                    If Not IsNothing(TabelaVatNag) AndAlso TabelaVatNag.Rows.Count > 0 Then
                        _Dokument.TypRejestru = TabelaVatNag.Rows(0).Item("VaN_Typ")
                        _Dokument.Rejestr = TabelaVatNag.Rows(0).Item("VaN_Rejestr")
                        _Dokument.DataWystawienia = TabelaVatNag.Rows(0).Item("VaN_DataWys")
                        _Dokument.DataOperacji = TabelaVatNag.Rows(0).Item("VaN_DataOpe")
                        _Dokument.Podmiot.Nazwa_rozbij_na_123(TabelaVatNag.Rows(0).Item("VaN_KntNazwa1") & " " & _
                                                            TabelaVatNag.Rows(0).Item("VaN_KntNazwa2") & " " & _
                                                            TabelaVatNag.Rows(0).Item("VaN_KntNazwa3"))
                        _Dokument.RodzajTransakcji = TabelaVatNag.Rows(0).Item("VaN_Export")
                        Pozycja.Netto = TabelaVatNag.Rows(0).Item("VaN_RazemNetto")
                    Else
                        ' A document missing from VatNag is still listed, flagged by its
                        ' contractor name.
                        _Dokument.TypRejestru = Dokument_VAT_Class._TypRejestru.inny
                        _Dokument.Rejestr = ""
                        _Dokument.Podmiot.Nazwa_rozbij_na_123("Brak dokumentu!")
                    End If

                    _Dokument.Pozycje_AddNew(Pozycja)
                    _Dokumenty.AddNew(_Dokument)
                End If

            Next

            JKDGV.Usun_Filtry_DGV()
            JKDGV.Odswiez_DGV(True, _Dokumenty.Dokumenty_VAT)


            JKDGV.Width = JKDGV.Width - 2
            JKDGV.Width = JKDGV.Width + 2

            _form.Button_Zapisz.Enabled = True
            ' The count covers every document added during this import.
            _form.Button_Zapisz.text = "Rozpocznij import, liczba dokumentów: " & _Dokumenty.Dokumenty_VAT.Length
        Catch ex As Exception
            ' The workbook is released also when the sheet could not be read.
            excelConnection.Close()
            excelConnection.Dispose()
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Blad, _Ikona.Error, "Błąd", ex.Message)
        End Try
        ' Runs on both success and error; Wczytaj_XLS hides the progress window again after this
        ' returns.
        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
    End Sub

End Module

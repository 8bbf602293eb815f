' Loads VAT document numbers and margin sums from an Excel worksheet, matches each number against
' the cdn.VatNag table and shows the results in a grid. Wczytaj_XLS asks the user for a workbook,
' opens the module-level OLE DB connection to it and passes control to Wczytaj_XLS1. Wczytaj_XLS1
' reads the sheet through that connection, closes it, filters and sorts the rows, and builds one
' document with one item per row in the shared _Dokumenty collection, which the grid then
' displays. The save button stays disabled until a load succeeds, and then its caption shows the
' document count.
Imports JK_Bibliotekax_4

Public Module JK_Wczytaj_XLS
    ''' <summary>
    ''' Wczytaj_XLS1 uses this grid, so it must be assigned before a load.
    ''' </summary>
    Public JKDGV As JKDGV_Class
    Dim excelConnection As System.Data.OleDb.OleDbConnection
    Public _Dokumenty As New JK_Struktury.Dokumenty_VAT_Class
    Public Licznik_Application_DoEvents As Integer = 0
    Public JK_Progres As New JK_Progress
    Sub Wczytaj_XLS(_form As Object)
        _form.Button_Zapisz.Enabled = False
        _form.Button_Zapisz.text = "Rozpocznij import"
        Dim _OpenFileDialog As New OpenFileDialog
        _OpenFileDialog.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        _OpenFileDialog.FileName = "*.xlsx"
        _OpenFileDialog.ShowDialog()
        _form.Refresh()
        ' The previous result is cleared before the dialog result is checked, so cancelling still
        ' empties the list.
        _Dokumenty.Dokumenty_VAT = Nothing
        ' The file name still equals one of the initial patterns when the dialog was cancelled,
        ' and nothing is imported in that case.
        If _OpenFileDialog.FileName <> "*.xls" And _OpenFileDialog.FileName <> "*.xlsx" Then
            JK_Progres_Pokaz_Center_Form(_form, JK_Progres)
            Try
                ' HDR=Yes makes the first sheet row supply the column names used below, and IMEX=1
                ' reads mixed-type columns as text.
                Dim ConnectionString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _OpenFileDialog.FileName & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1"""
                excelConnection = New System.Data.OleDb.OleDbConnection(ConnectionString)
                excelConnection.Open()
                Wczytaj_XLS1(_form)
            Catch ex As Exception
                ' The sheet selector is disabled when the workbook cannot be opened.
                _form.ComboBox_Arkusz.Enabled = False
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(1, 20, "Błąd", ex.Message, "", 1, "", 0, True, -1, DialogResult.OK, -1, "", 0, Nothing)
            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If
    End Sub
    Sub Wczytaj_XLS1(_form As Object)
        Dim DS_Arkusz As New DataTable
        Try
            Dim DB_select As OleDb.OleDbCommand
            Dim DA_select As OleDb.OleDbDataAdapter
            ' The demo version reads only the first 10 rows. The sheet name comes from a stored
            ' setting, and the "$" suffix addresses the whole worksheet.
            Dim _select As String = "SELECT " & IIf(Module_JK_Licencja._Czy_Wersja_Demo, " TOP  10 ", "") & " * FROM [" _
                                                & JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza do importu", False).ToString.Trim & "$]   "
            DB_select = New OleDb.OleDbCommand(_select, excelConnection)
            DA_select = New OleDb.OleDbDataAdapter(DB_select)
            DA_select.Fill(DS_Arkusz)
            DA_select.Dispose()
            DB_select.Dispose()
            excelConnection.Close()
            excelConnection.Dispose()
            Dim ColumnName As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny do odszukania dokumentu", False).ToString.Trim
            Dim ColumnName_Value_KoniecDanych As String = JK_Rejestry.Rejestr_Odczytaj("Wartość pola (kolumny do odszukania) kończąca dane", False).ToString.Trim
            ' Keeps only rows whose key column is non-null and differs from the configured
            ' end-of-data value, sorted by that column. CopyToDataTable throws when no rows
            ' remain, and the Catch below reports it.
            DS_Arkusz = DS_Arkusz.Select("1=1 and not [" & ColumnName & "] is null and [" & ColumnName & "]  <> '" & ColumnName_Value_KoniecDanych.Replace("'", "''") & "'", "[" & ColumnName & "] ASC").CopyToDataTable

            Dim Dokument As JK_Struktury.Dokument_VAT_Class
            Dim DS_MSSQL As DataTable
            For Each Excel_Row As DataRow In DS_Arkusz.Rows
                ' Keys that are only whitespace are skipped.
                If (Excel_Row(ColumnName) & "").Trim <> "" Then
                    Dokument = New JK_Struktury.Dokument_VAT_Class
                    Dokument.NrDokumentu = (Excel_Row(ColumnName) & "").Trim
                    Dim _pozycja As New JK_Struktury.Dokument_VAT_Class.Pozycja
                    ' Dots are replaced with commas, so 12.50 becomes 12,50.
                    _pozycja.Marza_Kwota = Excel_Row("Suma z marża").ToString.Replace(".", ",")
                    ' Apostrophes are doubled to keep the SQL literal intact, and only the first
                    ' matching header row is used.
                    DS_MSSQL = Module_JK_Tabele.Tabela_Select("*", "cdn.VatNag", " VaN_Dokument = '" & Dokument.NrDokumentu.Replace("'", "''") & "' ", "", False, 0)
                    If Not IsNothing(DS_MSSQL) AndAlso DS_MSSQL.Rows.Count > 0 Then
                        Dokument.TypRejestru = DS_MSSQL.Rows(0)("VaN_Typ")
                        Dokument.Rejestr = DS_MSSQL.Rows(0)("VaN_Rejestr")
                        Dokument.DataWystawienia = DS_MSSQL.Rows(0)("VaN_DataWys")
                        Dokument.DataOperacji = DS_MSSQL.Rows(0)("VaN_DataOpe")
                        Dokument.Podmiot.Nazwa_rozbij_na_123(DS_MSSQL.Rows(0)("VaN_KntNazwa1") & " " & DS_MSSQL.Rows(0)("VaN_KntNazwa2") & " " & DS_MSSQL.Rows(0)("VaN_KntNazwa3"))
                        Dokument.RodzajTransakcji = DS_MSSQL.Rows(0)("VaN_Export")
                        _pozycja.Netto = DS_MSSQL.Rows(0)("VaN_RazemNetto")
                    Else
                        ' When no header matches, the document is kept but marked as missing, and
                        ' its net amount is left unset.
                        Dokument.TypRejestru = JK_Struktury.Dokument_VAT_Class._TypRejestru._Brak
                        Dokument.Rejestr = ""
                        Dokument.Podmiot.Nazwa_rozbij_na_123("Brak dokumentu!")
                    End If
                    Dokument.Pozycje_AddNew(_pozycja)
                    _Dokumenty.AddNew(Dokument)
                End If
            Next
            JKDGV.Usun_Filtry_DGV()
            JKDGV.Odswiez_DGV(True, _Dokumenty.Dokumenty_VAT, False)
            ' Shrinking the grid and restoring its width leaves its size unchanged but makes it go
            ' through a resize.
            JKDGV.Width = JKDGV.Width - 2
            JKDGV.Width = JKDGV.Width + 2
            _form.Button_Zapisz.Enabled = True
            _form.Button_Zapisz.text = "Rozpocznij import, liczba dokumentów: " & _Dokumenty.Dokumenty_VAT.Length
        Catch ex As Exception
            ' The workbook is released also when the sheet could not be read.
            excelConnection.Close()
            excelConnection.Dispose()
            JK_Progres_Ukryj(JK_Progres)
            JK_Komunikat(1, 20, "Błąd", ex.Message, "", 1, "", 0, True, -1, DialogResult.OK, -1, "", 0, Nothing)
        End Try
        ' The progress window is hidden after both success and failure.
        JK_Progres_Ukryj(JK_Progres)
    End Sub
End Module

' Binds a list of documents to a DataGridView, a row each; hidden columns stay hidden across refreshes.
Public Class JKDGV_Class

    Public Enum DataSource_Type_Enum
        Dokumenty_VAT
    End Enum

    Public Class Kolumny_Class
        ''' <summary>
        ''' Column names hidden through Ukryj_Kolumne, kept apart from the grid because each refresh
        ''' builds new columns.
        ''' </summary>
        Public ReadOnly Ukryte As New List(Of String)
    End Class

    Private ReadOnly DGV As DataGridView
    Private ReadOnly Kolumny As Kolumny_Class

    Public Sub New(_DGV As DataGridView, _Kolumny As Kolumny_Class, _CheckBox_Edycja As CheckBox, _TextBox_Szukaj As Object, _Label_Licznik As Object, _ComboBox_Filtr As Object,
                   _CheckBox_AutoSzukanie As CheckBox, _Button_Odswiez As Button, _Tylko_Odczyt As Boolean, _Menu As Object, _Panel As Object, _Label_Opis As Object, _ProgressBar As Object, _Obraz As Object,
                   Optional _Typ_Danych As DataSource_Type_Enum = DataSource_Type_Enum.Dokumenty_VAT,
                   Optional _Form As Object = Nothing, Optional _Kontekst As Object = Nothing, Optional _Filtr As String = "", Optional _Sortowanie As String = "",
                   Optional _Zaznaczanie As Boolean = False, Optional _Wiersz As Integer = -1, Optional _Tabela As Object = Nothing, Optional _Dane As Object = Nothing)
        DGV = _DGV
        Kolumny = _Kolumny
        ' The rows fit the grid's font, which may be taller than the designer's (Mono's is).
        DGV.RowTemplate.Height = Math.Max(DGV.RowTemplate.Height, DGV.Font.Height + 6)
        ' The first load reads the documents from _Dane's Dokumenty_VAT member by late binding, so
        ' _Dane must be an object with that member; a Nothing array there gives an empty grid with
        ' its columns.
        Odswiez_DGV(True, _Dane.Dokumenty_VAT, False)
    End Sub

    Public Property Width As Integer
        Get
            Return DGV.Width
        End Get
        Set(value As Integer)
            DGV.Width = value
        End Set
    End Property

    Public Sub Ukryj_Kolumne(_Nazwa As String)
        ' The name is recorded only once, and even when the grid has no such column yet, so it is
        ' hidden as soon as a refresh creates it.
        If Not Kolumny.Ukryte.Contains(_Nazwa) Then Kolumny.Ukryte.Add(_Nazwa)
        If DGV.Columns.Contains(_Nazwa) Then DGV.Columns(_Nazwa).Visible = False
    End Sub

    Public Sub Pokaz_Kolumne(_Nazwa As String)
        ' Remove does nothing when the name was not hidden.
        Kolumny.Ukryte.Remove(_Nazwa)
        If DGV.Columns.Contains(_Nazwa) Then DGV.Columns(_Nazwa).Visible = True
    End Sub

    Public Sub Usun_Filtry_DGV()
        ' Only a DataTable source has a view filter to clear; Odswiez_DGV always binds one.
        If TypeOf DGV.DataSource Is DataTable Then CType(DGV.DataSource, DataTable).DefaultView.RowFilter = ""
    End Sub

    Public Sub Odswiez_DGV(_Kolumny_Od_Nowa As Boolean, _Dane As Object, _Zachowaj_Pozycje As Boolean)
        Dim dt As New DataTable
        dt.Columns.Add("NrDokumentu")
        dt.Columns.Add("TypRejestru", GetType(Integer))
        dt.Columns.Add("Rejestr")
        dt.Columns.Add("DataWystawienia", GetType(Date))
        dt.Columns.Add("DataOperacji", GetType(Date))
        dt.Columns.Add("Podmiot")
        dt.Columns.Add("RodzajTransakcji", GetType(Integer))
        dt.Columns.Add("Razem_Marza", GetType(Decimal))
        If _Dane IsNot Nothing Then
            For Each d As JK_Struktury.Dokument_VAT_Class In _Dane
                ' Empty dates go in as DBNull, so the cell is blank rather than showing
                ' 01/01/0001; the three name parts are joined without a separator, which undoes
                ' Nazwa_rozbij_na_123.
                dt.Rows.Add(d.NrDokumentu, d.TypRejestru, d.Rejestr,
                            If(d.DataWystawienia = Nothing, DBNull.Value, CObj(d.DataWystawienia)),
                            If(d.DataOperacji = Nothing, DBNull.Value, CObj(d.DataOperacji)),
                            d.Podmiot.Nazwa1 & d.Podmiot.Nazwa2 & d.Podmiot.Nazwa3, d.RodzajTransakcji, d.Razem_Marza)
            Next
        End If
        ' With the grid's default AutoGenerateColumns, binding a new table rebuilds the columns
        ' and resets their visibility, so the hidden list is applied again below.
        DGV.DataSource = dt
        For Each kolumna As DataGridViewColumn In DGV.Columns
            kolumna.Visible = Not Kolumny.Ukryte.Contains(kolumna.Name)
        Next
    End Sub

End Class

''' <summary>
''' Runs SQL on PostgreSQL through Npgsql. Polaczenie_Bazy reads the JK_Optima connection string and
''' puts in a database name when one is given, and Zapytanie builds a connection for one query, lets
''' the adapter fill a new DataTable and disposes both. An empty name keeps the configuration
''' database, so cdn.Bazy is read with "", and an empty Baza_Firmy would send Tabela_Select there as
''' well. Ustal_Connection proves the chosen company database answers with SELECT 1. Tabela_Select
''' pastes its parts into the SQL as given, leaving out a blank condition or ordering.
''' </summary>
Public Module Module_JK_Tabele
    ' The company database that Tabela_Select reads; the configuration database (cdn.Bazy) is the
    ' one of the connection string "JK_Optima" in App.config.
    Public Baza_Firmy As String = ""

    Public Function Polaczenie_Bazy(_Baza As String) As String
        Dim polaczenie As New Npgsql.NpgsqlConnectionStringBuilder(Configuration.ConfigurationManager.ConnectionStrings("JK_Optima").ConnectionString)
        If _Baza <> "" Then polaczenie.Database = _Baza
        Return polaczenie.ConnectionString
    End Function

    Public Function Zapytanie(_Baza As String, _Sql As String) As DataTable
        Dim dt As New DataTable
        Using cn As New Npgsql.NpgsqlConnection(Polaczenie_Bazy(_Baza)), da As New Npgsql.NpgsqlDataAdapter(_Sql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ' Connects Tabela_Select to the first company of cdn.Bazy: Tag True, or shows why and Tag False.
    Public Sub Ustal_Connection(_Form As Form, _Pokaz_Komunikat As Boolean, _Moduly As String, _Sprawdz_Polaczenie As Boolean)
        Try
            Dim dt As DataTable = Zapytanie("", "SELECT Baz_NazwaBazy FROM cdn.Bazy ORDER BY Baz_Nazwa LIMIT 1")
            If dt.Rows.Count = 0 Then Throw New Exception("Brak firm w bazie konfiguracyjnej.")
            Baza_Firmy = dt.Rows(0)(0)
            Zapytanie(Baza_Firmy, "SELECT 1")
            _Form.Tag = True
        Catch ex As Exception
            _Form.Tag = False
            If _Pokaz_Komunikat Then JK_Komunikat(1, 20, "Brak połączenia z bazą danych", ex.Message & If(ex.InnerException Is Nothing, "", vbNewLine & ex.GetBaseException.Message))
        End Try
    End Sub

    Public Function Tabela_Select(_Kolumny As String, _Tabela As String, _Warunek As String, _Sortowanie As String, _Distinct As Boolean, _Top As Integer) As DataTable
        Dim sql As String = "SELECT " & _Kolumny & " FROM " & _Tabela
        If _Warunek.Trim <> "" Then sql &= " WHERE " & _Warunek
        If _Sortowanie.Trim <> "" Then sql &= " ORDER BY " & _Sortowanie
        Return Zapytanie(Baza_Firmy, sql)
    End Function
End Module

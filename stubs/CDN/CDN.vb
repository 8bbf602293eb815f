' Stand-in for Optima's COM API (CDNBase, CDNHeal, CDNRVAT), which cannot be had here: only the
' members that the program and JK_Bibliotekax_4 call, working on the PostgreSQL stand-in of the
' company databases (stubs/baza_firma.sql). The companies are read from cdn.Bazy of the
' configuration database named by the connection string "JK_Optima" of the program's App.config.

Namespace CDNBase

    Public Class ApplicationClass
        ' Logs in to the company named in cdn.Bazy; an unknown company is refused.
        Public Function Login(Nazwa_Operatora As String, Haslo As String, Firma As String, Moduly As String) As Login
            ' Nazwa_Operatora, Haslo and Moduly play no part here: only the company name is
            ' checked, against cdn.Bazy, unlike Optima, which refuses a wrong operator or
            ' password.
            Dim polaczenie As New Npgsql.NpgsqlConnectionStringBuilder(Global.System.Configuration.ConfigurationManager.ConnectionStrings("JK_Optima").ConnectionString)
            Using cn As New Npgsql.NpgsqlConnection(polaczenie.ConnectionString)
                cn.Open()
                Using cmd As New Npgsql.NpgsqlCommand("SELECT Baz_NazwaBazy FROM cdn.Bazy WHERE Baz_Nazwa = @firma", cn)
                    cmd.Parameters.AddWithValue("firma", Firma & "")
                    Dim baza As Object = cmd.ExecuteScalar()
                    If baza Is Nothing Then Throw New Exception("Firma '" & Firma & "' nie istnieje w bazie konfiguracyjnej.")
                    polaczenie.Database = baza.ToString
                End Using
            End Using
            Return New Login(polaczenie.ConnectionString)
        End Function
    End Class

    Public Class Login
        Friend ReadOnly Polaczenie As String

        Friend Sub New(_Polaczenie As String)
            Polaczenie = _Polaczenie
        End Sub

        Public Function CreateSession() As AdoSession
            Return New AdoSession(Polaczenie)
        End Function
    End Class

    ' Keeps the records that it gave out; Save writes what changed on them.
    Public Class AdoSession
        Friend ReadOnly Polaczenie As String
        Private ReadOnly Obiekty As New List(Of CDNRVAT.VATClass)

        Friend Sub New(_Polaczenie As String)
            Polaczenie = _Polaczenie
        End Sub

        ' Without a filter the collection of the VAT register, with one the record it selects.
        Public Function CreateObject(ProgId As String, Optional Filtr As String = Nothing) As Object
            Sprawdz_ProgId(ProgId)
            If Filtr Is Nothing Then Return New CDNRVAT.RejestryVat(Me)
            Return New CDNRVAT.RejestryVat(Me).Item(Filtr)
        End Function

        ' A new, empty record of the VAT register.
        Public Function CreateObjectEx(ProgId As String, Klucz As String, Zrodlo As Object) As Object
            Sprawdz_ProgId(ProgId)
            Return Zarejestruj(New CDNRVAT.VATClass(Me))
        End Function

        Public Sub Save()
            Using cn As New Npgsql.NpgsqlConnection(Polaczenie)
                cn.Open()
                Using tr = cn.BeginTransaction()
                    For Each vat In Obiekty
                        vat.Zapisz(cn)
                    Next
                    tr.Commit()
                End Using
            End Using
        End Sub

        Friend Function Zarejestruj(vat As CDNRVAT.VATClass) As CDNRVAT.VATClass
            Obiekty.Add(vat)
            Return vat
        End Function

        Private Shared Sub Sprawdz_ProgId(ProgId As String)
            ' Any ProgId other than CDN.RejestryVAT throws NotSupportedException here, whereas
            ' Optima's session creates objects of many other kinds.
            If Not String.Equals(ProgId, "CDN.RejestryVAT", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Nieznany obiekt: " & ProgId)
            End If
        End Sub
    End Class

End Namespace

Namespace CDNHeal

    Public Class DokKodyJPKV7Class
        Public Property Kod As String
    End Class

End Namespace

Namespace CDNRVAT

    Public Interface IVAT
        ReadOnly Property ID As Integer
        ReadOnly Property Dokument As String
        ReadOnly Property RazemNetto As Decimal
        ReadOnly Property KodyJPKV7 As IEnumerable(Of CDNHeal.DokKodyJPKV7Class)
        Sub DodajKodJPKV7Bezwarunkowo(Kod As String)
    End Interface

    Public Interface VAT
        Inherits IVAT
    End Interface

    Public Class PlatnoscDokumentuClass
        Public Property RozliczanieZaliczek As Integer
        Public Property RozliczeniaAutomatyczne As Integer
        Public Property BlokadaGeneracjiPlatnosciPrzyZapisie As Integer
    End Class

    Public Class RejestryVat
        Private ReadOnly Sesja As CDNBase.AdoSession

        Friend Sub New(_Sesja As CDNBase.AdoSession)
            Sesja = _Sesja
        End Sub

        ' The filter is a condition on cdn.VatNag, as the caller writes it; the oldest record it
        ' selects is given.
        Public Function Item(Filtr As String) As VATClass
            Using cn As New Npgsql.NpgsqlConnection(Sesja.Polaczenie)
                cn.Open()
                Using cmd As New Npgsql.NpgsqlCommand("SELECT * FROM cdn.VatNag WHERE " & Filtr & " ORDER BY VaN_VaNID LIMIT 1", cn)
                    Using dr = cmd.ExecuteReader()
                        If Not dr.Read() Then Throw New Exception("Nie znaleziono zapisu VAT: " & Filtr)
                        Dim vat As New VATClass(Sesja)
                        vat.Wczytaj(dr)
                        dr.Close()
                        vat.Wczytaj_Kody(cn)
                        Return Sesja.Zarejestruj(vat)
                    End Using
                End Using
            End Using
        End Function
    End Class

    Public Class VATClass
        Implements VAT

        Private ReadOnly Sesja As CDNBase.AdoSession
        Private _ID As Integer
        Private _Dokument As String = ""
        Private _RazemNetto As Decimal
        Private Typ As Integer
        Private Rejestr As String = ""
        Private DataWys As Date = Today
        Private DataOpe As Date = Today
        Private KntNazwa(2) As String
        Private Export As Integer
        Private Do_Wstawienia As Boolean
        Private ReadOnly Kody As New List(Of CDNHeal.DokKodyJPKV7Class)
        Private ReadOnly Kody_Nowe As New List(Of String)

        Public Property ROSaveMode As Integer
        Public ReadOnly Property PlatnoscDokumentu As New PlatnoscDokumentuClass

        Friend Sub New(_Sesja As CDNBase.AdoSession)
            Sesja = _Sesja
        End Sub

        Public ReadOnly Property ID As Integer Implements IVAT.ID
            Get
                Return _ID
            End Get
        End Property

        Public ReadOnly Property Dokument As String Implements IVAT.Dokument
            Get
                Return _Dokument
            End Get
        End Property

        Public ReadOnly Property RazemNetto As Decimal Implements IVAT.RazemNetto
            Get
                Return _RazemNetto
            End Get
        End Property

        Public ReadOnly Property KodyJPKV7 As IEnumerable(Of CDNHeal.DokKodyJPKV7Class) Implements IVAT.KodyJPKV7
            Get
                Return Kody
            End Get
        End Property

        ' Adds the code whether or not the record has it; Save writes it.
        Public Sub DodajKodJPKV7Bezwarunkowo(Kod As String) Implements IVAT.DodajKodJPKV7Bezwarunkowo
            Kody.Add(New CDNHeal.DokKodyJPKV7Class With {.Kod = Kod})
            Kody_Nowe.Add(Kod)
        End Sub

        ' Prepares this record as the margin entry of the source record in the given register.
        Public Sub GenerujFMarza(Zrodlo As VATClass, _Rejestr As String, Numer As String, Stawki As String, Marza As Decimal, Netto As Decimal)
            Typ = Zrodlo.Typ
            DataWys = Zrodlo.DataWys
            DataOpe = Zrodlo.DataOpe
            KntNazwa = CType(Zrodlo.KntNazwa.Clone(), String())
            Export = Zrodlo.Export
            Rejestr = _Rejestr
            _Dokument = Numer
            _RazemNetto = Marza
            Do_Wstawienia = True
        End Sub

        ' "" or the comma-separated VaN_VaNIDs of the other records with this number in this register.
        Public Function SprawdzDuplikatVATEx(Opcja As Boolean) As String
            Dim id As New List(Of String)
            Using cn As New Npgsql.NpgsqlConnection(Sesja.Polaczenie)
                cn.Open()
                Using cmd As New Npgsql.NpgsqlCommand("SELECT VaN_VaNID FROM cdn.VatNag WHERE VaN_Dokument = @nr AND VaN_Rejestr = @rejestr AND VaN_VaNID <> @id ORDER BY VaN_VaNID", cn)
                    cmd.Parameters.AddWithValue("nr", _Dokument)
                    cmd.Parameters.AddWithValue("rejestr", Rejestr)
                    cmd.Parameters.AddWithValue("id", _ID)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            id.Add(dr.GetInt32(0).ToString)
                        End While
                    End Using
                End Using
            End Using
            Return String.Join(",", id)
        End Function

        Friend Sub Wczytaj(dr As Npgsql.NpgsqlDataReader)
            _ID = dr("VaN_VaNID")
            _Dokument = dr("VaN_Dokument")
            _RazemNetto = dr("VaN_RazemNetto")
            Typ = dr("VaN_Typ")
            Rejestr = dr("VaN_Rejestr")
            DataWys = dr("VaN_DataWys")
            DataOpe = dr("VaN_DataOpe")
            KntNazwa = {CStr(dr("VaN_KntNazwa1")), CStr(dr("VaN_KntNazwa2")), CStr(dr("VaN_KntNazwa3"))}
            Export = dr("VaN_Export")
        End Sub

        Friend Sub Wczytaj_Kody(cn As Npgsql.NpgsqlConnection)
            Using cmd As New Npgsql.NpgsqlCommand("SELECT DKJ_Kod FROM cdn.DokKodyJPKV7 WHERE DKJ_VaNID = @id ORDER BY DKJ_DKJID", cn)
                cmd.Parameters.AddWithValue("id", _ID)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Kody.Add(New CDNHeal.DokKodyJPKV7Class With {.Kod = dr.GetString(0)})
                    End While
                End Using
            End Using
        End Sub

        ' Writes the generated record (next Lp of its register) and the codes added since the last save.
        Friend Sub Zapisz(cn As Npgsql.NpgsqlConnection)
            If Do_Wstawienia Then
                Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO cdn.VatNag (VaN_Lp, VaN_Dokument, VaN_Typ, VaN_Rejestr, VaN_DataWys, VaN_DataOpe, VaN_KntNazwa1, VaN_KntNazwa2, VaN_KntNazwa3, VaN_Export, VaN_RazemNetto) " &
                                                      "SELECT COALESCE(MAX(VaN_Lp), 0) + 1, @nr, @typ, @rejestr, @datawys, @dataope, @knt1, @knt2, @knt3, @export, @netto FROM cdn.VatNag WHERE VaN_Rejestr = @rejestr RETURNING VaN_VaNID", cn)
                    cmd.Parameters.AddWithValue("nr", _Dokument)
                    cmd.Parameters.AddWithValue("typ", Typ)
                    cmd.Parameters.AddWithValue("rejestr", Rejestr)
                    cmd.Parameters.AddWithValue("datawys", NpgsqlTypes.NpgsqlDbType.Date, DataWys)
                    cmd.Parameters.AddWithValue("dataope", NpgsqlTypes.NpgsqlDbType.Date, DataOpe)
                    cmd.Parameters.AddWithValue("knt1", KntNazwa(0) & "")
                    cmd.Parameters.AddWithValue("knt2", KntNazwa(1) & "")
                    cmd.Parameters.AddWithValue("knt3", KntNazwa(2) & "")
                    cmd.Parameters.AddWithValue("export", Export)
                    cmd.Parameters.AddWithValue("netto", _RazemNetto)
                    _ID = cmd.ExecuteScalar()
                End Using
                Do_Wstawienia = False
            End If
            For Each kod In Kody_Nowe
                Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO cdn.DokKodyJPKV7 (DKJ_VaNID, DKJ_Kod) VALUES (@id, @kod)", cn)
                    cmd.Parameters.AddWithValue("id", _ID)
                    cmd.Parameters.AddWithValue("kod", kod)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            Kody_Nowe.Clear()
        End Sub
    End Class

End Namespace

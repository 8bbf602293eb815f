' The forms and the module state are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Pomocnik
    Public ReadOnly Katalog As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dane")
    Public Const Opis_Kod_JPK As String = "Ustaw domyślny kod JPK (np. MR_UZ) lub wpisz BRAK aby pominąć"
    Public Const Opis_Arkusz As String = "Nazwa arkusza do importu"

    ' Lays the company database "Firma Demo" anew and opens Form1 as the program does.
    Public Function Nowy_Form1() As Form1
        Using cn As New Npgsql.NpgsqlConnection(Polaczenie_Bazy("cdn_firma_demo")),
              cmd As New Npgsql.NpgsqlCommand(IO.File.ReadAllText(IO.Path.Combine(Katalog, "baza_firma.sql")), cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        If Form_Status_Formatka IsNot Nothing Then Form_Status_Formatka.Close()
        If Form_StatusTree_Formatka IsNot Nothing Then Form_StatusTree_Formatka.Close()
        _Dokumenty = New JK_Struktury.Dokumenty_VAT_Class
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    ' Loads a workbook as "Otwórz plik XLS" does once its file dialog gave the file.
    Public Sub Wczytaj(f As Form1, plik As String)
        Dim typ As Type = GetType(JK_Wczytaj_XLS).Assembly.GetType("System.Data.OleDb.OleDbConnection")
        Dim polaczenie As Object = Activator.CreateInstance(typ, "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IO.Path.Combine(Katalog, plik) & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1""")
        polaczenie.Open()
        GetType(JK_Wczytaj_XLS).GetField("excelConnection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, polaczenie)
        JK_Wczytaj_XLS.Wczytaj_XLS1(f)
    End Sub

    ' Runs the action and closes each modal window that it opens, or hands it to w_oknie; gives
    ' their titles and texts.
    Public Function Zamykaj_Okna(akcja As Action, Optional w_oknie As Action(Of Form) = Nothing) As List(Of String)
        Dim okna As New List(Of String)
        Using zegar As New Timer With {.Interval = 200}
            AddHandler zegar.Tick, Sub()
                                       For Each okno In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList
                                           okna.Add(okno.Text & ": " & String.Join(" ", okno.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           If w_oknie Is Nothing Then okno.Close() Else w_oknie(okno)
                                       Next
                                   End Sub
            zegar.Start()
            akcja()
        End Using
        Return okna
    End Function

    Public Function Siatka(f As Form1) As DataGridView
        Return f.Controls.Find("DGV", True)(0)
    End Function
End Module

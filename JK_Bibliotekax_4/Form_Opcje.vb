' The editor of the program's registered parameters: description and value each.
Public Class Form_Opcje
    Inherits Form

    Public ReadOnly DGV_Parametry As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                           .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Opcje"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(600, 220)
        DGV_Parametry.Columns.Add("Opis", "Parametr")
        DGV_Parametry.Columns.Add("Wartosc", "Wartość")
        ' The description is the registry value name that saving writes under, so it is kept
        ' read-only.
        DGV_Parametry.Columns("Opis").ReadOnly = True
        Controls.Add(DGV_Parametry)
        Controls.Add(Button_Zapisz)
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' Commits a cell still being edited; without it the last typed value would not reach the
        ' loop below.
        DGV_Parametry.EndEdit()
        For Each wiersz As DataGridViewRow In DGV_Parametry.Rows
            ' Each row writes its value under its description; & "" turns an empty cell's Nothing
            ' into an empty string.
            Rejestr_Zapisz(wiersz.Cells("Opis").Value, wiersz.Cells("Wartosc").Value & "", False)
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class

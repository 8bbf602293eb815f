' The base form of the programs: top and bottom status strips and the options editor.
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top}
    Public SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public _Form_Opcje As New Form_Opcje
    Private WithEvents TSB_Opcje As New ToolStripDropDownButton With {.Text = "Opcje", .ShowDropDownArrow = False}

    Public Sub New()
        SS_Gorny.Items.Add(TSB_Opcje)
        SS_Dolny.Items.Add(TSL_Status)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    ' Loads the registered parameters, with their current values, into the options editor.
    Public Sub oo()
        _Form_Opcje.DGV_Parametry.Rows.Clear()
        For Each parametr In MyApp_Par_Dodatkowe.Parametry
            _Form_Opcje.DGV_Parametry.Rows.Add(parametr.Key, Rejestr_Odczytaj(parametr.Key, False))
        Next
    End Sub

    Private Sub TSB_Opcje_Click(sender As Object, e As EventArgs) Handles TSB_Opcje.Click
        oo()
        _Form_Opcje.ShowDialog(Me)
    End Sub
End Class

Public Module Module_Form_Status

    ' The status window of a run: a line each, coloured by its leading mark.
    Public Class Form_Status
        Inherits Form

        Public ReadOnly RTB_Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

        Public Sub New()
            Text = "Status"
            ClientSize = New Size(640, 300)
            Controls.Add(RTB_Opis)
        End Sub
    End Class

    Public Form_Status_Formatka As Form_Status

    ' #C red, #P orange, #S grey; the mark itself is not shown.
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, _Pogrubienie As Boolean, _Czas As String, _Wyczysc As Boolean, _Zapisz_Log As Boolean)
        If Form_Status_Formatka Is Nothing OrElse Form_Status_Formatka.IsDisposed Then Form_Status_Formatka = New Form_Status
        Dim kolor As Color = Color.Black
        Select Case Left(_Opis, 2)
            Case "#C" : kolor = Color.Red
            Case "#P" : kolor = Color.DarkOrange
            Case "#S" : kolor = Color.Gray
        End Select
        If kolor <> Color.Black Then _Opis = _Opis.Substring(2)
        With Form_Status_Formatka.RTB_Opis
            .SelectionStart = .TextLength
            .SelectionColor = kolor
            .AppendText(_Opis & vbNewLine)
        End With
        If Not Form_Status_Formatka.Visible Then Form_Status_Formatka.Show()
    End Sub

End Module

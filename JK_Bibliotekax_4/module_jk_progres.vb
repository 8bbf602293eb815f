''' <summary>
''' Shows a marquee bar in a tool window with no control box, centred by hand over a form: at Left
''' 100 and 500 wide, with the window 270 wide, Left is 100 + (500 - 270) \ 2 = 215. Refresh makes
''' it paint at once; Hide keeps it for reuse.
''' </summary>
Public Module module_jk_progres

    ' A small window that says the work goes on.
    Public Class JK_Progress
        Inherits Form

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            Text = "Proszę czekać..."
            ClientSize = New Size(260, 30)
            Controls.Add(New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee})
        End Sub
    End Class

    Public Sub JK_Progres_Pokaz_Center_Form(_Form As Form, _Progres As JK_Progress)
        _Progres.Location = New Point(_Form.Left + (_Form.Width - _Progres.Width) \ 2, _Form.Top + (_Form.Height - _Progres.Height) \ 2)
        _Progres.Show()
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        _Progres.Hide()
    End Sub

End Module

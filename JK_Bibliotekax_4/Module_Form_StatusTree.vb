''' <summary>
''' Shows status entries as nodes of a tree in one shared window, created again when it is missing
''' or has been closed. Each call adds its text as a new node at the root level of the tree,
''' painting it light coral on the Czerwone background, and shows the window if it is hidden. The
''' tree keeps every node added until the window is closed, after which the next call starts an
''' empty one.
''' </summary>
Public Module Module_Form_StatusTree

    Public Enum _TN_Status
        Błąd
    End Enum

    Public Enum _TN_Poziom
        Zakończono
        Opis
    End Enum

    Public Enum _TN_Image
        Stop_1
    End Enum

    Public Enum _Tlo
        Czerwone
    End Enum

    ' The status tree of a run: a node each, on the given background.
    Public Class Form_StatusTree
        Inherits Form

        Public ReadOnly TV_Status As New TreeView With {.Dock = DockStyle.Fill}

        Public Sub New()
            Text = "Status"
            ClientSize = New Size(640, 300)
            Controls.Add(TV_Status)
        End Sub
    End Class

    Public Form_StatusTree_Formatka As Form_StatusTree

    Public Sub Form_StatusTree_Opis_AddNew(_Status As _TN_Status, _Opis As String, _Poziom As _TN_Poziom, _Rodzic As Integer, _Obraz As _TN_Image,
                                           _Rozwin As Boolean, _Tlo_Wezla As _Tlo, _Poziom_Opisu As _TN_Poziom)
        If Form_StatusTree_Formatka Is Nothing OrElse Form_StatusTree_Formatka.IsDisposed Then Form_StatusTree_Formatka = New Form_StatusTree
        Dim wezel As TreeNode = Form_StatusTree_Formatka.TV_Status.Nodes.Add(_Opis)
        If _Tlo_Wezla = _Tlo.Czerwone Then wezel.BackColor = Color.LightCoral
        If Not Form_StatusTree_Formatka.Visible Then Form_StatusTree_Formatka.Show()
    End Sub

End Module

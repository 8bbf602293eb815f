''' <summary>
''' Holds the VAT documents that JKDGV_Class.Odswiez_DGV lists: Dokumenty_VAT_Class wraps an array
''' of Dokument_VAT_Class, and each document carries its lines and counterparty. Both AddNew methods
''' grow their array by one with ReDim Preserve and fill the new last slot, so items keep the order
''' they were added in. Razem_Marza is not stored but summed over the lines on each read, giving 0
''' when there are none. Nazwa_rozbij_na_123 cuts the trimmed name into 50-character parts: 120
''' characters give 50, 50 and 20, and anything past 150 stays in Nazwa3.
''' </summary>
Public Module JK_Struktury

    Public Class Dokumenty_VAT_Class
        Public Dokumenty_VAT As Dokument_VAT_Class() = {}

        Public Sub AddNew(_Dokument As Dokument_VAT_Class)
            If Dokumenty_VAT Is Nothing Then Dokumenty_VAT = {}
            ReDim Preserve Dokumenty_VAT(Dokumenty_VAT.Length)
            Dokumenty_VAT(Dokumenty_VAT.Length - 1) = _Dokument
        End Sub
    End Class

    Public Class Dokument_VAT_Class
        Public Enum _TypRejestru
            _Brak = 0
        End Enum

        Public NrDokumentu As String = ""
        Public TypRejestru As _TypRejestru = _TypRejestru._Brak
        Public Rejestr As String = ""
        Public DataWystawienia As Date
        Public DataOperacji As Date
        Public RodzajTransakcji As Integer
        Public Podmiot As New Podmiot_Class
        Public Pozycje As Pozycja() = {}

        Public Sub Pozycje_AddNew(_Pozycja As Pozycja)
            ReDim Preserve Pozycje(Pozycje.Length)
            Pozycje(Pozycje.Length - 1) = _Pozycja
        End Sub

        Public ReadOnly Property Razem_Marza As Decimal
            Get
                Return Pozycje.Sum(Function(p) p.Marza_Kwota)
            End Get
        End Property

        Public Class Pozycja
            Public Marza_Kwota As Decimal
            Public Netto As Decimal
        End Class

        Public Class Podmiot_Class
            Public Nazwa1 As String = ""
            Public Nazwa2 As String = ""
            Public Nazwa3 As String = ""

            ' Splits the name into the three 50-character name fields.
            Public Sub Nazwa_rozbij_na_123(_Nazwa As String)
                Dim nazwa As String = (_Nazwa & "").Trim
                Nazwa1 = Left(nazwa, 50)
                Nazwa2 = Mid(nazwa, 51, 50)
                Nazwa3 = Mid(nazwa, 101)
            End Sub
        End Class
    End Class

End Module

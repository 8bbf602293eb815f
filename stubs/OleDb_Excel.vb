' Stand-in for the Windows-only ACE OLE DB provider (Microsoft.ACE.OLEDB.12.0) for Excel.
' Mono's System.Data.OleDb throws NotImplementedException, so off Windows this file is compiled
' into the exe and its types win over the ones in System.Data.dll. It reads the workbook with
' ExcelDataReader and understands only what the program asks for:
'   connection string  ...;Data Source=<file>;...   (HDR=Yes is assumed)
'   command text       SELECT [TOP n] * FROM [Sheet$]
' Like ACE, a column whose values all have one type gets that type; a mixed column is text.

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly FilePath As String

        Public Sub New(connectionString As String)
            Dim m As Global.System.Text.RegularExpressions.Match = Global.System.Text.RegularExpressions.Regex.Match(connectionString, "Data Source\s*=\s*([^;]*)",
                        Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then FilePath = m.Groups(1).Value.Trim().Trim(""""c, "'"c)
        End Sub

        Private _plik As Global.System.IO.FileStream

        ' Checks that the workbook exists and is a readable Excel file, then, like ACE, holds it
        ' (others may only read it) until Close.
        Public Sub Open()
            Try
                Using s As New Global.System.IO.FileStream(FilePath, Global.System.IO.FileMode.Open, Global.System.IO.FileAccess.Read, Global.System.IO.FileShare.ReadWrite)
                    Using r As Global.ExcelDataReader.IExcelDataReader = Global.ExcelDataReader.ExcelReaderFactory.CreateReader(s)
                    End Using
                End Using
                _plik = New Global.System.IO.FileStream(FilePath, Global.System.IO.FileMode.Open, Global.System.IO.FileAccess.Read, Global.System.IO.FileShare.Read)
            Catch ex As Global.System.Exception
                Throw New Global.System.IO.IOException("Nie można otworzyć pliku '" & FilePath & "': " & ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            If _plik IsNot Nothing Then _plik.Dispose()
        End Sub
        Public Sub Dispose()
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly CommandText As String
        Friend ReadOnly Connection As OleDbConnection
        Public Sub New(commandText As String, connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _cmd As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            _cmd = selectCommand
        End Sub

        Private Shared Function IsEmpty(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is Global.System.DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "")
        End Function

        ' Fills table with the rows of the sheet named in the command; returns the number of rows added.
        Public Function Fill(table As Global.System.Data.DataTable) As Integer
            Dim m As Global.System.Text.RegularExpressions.Match = Global.System.Text.RegularExpressions.Regex.Match(_cmd.CommandText,
                        "^\s*SELECT\s+(?:TOP\s+(\d+)\s+)?\*\s+FROM\s+\[([^\]]+)\]\s*;?\s*$",
                        Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New Global.System.NotSupportedException("Nieobsługiwane zapytanie: " & _cmd.CommandText)
            Dim top As Integer = If(m.Groups(1).Success, CInt(m.Groups(1).Value), Integer.MaxValue)
            Dim sheet As String = m.Groups(2).Value
            If sheet.EndsWith("$") Then sheet = sheet.Substring(0, sheet.Length - 1)

            Dim header As Object() = Nothing
            Dim rows As New Global.System.Collections.Generic.List(Of Object())
            Dim found As Boolean = False
            Using s As New Global.System.IO.FileStream(_cmd.Connection.FilePath, Global.System.IO.FileMode.Open, Global.System.IO.FileAccess.Read, Global.System.IO.FileShare.ReadWrite)
                Using r As Global.ExcelDataReader.IExcelDataReader = Global.ExcelDataReader.ExcelReaderFactory.CreateReader(s)
                    Do
                        If String.Equals(r.Name, sheet, Global.System.StringComparison.OrdinalIgnoreCase) Then
                            found = True
                            While r.Read()
                                Dim vals(r.FieldCount - 1) As Object
                                For i As Integer = 0 To r.FieldCount - 1
                                    vals(i) = r.GetValue(i)
                                Next
                                If vals.All(AddressOf IsEmpty) Then Continue While
                                If header Is Nothing Then header = vals Else rows.Add(vals)
                            End While
                            Exit Do
                        End If
                    Loop While r.NextResult()
                End Using
            End Using
            If Not found Then Throw New Global.System.Exception("Nie znaleziono arkusza '" & sheet & "' w pliku.")
            If header Is Nothing Then Return 0

            ' Column names come from the first row (ACE turns '.' into '#'); types from the data rows.
            Dim names(header.Length - 1) As String
            For i As Integer = 0 To header.Length - 1
                Dim c As Integer = i
                Dim name As String = If(IsEmpty(header(i)), "F" & (i + 1), Global.System.Convert.ToString(header(i)).Replace(".", "#"))
                If names.Take(i).Contains(name, Global.System.StringComparer.OrdinalIgnoreCase) Then name &= (i + 1).ToString()
                names(i) = name
                Dim types As Global.System.Collections.Generic.List(Of Global.System.Type) = rows.Where(Function(v) c < v.Length AndAlso Not IsEmpty(v(c))).Select(Function(v) v(c).GetType()).Distinct().ToList()
                Dim t As Global.System.Type = If(types.Count = 1, types(0), GetType(String))
                If Not table.Columns.Contains(name) Then table.Columns.Add(name, t)
            Next

            Dim added As Integer = 0
            For Each vals As Object() In rows.Take(top)
                Dim row As Global.System.Data.DataRow = table.NewRow()
                For i As Integer = 0 To names.Length - 1
                    Dim v As Object = If(i < vals.Length, vals(i), Nothing)
                    If IsEmpty(v) Then
                        row(names(i)) = Global.System.DBNull.Value
                    ElseIf table.Columns(names(i)).DataType Is GetType(String) Then
                        row(names(i)) = Global.System.Convert.ToString(v)
                    Else
                        row(names(i)) = v
                    End If
                Next
                table.Rows.Add(row)
                added += 1
            Next
            Return added
        End Function

        Public Sub Dispose()
        End Sub
    End Class
End Namespace

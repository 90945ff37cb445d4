' Zastępstwo (stand-in) sterownika Microsoft ACE OLEDB (Excel, tylko Windows): elementy System.Data.OleDb,
' których używa Form1. Kompilowane do programu tylko poza Windows. Czyta arkusz wskazany w zapytaniu
' (SELECT * FROM [arkusz$]) z pliku z "Data Source=" przez ExcelDataReader (xls i xlsx); pierwszy wiersz
' to nagłówek, jak HDR=YES.
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable
        Friend ReadOnly Plik As String

        Public Sub New(_Parametry As String)
            Plik = Regex.Match(_Parametry, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        Public Sub Open()
            If Not IO.File.Exists(Plik) Then Throw New IO.FileNotFoundException("Brak pliku: " & Plik)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Friend ReadOnly Arkusz As String
        Friend ReadOnly Polaczenie As OleDbConnection

        Public Sub New(_Zapytanie As String, _Polaczenie As OleDbConnection)
            ' Keeps only the sheet name: column lists and WHERE clauses, which a real OleDbCommand
            ' executes, are ignored.
            Arkusz = Regex.Match(_Zapytanie, "FROM\s+\[([^\]]*?)\$?\]", RegexOptions.IgnoreCase).Groups(1).Value
            Polaczenie = _Polaczenie
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Private ReadOnly Polecenie As OleDbCommand

        Public Sub New(_Polecenie As OleDbCommand)
            Polecenie = _Polecenie
        End Sub

        ''' <summary>Wiersze arkusza (bez nagłówka) do _Tabela; kolumny nazwane z nagłówka.</summary>
        Public Function Fill(_Tabela As DataTable) As Integer
            Using strumien As IO.Stream = IO.File.OpenRead(Polecenie.Polaczenie.Plik), czytnik As IExcelDataReader = ExcelReaderFactory.CreateReader(strumien)
                Do
                    If String.Equals(czytnik.Name, Polecenie.Arkusz, StringComparison.OrdinalIgnoreCase) Then
                        Dim naglowek As Boolean = True
                        While czytnik.Read()
                            If naglowek Then
                                For i As Integer = 0 To czytnik.FieldCount - 1
                                    _Tabela.Columns.Add(If(czytnik.GetValue(i), "F" & (i + 1)).ToString(), GetType(Object))
                                Next
                                naglowek = False
                            Else
                                _Tabela.Rows.Add(Enumerable.Range(0, czytnik.FieldCount).Select(AddressOf czytnik.GetValue).ToArray())
                            End If
                        End While
                        ' Returns every row in the table, including any that were there before,
                        ' whereas DbDataAdapter.Fill returns only the rows it added.
                        Return _Tabela.Rows.Count
                    End If
                Loop While czytnik.NextResult()
            End Using
            Throw New ArgumentException("Brak arkusza: " & Polecenie.Arkusz)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

' Zastępstwo (stand-in) SQL Server: tylko te elementy System.Data.SqlClient, których używa biblioteka
' JK_Bibliotekax_4. Kompilowane do biblioteki tylko poza Windows (typ z własnego źródła wygrywa z System.Data).
' Polecenia idą do PostgreSQL przez Npgsql; przepisywane jest tylko to z T-SQL, czego PostgreSQL nie czyta
' (TOP (n), CONVERT(DATETIME, x, 102), exec procedura argumenty, OUTPUT INSERTED.kolumna). Reszta (isnull,
' getdate, tekst + tekst, typ datetime, procedura CDN.PracModyfikujNieobecnosc) jest w stubs/optima_pg.sql.
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Implements IDisposable
        Friend ReadOnly Pg As NpgsqlConnection

        ''' <summary>Parametry w postaci SQL Servera (Server, Database, User Id, Password) zamieniane na Npgsql.</summary>
        Public Sub New(_Parametry As String)
            Dim zrodlowe As New Common.DbConnectionStringBuilder With {.ConnectionString = _Parametry}
            Dim docelowe As New NpgsqlConnectionStringBuilder
            For Each klucz As String In zrodlowe.Keys
                Dim wartosc As String = CStr(zrodlowe(klucz))
                Select Case klucz.ToLower.Replace(" ", "")
                    Case "server", "datasource", "address" : docelowe.Host = wartosc.Split("\"c)(0).Split(","c)(0)
                        If wartosc.Contains(",") Then docelowe.Port = CInt(wartosc.Split(","c)(1))
                    Case "database", "initialcatalog" : docelowe.Database = wartosc
                    Case "userid", "uid", "user" : docelowe.Username = wartosc
                    Case "password", "pwd" : docelowe.Password = wartosc
                End Select
            Next
            Pg = New NpgsqlConnection(docelowe.ConnectionString)
        End Sub

        ''' <summary>Otwiera połączenie; daty w tekście czyta jak ustawienia regionalne programu (jak język logowania SQL Servera).</summary>
        Public Sub Open()
            Pg.Open()
            Dim dmy As Boolean = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.StartsWith("d")
            Using c As New NpgsqlCommand("SET DateStyle = 'ISO, " & If(dmy, "DMY", "MDY") & "'", Pg)
                c.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Pg.Dispose()
        End Sub
    End Class

    Public Class SqlCommand
        Friend ReadOnly Pg As NpgsqlCommand

        Public Sub New(_Sql As String, _Polaczenie As SqlConnection)
            Pg = New NpgsqlCommand(Przepisz(_Sql), _Polaczenie.Pg)
        End Sub

        Public Function ExecuteScalar() As Object
            Return Pg.ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Pg.ExecuteNonQuery()
        End Function

        ''' <summary>Przepisuje z T-SQL to, czego PostgreSQL nie czyta.</summary>
        Friend Shared Function Przepisz(_Sql As String) As String
            Const Opcje As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            Dim s As String = _Sql.Trim
            Dim m As Match = Regex.Match(s, "^select\s+top\s*\(\s*(\d+)\s*\)(.*)$", Opcje)
            If m.Success Then s = "SELECT" & m.Groups(2).Value & " LIMIT " & m.Groups(1).Value
            m = Regex.Match(s, "^update\s+top\s*\(\s*(\d+)\s*\)\s+(\S+)\s+(set\s+.*?)\s+where\s+(.*)$", Opcje)
            If m.Success Then s = "UPDATE " & m.Groups(2).Value & " " & m.Groups(3).Value & " WHERE ctid IN (SELECT ctid FROM " & m.Groups(2).Value & " WHERE " & m.Groups(4).Value & " LIMIT " & m.Groups(1).Value & ")"
            m = Regex.Match(s, "^exec\s+(\S+)\s+(.*)$", Opcje)
            If m.Success Then s = "CALL " & m.Groups(1).Value & "(" & m.Groups(2).Value & ")"
            m = Regex.Match(s, "^(insert\s+into\s+.*?\))\s*output\s+inserted\.(\w+)\s+(values\s*\(.*\))$", Opcje)
            If m.Success Then s = m.Groups(1).Value & " " & m.Groups(3).Value & " RETURNING " & m.Groups(2).Value
            Return Regex.Replace(s, "convert\s*\(\s*datetime\s*,\s*('[^']*')\s*,\s*\d+\s*\)", "CAST($1 AS datetime)", RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class SqlDataAdapter
        Implements IDisposable
        Private ReadOnly Pg As NpgsqlDataAdapter

        Public Sub New(_Polecenie As SqlCommand)
            Pg = New NpgsqlDataAdapter(_Polecenie.Pg)
        End Sub

        Public Function Fill(_Tabela As DataTable) As Integer
            Return Pg.Fill(_Tabela)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Pg.Dispose()
        End Sub
    End Class
End Namespace

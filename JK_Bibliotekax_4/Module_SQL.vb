Imports System.Data.SqlClient

''' <summary>
''' Baza danych firmy (SQL Server): połączenie z parametru Par_Polaczenie i funkcje Tabela_*.
''' Błąd jest zgłaszany według _Bledy_Do_Statusu / _Bledy_Do_Logu (i oknem, gdy _Pokaz_Bledy),
''' a funkcja zwraca wartość pustą; wyjątek nie wychodzi do programu.
''' </summary>
Public Module Module_SQL
    Public JK_Polaczenie As SqlConnection

    ''' <summary>Otwiera połączenie z bazą firmy; _form.Tag = True, gdy się udało, inaczej False.</summary>
    Public Sub Ustal_Connection(_form As Object, _Bazy As String)
        If JK_Polaczenie IsNot Nothing Then JK_Polaczenie.Dispose()
        Try
            JK_Polaczenie = New SqlConnection(Rejestr_Odczytaj(Par_Polaczenie))
            JK_Polaczenie.Open()
            _form.Tag = True
        Catch ex As Exception
            JK_Polaczenie = Nothing
            Zglos_Blad("Nie można połączyć się z bazą danych firmy! " & ex.Message, True)
            _form.Tag = False
        End Try
    End Sub

    Private Function Polecenie(_Sql As String) As SqlCommand
        Return New SqlCommand(_Sql, JK_Polaczenie)
    End Function

    Private Sub Blad_SQL(_Sql As String, ex As Exception, _Pokaz_Bledy As Boolean)
        Zglos_Blad("Błąd SQL: " & ex.Message & vbNewLine & _Sql, _Pokaz_Bledy)
    End Sub

    ''' <summary>SELECT _Kolumny FROM _Tabela [WHERE _Warunek] [ORDER BY _Sortowanie]; pusta tabela po błędzie.</summary>
    Public Function Tabela_Select(_Kolumny As String, _Tabela As String, Optional _Warunek As String = "", Optional _Sortowanie As String = "", Optional _Pokaz_Bledy As Boolean = True) As DataTable
        Dim wynik As New DataTable
        Dim sql As String = "SELECT " & _Kolumny & " FROM " & _Tabela & If(_Warunek.Trim <> "", " WHERE " & _Warunek, "") & If(_Sortowanie.Trim <> "", " ORDER BY " & _Sortowanie, "")
        Try
            Using da As New SqlDataAdapter(Polecenie(sql))
                da.Fill(wynik)
            End Using
        Catch ex As Exception
            Blad_SQL(sql, ex, _Pokaz_Bledy)
            wynik = New DataTable
        End Try
        Return wynik
    End Function

    ''' <summary>Wstawia wiersz i zwraca wartość kolumny _Kolumna_ID nowego wiersza; 0 po błędzie.</summary>
    Public Function Tabela_Insert(_Tabela As String, _Kolumny As String, _Wartosci As String, _Kolumna_ID As String, Optional _Argument5 As String = "", Optional _Pokaz_Bledy As Boolean = True) As Integer
        Dim sql As String = "INSERT INTO " & _Tabela & " (" & _Kolumny & ") OUTPUT INSERTED." & _Kolumna_ID.Trim & " VALUES (" & _Wartosci & ")"
        Try
            Return CInt(Polecenie(sql).ExecuteScalar())
        Catch ex As Exception
            Blad_SQL(sql, ex, _Pokaz_Bledy)
            Return 0
        End Try
    End Function

    ''' <summary>Zapytanie (SELECT): pierwsza wartość wyniku; inne polecenie: liczba zmienionych wierszy. Nothing po błędzie.</summary>
    Public Function Tabela_WykonajPolecenie(_Polecenie As String, Optional _Pokaz_Bledy As Boolean = True, Optional _Argument3 As Integer = 0) As Object
        Try
            If _Polecenie.TrimStart.StartsWith("select", StringComparison.OrdinalIgnoreCase) Then Return Polecenie(_Polecenie).ExecuteScalar()
            Return Polecenie(_Polecenie).ExecuteNonQuery()
        Catch ex As Exception
            Blad_SQL(_Polecenie, ex, _Pokaz_Bledy)
            Return Nothing
        End Try
    End Function

    ''' <summary>Wykonuje polecenie; zwraca _Tekst_OK albo _Tekst_Blad.</summary>
    Public Function Tabela_WykonajPolecenie_Message(_Polecenie As String, _Pokaz_Bledy As Boolean, _Tekst_OK As String, _Tekst_Blad As String) As String
        Try
            Polecenie(_Polecenie).ExecuteNonQuery()
            Return _Tekst_OK
        Catch ex As Exception
            Blad_SQL(_Polecenie, ex, _Pokaz_Bledy)
            Return _Tekst_Blad
        End Try
    End Function
End Module

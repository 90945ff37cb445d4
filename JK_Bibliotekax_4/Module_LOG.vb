''' <summary>Dziennik: dopisuje datowane wiersze do pliku w folderze wskazanym parametrem.</summary>
Public Module Module_LOG
    ''' <summary>
    ''' Dopisuje wiersz do pliku _Plik (domyślnie LOG_rrrr-MM-dd.txt) w folderze z parametru _Parametr.
    ''' Błąd zapisu dziennika nie przerywa pracy programu.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(_Tekst As String, Optional _Plik As String = "", Optional _Parametr As String = Par_Sciezka_LOG)
        Try
            Dim folder As String = Rejestr_Odczytaj(_Parametr)
            Directory.CreateDirectory(folder)
            If _Plik = "" Then _Plik = "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt"
            File.AppendAllText(Path.Combine(folder, _Plik), Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & _Tekst & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub
End Module

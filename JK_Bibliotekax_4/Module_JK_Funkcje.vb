''' <summary>Funkcje pomocnicze, ustawienia zgłaszania błędów i sprawdzenie wersji demonstracyjnej.</summary>
Public Module Module_JK_Funkcje
    Public _Bledy_Do_Statusu As Boolean = False
    Public _Bledy_Do_Logu As Boolean = False
    ''' <summary>Wersja demonstracyjna: nowa instalacja nie ma licencji, więc jest nią zawsze.</summary>
    Public _Czy_Wersja_Demo As Boolean = True

    ''' <summary>Pusty punkt zaczepienia (miejsce na pułapkę debugera).</summary>
    Public Sub oo()
    End Sub

    ''' <summary>Tekst zakończony dokładnie jednym znakiem _Znak.</summary>
    Public Function JK_LastChar(_Tekst As String, _Znak As String) As String
        Return _Tekst.TrimEnd(_Znak.ToCharArray()) & _Znak
    End Function

    ''' <summary>True (z komunikatem), gdy to wersja demonstracyjna i operacja jest niedostępna.</summary>
    Public Function JK_Czy_Demo() As Boolean
        If _Czy_Wersja_Demo Then JK_Komunikat(_Tlo.Zadnia, _Ikona.Wykrzyknik, "Wersja demonstracyjna", "To jest wersja demonstracyjna - import danych jest niedostępny.")
        Return _Czy_Wersja_Demo
    End Function
End Module

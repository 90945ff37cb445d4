''' <summary>Okna komunikatów.</summary>
Public Module Module_Komunikat
    Public Enum _Tlo
        Zadnia
    End Enum

    Public Enum _Ikona
        Wykrzyknik
        Blad
    End Enum

    ''' <summary>Pokazuje komunikat z tytułem i ikoną.</summary>
    Public Sub JK_Komunikat(_Tlo_Okna As _Tlo, _Ikona_Okna As _Ikona, _Tytul As String, _Tekst As String)
        MessageBox.Show(_Tekst, _Tytul, MessageBoxButtons.OK, If(_Ikona_Okna = _Ikona.Blad, MessageBoxIcon.Error, MessageBoxIcon.Exclamation))
    End Sub

    ''' <summary>Błąd biblioteki: komunikat (gdy _Pokaz), okno statusu i dziennik (gdy _Bledy_Do_Statusu / _Bledy_Do_Logu).</summary>
    Friend Sub Zglos_Blad(_Tekst As String, _Pokaz As Boolean)
        If _Pokaz Then JK_Komunikat(_Tlo.Zadnia, _Ikona.Blad, "Błąd", _Tekst)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis("#C" & _Tekst)
        If _Bledy_Do_Logu Then LOG_Zapisz_do_LOGu(_Tekst)
    End Sub
End Module

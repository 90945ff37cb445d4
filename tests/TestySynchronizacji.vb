''' <summary>Synchronizacja z HRAppką (Button1) przez zastępstwa serwera HRAppki i API Optimy.</summary>
Public Class TestySynchronizacji

    Private Shared Function Synchronizuj(dane As String) As String()
        Dim linie As String() = Nothing
        Using serwer = Serwer_HRAppki(dane)
            Try
                Na_Watku_Okien(Sub()
                                   Application.OpenForms.OfType(Of JK_Form_Status).ToList().ForEach(Sub(o) o.Close())
                                   Using okno As New Form1
                                       okno.Show()
                                       Z_Oknami(Sub() okno.Button1.PerformClick())
                                   End Using
                                   linie = Application.OpenForms.OfType(Of JK_Form_Status).Single().Lista.Items.Cast(Of ListViewItem).Select(Function(w) w.SubItems(1).Text).ToArray()
                               End Sub)
            Finally
                serwer.Kill()
            End Try
        End Using
        Return linie
    End Function

    <Fact>
    Public Sub Pierwsze_uruchomienie_dodaje_pracownikow_i_umowy_a_drugie_je_pomija()
        Na_Watku_Okien(Sub() Nowe_Okno("Hasło HRAppki", "<PASSWORD>").Dispose())
        CDNPrac.Pracownicy.Dodani.Clear()
        Dim dane = Path.Combine(AppContext.BaseDirectory, "dane.json")

        Dim linie = Synchronizuj(dane)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 101) do Optimy.", linie)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 102) do Optimy.", linie)
        Assert.Contains("Pracownik (ID pracownika HRappka: 103) już w Optimie.", linie)
        Assert.Equal("Koniec importu.", linie.Last())
        Assert.Equal("101 102", Wartosc("SELECT string_agg(HRappka_Pracownicy_PracownikID::text, ' ' ORDER BY 1) FROM JK_HRappka_Pracownicy"))
        Assert.Equal("501 502 503 504", Wartosc("SELECT string_agg(HRappka_Umowy_UmowaID::text, ' ' ORDER BY 1) FROM JK_HRappka_Umowy"))
        Dim adam = CDNPrac.Pracownicy.Dodani(0).Historia.Single()
        Assert.Equal({"101", "Zieliński", "Adam", "Kraków", "Długa", "31-147"}, {adam.Akronim, adam.Nazwisko, adam.Imie1, adam.Adres.Miasto, adam.ZamAdres.Ulica, adam.KorAdres.KodPocztowy})
        Assert.Equal(New Date(1985, 3, 14), adam.DataUr)
        Assert.Null(JK_OPT_Login)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 101) do Optimy.", File.ReadAllText(Path.Combine(Folder, "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt")))

        linie = Synchronizuj(dane)
        Assert.Equal(4, linie.Count(Function(l) l.StartsWith("Pomijam umowę (cuc_id: 50")))
        Assert.Equal(2, CDNPrac.Pracownicy.Dodani.Count)
        Assert.Equal(4L, Wartosc("SELECT count(*) FROM JK_HRappka_Umowy"))

        ' Umowa zmieniona w HRAppce po imporcie jest dodawana ponownie, pozostałe dalej pomijane.
        Dim zmienione = Path.Combine(Folder, "zmieniona_umowa.json")
        File.WriteAllText(zmienione, File.ReadAllText(dane).Replace("2020-07-01 10:00:00", "2020-09-01 10:00:00"))
        linie = Synchronizuj(zmienione)
        Assert.Contains(linie, Function(l) l.StartsWith("Dodano umowę (cuc_id: 501 "))
        Assert.Equal(3, linie.Count(Function(l) l.StartsWith("Pomijam umowę (cuc_id: 50")))
    End Sub

    <Fact>
    Public Sub Bledne_haslo_konczy_sie_bledem_logowania()
        Na_Watku_Okien(Sub() Nowe_Okno("Hasło HRAppki", "inne").Dispose())
        Dim linie = Synchronizuj(Path.Combine(AppContext.BaseDirectory, "dane.json"))
        Assert.Contains(linie, Function(l) l.StartsWith("Błąd logowania! Last_Json: "))
        Assert.Equal("Koniec importu (są błędy!)", linie.Last())
        Assert.Equal(0L, Wartosc("SELECT count(*) FROM JK_HRappka_Umowy"))
    End Sub
End Class

''' <summary>Podgląd pliku (Importuj_Dane) i import do Optimy (Rozpocznij import) dla każdego rodzaju danych.</summary>
Public Class TestyImportu

    ''' <summary>
    ''' Imports time of work into the selected zone and checks that an import without a zone stops
    ''' with a message.
    ''' </summary>
    <Fact>
    Public Sub Czas_pracy_trafia_do_wybranej_strefy_a_bez_strefy_jest_komunikat()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               ' Two intervals for the same person and day, plus a person who is
                               ' not in the database.
                               Wczytaj(okno, "Jan Kowalski;2024-01-05;08:00;16:00" & vbLf & "Jan Kowalski;2024-01-05;17:00;19:00" & vbLf & "Jan Nieznany;2024-01-05;08:00;16:00")
                               Assert.Equal(3, okno.DataGridView1.Rows.Count)
                               ' Index 1 picks the second item of the bound zone list; the stored
                               ' hour rows below carry zone value 2.
                               okno.ComboBox_Strefa.SelectedIndex = 1
                               Assert.Equal({"Uwaga!", "Uwaga!"}, Importuj(okno))
                               ' Each row gets its own status. The unknown person is skipped, and
                               ' the reason is on the second line.
                               Assert.Equal({"zaimportowano", "zaimportowano", "pominięto!" & vbNewLine & "brak pracownika"}, Statusy(okno))
                               ' Both intervals of one day share a single day record, while the
                               ' hour rows are numbered 1 and 2 in file order.
                               Assert.Equal(1L, Wartosc("SELECT count(*) FROM cdn.PracPracaDni WHERE PPR_PraId = 1 AND PPR_Data = '2024-01-05'"))
                               Assert.Equal("1 08:00 16:00 2; 2 17:00 19:00 2", Wartosc("SELECT string_agg(PGR_Lp || ' ' || to_char(PGR_OdGodziny, 'HH24:MI') || ' ' || to_char(PGR_DoGodziny, 'HH24:MI') || ' ' || PGR_Strefa, '; ' ORDER BY PGR_Lp) FROM cdn.PracPracaDniGodz"))

                               ' Lista powiązana z danymi zostaje pusta dopiero po drugim ustawieniu -1.
                               okno.ComboBox_Strefa.SelectedIndex = -1
                               ' Only after this second -1 does the list have no selection, which
                               ' is the case tested next.
                               okno.ComboBox_Strefa.SelectedIndex = -1
                               Importuj(okno)
                               ' Without a zone the import stops before writing: the label shows
                               ' the reason and the hour-row count stays at 2 from the first
                               ' import.
                               Assert.Equal("nie wybrano strefy!", okno.Label_Ostatnio.Text)
                               Assert.Equal(2L, Wartosc("SELECT count(*) FROM cdn.PracPracaDniGodz"))
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Maps absence codes from the file and finds people by acronym; turning the own-codes
    ''' parameter off changes which codes are recognised.
    ''' </summary>
    <Fact>
    Public Sub Nieobecnosci_wg_kodu_z_pliku_i_akronimu_pracownika()
        Na_Watku_Okien(Sub()
                           ' The extra arguments come in name-and-value pairs of parameters set
                           ' before the window opens; here the own absence codes are turned on.
                           Using okno = Nowe_Okno("Własne kody nieobecności", "Tak")
                               okno.RadioButton_Nieobecnosci.Checked = True
                               ' People are matched by acronym instead of by full name.
                               okno.RB_Akronim.Checked = True
                               ' The columns are acronym, first day, last day and absence code; XX
                               ' is not a known code and NIEZNANY is not a known person.
                               Wczytaj(okno, "KOWALSKI;2024-02-01;2024-02-05;UW" & vbLf & "NOWAK;2024-02-10;2024-02-10;XX" & vbLf & "NIEZNANY;2024-02-01;2024-02-02;ZL")
                               ' The preview already resolves each code to an absence name. An
                               ' unknown code gets an error text in that column and does not stop
                               ' the load.
                               Assert.Equal({"Urlop wypoczynkowy", "błąd odszukania nieobecności", "Zwolnienie lekarskie"}, okno.dt.Rows.Cast(Of DataRow).Select(Function(w) w("nieobecność").ToString()))
                               Importuj(okno)
                               ' The bad code and the unknown person are reported with different
                               ' reasons; only the first row is written.
                               Assert.Equal({"zaimportowano", "pominięto!" & vbNewLine & "brak nieobecności", "pominięto!" & vbNewLine & "brak pracownika"}, Statusy(okno))
                               ' Only one absence record exists afterwards, for employee 1, with
                               ' the type and dates from the file.
                               Assert.Equal("1 Urlop wypoczynkowy 2024-02-01 2024-02-05", Wartosc("SELECT PNB_PraId || ' ' || TNB_Nazwa || ' ' || to_char(PNB_OkresOd, 'YYYY-MM-DD') || ' ' || to_char(PNB_OkresDo, 'YYYY-MM-DD') FROM cdn.PracNieobec JOIN cdn.TypNieobec ON TNB_TnbId = PNB_TnbId"))

                               ' With own codes turned off, a different mapping applies: UBZ
                               ' resolves to unpaid leave and UB is no longer found.
                               Rejestr_Zapisz("Własne kody nieobecności", "Nie")
                               Wczytaj(okno, "NOWAK;2024-03-01;2024-03-02;UBZ" & vbLf & "NOWAK;2024-03-01;2024-03-02;UB")
                               Assert.Equal({"Urlop bezpłatny", "błąd odszukania nieobecności"}, okno.dt.Rows.Cast(Of DataRow).Select(Function(w) w("nieobecność").ToString()))
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Imports a pay rate into the newest employment record of a person and leaves older records
    ''' unchanged.
    ''' </summary>
    <Fact>
    Public Sub Stawka_trafia_do_najnowszego_etatu_pracownika()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               okno.RadioButton_Stawki.Checked = True
                               ' Name, acronym and rate. "6 100,50" uses a space as the thousands
                               ' separator and a comma as the decimal mark, and is stored as
                               ' 6100.50.
                               Wczytaj(okno, "Nowak Anna;NOWAK;6 100,50" & vbLf & "Brak Ktoś;BRAK;100")
                               Importuj(okno)
                               Assert.Equal({"zaimportowano", "pominięto!" & vbNewLine & "brak pracownika"}, Statusy(okno))
                               ' Ordered by PRE_PreId, the older record keeps 5100.00 and the
                               ' newest one receives the imported rate.
                               Assert.Equal("5100.00 6100.50", Wartosc("SELECT string_agg(PRE_ETAStawka::text, ' ' ORDER BY PRE_PreId) FROM cdn.PracEtaty WHERE PRE_Kod = 'NOWAK'"))
                               ' Runs after all checks, so it does not affect what this test
                               ' asserts. It sets record 3 back to a fixed rate through the same
                               ' query helper.
                               Wartosc("UPDATE cdn.PracEtaty SET PRE_ETAStawka = 5300 WHERE PRE_PreId = 3")
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Imports bonuses from a CSV file as new entries tied to a payroll list, then checks that
    ''' importing the same file again adds nothing.
    ''' </summary>
    <Fact>
    Public Sub Premie_z_CSV_jako_nowe_z_lista_plac_a_powtorzone_sa_pomijane()
        Na_Watku_Okien(Sub()
                           ' CSV format, no update mode, two bonus components, and the file
                           ' carries a payroll list symbol.
                           Using okno = Nowe_Okno("Format pliku premii <CSV/XLS>", "CSV", "Importuj premie jako aktualizację <Tak/Nie>", "Nie", "Ilość dodatków (1-8)", "2", "Czy plik premii zawiera symbol listy płac <Tak/Nie>", "Tak")
                               okno.RadioButton_Dodatki.Checked = True
                               ' The columns are person, bonus 1, bonus 2, period as MM.yyyy, and
                               ' list symbol; the third row has an empty first bonus.
                               Dim plik = "Jan Kowalski;150.5;200;01.2024;LP" & vbLf & "Jan Nieznany;1;2;01.2024;LP" & vbLf & "Anna Nowak;;7;01.2024;LP"
                               Wczytaj(okno, plik)
                               ' The preview adds an Lp column and names each bonus column "dodN"
                               ' plus the configured bonus name; the number of bonus columns
                               ' follows the count parameter, here 2.
                               Assert.Equal({"Lp", "pracownik", "dod1 Nagroda sprint 1", "dod2 Nagroda sprint 2", "okres", "lista"}, okno.dt.Columns.Cast(Of DataColumn).Select(Function(k) k.ColumnName))
                               Importuj(okno)
                               ' The row with the empty value reports failure, yet the next check
                               ' shows its second bonus is stored.
                               Assert.Equal({"zaimportowano", "pominięto!" & vbNewLine & "brak pracownika", "niepowodzenie"}, Statusy(okno))
                               ' Pusta wartość premii nie zostawia dodatku bez historii.
                               Assert.Equal("Nagroda sprint 2 7.00", Wartosc("SELECT string_agg(DOD_Nazwa || ' ' || coalesce(DOH_Wartosc1::text, '-'), '; ') FROM cdn.Dodatki LEFT JOIN cdn.DodatkiHist ON DOH_DodId = DOD_DodId WHERE DOD_PraId = 2"))
                               ' Period 01.2024 becomes the validity range 2024-01-01 to
                               ' 2024-01-31, and the list symbol is found through DokDefinicje.
                               Assert.Equal("Nagroda sprint 1 150.50 2024-01-01 2024-01-31 LP; Nagroda sprint 2 200.00 2024-01-01 2024-01-31 LP",
                                            Wartosc("SELECT string_agg(DOD_Nazwa || ' ' || DOH_Wartosc1 || ' ' || to_char(DOH_WaznyOd, 'YYYY-MM-DD') || ' ' || to_char(DOH_WaznyDo, 'YYYY-MM-DD') || ' ' || DDf_Symbol, '; ' ORDER BY DOD_Nazwa) FROM cdn.Dodatki JOIN cdn.DodatkiHist ON DOH_DodId = DOD_DodId JOIN cdn.DokDefinicje ON DDf_DDfID = DOH_ListaPlacSymbol WHERE DOD_PraId = 1"))

                               ' The same file again: the first row must detect both bonuses
                               ' already present for that period.
                               Wczytaj(okno, plik)
                               Importuj(okno)
                               ' Both messages are joined into the first row's status. Trim drops
                               ' whitespace around the joined text, and the spelling must match
                               ' exactly.
                               Assert.Equal("isnieje premia : Nagroda sprint 1" & vbNewLine & "w tym okresie" & vbNewLine & "isnieje premia : Nagroda sprint 2" & vbNewLine & "w tym okresie", Statusy(okno)(0).Trim())
                               ' The count stays 3: two entries for employee 1 and one for
                               ' employee 2 from the first import.
                               Assert.Equal(3L, Wartosc("SELECT count(*) FROM cdn.DodatkiHist"))
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' In update mode, a new month closes the previous entry's range and adds a new entry to the
    ''' same bonus.
    ''' </summary>
    <Fact>
    Public Sub Premia_jako_aktualizacja_zamyka_poprzedni_okres_i_dodaje_nowy()
        Na_Watku_Okien(Sub()
                           ' Update mode, one bonus component, list symbol in the file.
                           Using okno = Nowe_Okno("Format pliku premii <CSV/XLS>", "CSV", "Importuj premie jako aktualizację <Tak/Nie>", "Tak", "Ilość dodatków (1-8)", "1", "Czy plik premii zawiera symbol listy płac <Tak/Nie>", "Tak")
                               okno.RadioButton_Dodatki.Checked = True
                               Wczytaj(okno, "Jan Kowalski;100;01.2024;LP")
                               Importuj(okno)
                               Wczytaj(okno, "Jan Kowalski;120;02.2024;LP")
                               Importuj(okno)
                               ' The second month imports without a duplicate report because
                               ' update mode extends the existing bonus.
                               Assert.Equal({"zaimportowano"}, Statusy(okno))
                               ' Pusta wartość nie zamyka obowiązującego okresu.
                               Wczytaj(okno, "Jan Kowalski;;03.2024;LP")
                               Importuj(okno)
                               ' An empty value fails the row and does not touch the open period.
                               Assert.Equal({"niepowodzenie"}, Statusy(okno))
                               ' All three imports share one bonus record; only history rows are
                               ' added.
                               Assert.Equal(1L, Wartosc("SELECT count(*) FROM cdn.Dodatki"))
                               ' The first entry starts at 1900-01-01 and ends on the last day of
                               ' January. The second starts on February 1 and stays open until
                               ' 2999-12-31. In this mode the range is kept in
                               ' DOH_OkresOd/DOH_OkresDo.
                               Assert.Equal("100.00 1900-01-01 2024-01-31 LP; 120.00 2024-02-01 2999-12-31 LP",
                                            Wartosc("SELECT string_agg(DOH_Wartosc1 || ' ' || to_char(DOH_OkresOd, 'YYYY-MM-DD') || ' ' || to_char(DOH_OkresDo, 'YYYY-MM-DD') || ' ' || coalesce(DDf_Symbol, '-'), '; ' ORDER BY DOH_DohId) FROM cdn.DodatkiHist LEFT JOIN cdn.DokDefinicje ON DDf_DDfID = DOH_ListaPlacSymbol"))
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Reads bonuses from an XLSX sheet in update mode without a list symbol and imports them.
    ''' </summary>
    <Fact>
    Public Sub Premie_z_arkusza_XLSX()
        Na_Watku_Okien(Sub()
                           ' XLS format, update mode, two components, no list symbol column.
                           Using okno = Nowe_Okno("Format pliku premii <CSV/XLS>", "XLS", "Importuj premie jako aktualizację <Tak/Nie>", "Tak", "Ilość dodatków (1-8)", "2", "Czy plik premii zawiera symbol listy płac <Tak/Nie>", "Nie")
                               okno.RadioButton_Dodatki.Checked = True
                               ' This overload takes a file path and its extension instead of
                               ' inline text.
                               Wczytaj(okno, Path.Combine(AppContext.BaseDirectory, "premie.xlsx"), ".xlsx")
                               ' Cells from the first sheet row reach the preview as text, with a
                               ' dot as the decimal mark.
                               Assert.Equal({"Jan Kowalski", "150.5", "200", "01.2024"}, {"pracownik", "dod1 Nagroda sprint 1", "dod2 Nagroda sprint 2", "okres"}.Select(Function(k) okno.dt.Rows(0)(k).ToString()))
                               Importuj(okno)
                               Assert.Equal({"zaimportowano", "pominięto!" & vbNewLine & "brak pracownika", "niepowodzenie"}, Statusy(okno))
                               ' Three history values exist across the three bonus records checked
                               ' next; 150.50 and 200.00 come from the first row.
                               Assert.Equal("30.00 150.50 200.00", Wartosc("SELECT string_agg(DOH_Wartosc1::text, ' ' ORDER BY DOH_Wartosc1) FROM cdn.DodatkiHist"))
                               Assert.Equal(3L, Wartosc("SELECT count(*) FROM cdn.Dodatki"))
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' A broken row and a row with too few fields each stop the load with a different message in
    ''' the label.
    ''' </summary>
    <Fact>
    Public Sub Bledny_wiersz_i_za_krotki_wiersz_sa_zglaszane()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               ' An opening double quote that is never closed, followed by a
                               ' one-field row and a trailing newline, gives the "poprawnie"
                               ' message.
                               Wczytaj(okno, "Jan Kowalski;""2024-01-05;08:00;16:00" & vbLf & "x" & vbLf)
                               Assert.Equal("nie udało się poprawnie zaimportować danych!", okno.Label_Ostatnio.Text)
                               ' Three fields instead of four give the shorter message.
                               Wczytaj(okno, "Jan Kowalski;2024-01-05;08:00")
                               Assert.Equal("nie udało się zaimportować danych!", okno.Label_Ostatnio.Text)
                           End Using
                       End Sub)
    End Sub
End Class

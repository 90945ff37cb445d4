''' <summary>Biblioteka JK_Bibliotekax_4: okno statusu i dziennik, sprawdzenie wersji demonstracyjnej, funkcje SQL na zastępstwie bazy.</summary>
Public Class TestyBiblioteki

    ''' <summary>
    ''' Adds six descriptions to the status window, checks the text and colour of each row and the
    ''' error and warning counters, then writes one line to the daily log.
    ''' </summary>
    <Fact>
    Public Sub Status_liczy_bledy_i_ostrzezenia_a_dziennik_zapisuje_wiersz()
        Na_Watku_Okien(Sub()
                           Ustaw_Parametry()
                           ' Any status window left by another test is closed first. Otherwise the
                           ' Single call below could find two windows, and the counters would not
                           ' start from zero.
                           Application.OpenForms.OfType(Of JK_Form_Status).ToList().ForEach(Sub(o) o.Close())
                           ' Per the assertions below, the letter after '#' is stripped from the
                           ' shown text and sets the row colour. C gives red and counts as an
                           ' error, P gives dark orange and counts as a warning, Z gives green, S
                           ' gives gray, and text without a prefix stays black. The bare "#C"
                           ' gives an empty red row.
                           For Each opis In {"#CBłąd", "#PUwaga", "#ZGotowe", "#SPominięto", "zwykły", "#C"}
                               Form_Status_Dodaj_Opis(opis)
                           Next
                           Dim okno = Application.OpenForms.OfType(Of JK_Form_Status).Single()
                           ' The visible text of each row is read from sub-item 1; sub-item 0 is
                           ' not checked.
                           Assert.Equal({"Błąd", "Uwaga", "Gotowe", "Pominięto", "zwykły", ""}, okno.Lista.Items.Cast(Of ListViewItem).Select(Function(w) w.SubItems(1).Text))
                           Assert.Equal({Drawing.Color.Red, Drawing.Color.DarkOrange, Drawing.Color.Green, Drawing.Color.Gray, Drawing.Color.Black, Drawing.Color.Red}, okno.Lista.Items.Cast(Of ListViewItem).Select(Function(w) w.ForeColor))
                           ' The count is 2 because the empty "#C" row counts as an error as well
                           ' as "#CBłąd"; "#P" is the only warning.
                           Assert.Equal(2, Form_Status_Bledow)
                           Assert.Equal(1, Form_Status_Ostrzezen)
                           okno.Close()
                           ' After the window is closed, the next description opens a new status
                           ' window, and the counter read afterwards shows that errors start again
                           ' from zero.
                           Form_Status_Dodaj_Opis("nowe okno")
                           Assert.Equal(0, Form_Status_Bledow)

                           LOG_Zapisz_do_LOGu("wiersz dziennika")
                           ' The log file is named after today's date inside Folder. The newest
                           ' line ends with a space and the message, so the writer puts a prefix
                           ' before each entry.
                           Assert.EndsWith(" wiersz dziennika", File.ReadAllLines(Path.Combine(Folder, "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt")).Last())
                       End Sub)
    End Sub

    <Fact>
    Public Sub Wersja_demonstracyjna_odmawia_importu()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               ' One time-of-work row: name, date, start hour, end hour.
                               Wczytaj(okno, "Jan Kowalski;2024-01-05;08:00;16:00")
                               ' In the demonstration build, saving shows exactly one window with
                               ' this caption. The preview gets no status column and no day record
                               ' is written.
                               Assert.Equal({"Wersja demonstracyjna"}, Z_Oknami(Sub() okno.Button_Zapisz.PerformClick()))
                               Assert.False(okno.dt.Columns.Contains("status"))
                               Assert.Equal(0L, Wartosc("SELECT count(*) FROM cdn.PracPracaDni"))
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub Bledne_polaczenie_konczy_sie_Tag_False_z_przyczyna()
        Na_Watku_Okien(Sub()
                           Ustaw_Parametry()
                           ' A connection string with a wrong password is stored under the
                           ' connection parameter, so the connection attempt below has to fail.
                           Rejestr_Zapisz(Par_Polaczenie, "Server=localhost;Database=" & Baza & ";User Id=optima;Password=zle")
                           Using okno As New Form
                               ' A failed connection shows one window captioned "Błąd", sets the
                               ' form's Tag to False, leaves JK_Polaczenie empty and writes the
                               ' reason to the daily log.
                               Assert.Equal({"Błąd"}, Z_Oknami(Sub() Ustal_Connection(okno, "KB;KP")))
                               Assert.False(CBool(okno.Tag))
                               Assert.Null(JK_Polaczenie)
                               Assert.Contains("Nie można połączyć się z bazą danych firmy!", File.ReadAllText(Path.Combine(Folder, "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt")))
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub Funkcje_SQL_zwracaja_wynik_albo_wartosc_pusta_po_bledzie()
        Na_Watku_Okien(Sub()
                           ' The window is created and disposed at once. The helper calls below
                           ' run after its construction.
                           Nowe_Okno().Dispose()
                           ' The arguments are columns, table, condition, order and a Boolean.
                           ' With DST_DstId > 1 and descending names, two zones remain.
                           Dim strefy = Tabela_Select("DST_DstId, DST_Nazwa", "CDN.DefinicjeStref", "DST_DstId > 1", "DST_Nazwa DESC", False)
                           Assert.Equal({"Praca w nocy", "Nadgodziny"}, strefy.Rows.Cast(Of DataRow).Select(Function(w) w("DST_Nazwa").ToString()))
                           ' The call without the trailing Boolean also returns a result; TOP (1)
                           ' limits it to one row.
                           Assert.Equal(1, Tabela_Select("TOP (1) PRE_PreId", "CDN.PracEtaty", "PRE_Kod = 'NOWAK'", "PRE_PreId DESC").Rows.Count)
                           ' An unknown column does not throw; the helper returns a table with no
                           ' rows.
                           Assert.Equal(0, Tabela_Select("brak", "CDN.DefinicjeStref", "", "", False).Rows.Count)

                           ' The returned value is the id of the new row, which the next line
                           ' checks against the table's highest DOD_DodId.
                           Dim id = Tabela_Insert("CDN.Dodatki", "DOD_PraId, DOD_Nazwa", "1, 'Test'", "DOD_DodId", "DOD_DodId", False)
                           Assert.Equal(CLng(id), Wartosc("SELECT max(DOD_DodId) FROM cdn.Dodatki"))
                           ' An insert into a column that does not exist yields 0 instead of an
                           ' id.
                           Assert.Equal(0, Tabela_Insert("CDN.Dodatki", "DOD_Brak", "1", "DOD_DodId", "DOD_DodId", False))

                           ' For a select, the helper returns the first value read; for an update,
                           ' the number of rows changed; for a failing statement, Nothing.
                           Assert.Equal("Test", Tabela_WykonajPolecenie("select DOD_Nazwa from CDN.Dodatki where DOD_DodId = " & id))
                           Assert.Equal(1, Tabela_WykonajPolecenie("update TOP (1) CDN.Dodatki set DOD_Rodzaj = 2 where DOD_PraId = 1"))
                           Assert.Null(Tabela_WykonajPolecenie("update CDN.Brak set x = 1", False))

                           ' The message variant returns its third argument on success and its
                           ' fourth when the statement fails, such as calling a procedure that
                           ' does not exist.
                           Assert.Equal("tak", Tabela_WykonajPolecenie_Message("delete from CDN.Dodatki", False, "tak", "nie"))
                           Assert.Equal("nie", Tabela_WykonajPolecenie_Message("exec CDN.Brak 1", False, "tak", "nie"))
                       End Sub)
    End Sub
End Class

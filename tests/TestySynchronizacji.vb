''' <summary>Synchronizacja z HRAppką (Button1) przez zastępstwa serwera HRAppki i API Optimy.</summary>
Public Class TestySynchronizacji

    ''' <summary>
    ''' Serves a data file through the server helper, clicks synchronisation on a new Form1 and
    ''' returns the texts of the status window rows.
    ''' </summary>
    Private Shared Function Synchronizuj(dane As String) As String()
        Dim linie As String() = Nothing
        Using serwer = Serwer_HRAppki(dane)
            Try
                Na_Watku_Okien(Sub()
                                   ' Old status windows are closed so that Single finds the one
                                   ' filled by this run.
                                   Application.OpenForms.OfType(Of JK_Form_Status).ToList().ForEach(Sub(o) o.Close())
                                   Using okno As New Form1
                                       okno.Show()
                                       ' The form is disposed after the click, but the status
                                       ' window is separate and stays open, so its rows can still
                                       ' be read afterwards.
                                       Z_Oknami(Sub() okno.Button1.PerformClick())
                                   End Using
                                   linie = Application.OpenForms.OfType(Of JK_Form_Status).Single().Lista.Items.Cast(Of ListViewItem).Select(Function(w) w.SubItems(1).Text).ToArray()
                               End Sub)
            Finally
                ' The server process is killed in Finally, so it stops even when the run throws.
                serwer.Kill()
            End Try
        End Using
        Return linie
    End Function

    ''' <summary>
    ''' Runs synchronisation twice, then once with one contract's timestamp changed, and checks
    ''' which employees and contracts are added or skipped.
    ''' </summary>
    <Fact>
    Public Sub Pierwsze_uruchomienie_dodaje_pracownikow_i_umowy_a_drugie_je_pomija()
        ' Sets the password parameter through a window that is disposed at once.
        Na_Watku_Okien(Sub() Nowe_Okno("Hasło HRAppki", "<PASSWORD>").Dispose())
        ' Dodani is shared between tests; clearing it makes index 0 the first person added by this
        ' run.
        CDNPrac.Pracownicy.Dodani.Clear()
        Dim dane = Path.Combine(AppContext.BaseDirectory, "dane.json")

        Dim linie = Synchronizuj(dane)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 101) do Optimy.", linie)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 102) do Optimy.", linie)
        Assert.Contains("Pracownik (ID pracownika HRappka: 103) już w Optimie.", linie)
        Assert.Equal("Koniec importu.", linie.Last())
        ' The mapping tables keep the external ids of what was imported, which is how the next run
        ' recognises them.
        Assert.Equal("101 102", Wartosc("SELECT string_agg(HRappka_Pracownicy_PracownikID::text, ' ' ORDER BY 1) FROM JK_HRappka_Pracownicy"))
        Assert.Equal("501 502 503 504", Wartosc("SELECT string_agg(HRappka_Umowy_UmowaID::text, ' ' ORDER BY 1) FROM JK_HRappka_Umowy"))
        ' Exactly one history entry is expected for the first added person; its fields come from
        ' the data file.
        Dim adam = CDNPrac.Pracownicy.Dodani(0).Historia.Single()
        Assert.Equal({"101", "Zieliński", "Adam", "Kraków", "Długa", "31-147"}, {adam.Akronim, adam.Nazwisko, adam.Imie1, adam.Adres.Miasto, adam.ZamAdres.Ulica, adam.KorAdres.KodPocztowy})
        Assert.Equal(New Date(1985, 3, 14), adam.DataUr)
        Assert.Null(JK_OPT_Login)
        Assert.Contains("Dodano pracownika (ID pracownika HRappka: 101) do Optimy.", File.ReadAllText(Path.Combine(Folder, "LOG_" & Format(Now, "yyyy-MM-dd") & ".txt")))

        linie = Synchronizuj(dane)
        ' The second run skips all four contracts and adds no one, so the list still holds 2 and
        ' the table still holds 4 rows.
        Assert.Equal(4, linie.Count(Function(l) l.StartsWith("Pomijam umowę (cuc_id: 50")))
        Assert.Equal(2, CDNPrac.Pracownicy.Dodani.Count)
        Assert.Equal(4L, Wartosc("SELECT count(*) FROM JK_HRappka_Umowy"))

        ' Umowa zmieniona w HRAppce po imporcie jest dodawana ponownie, pozostałe dalej pomijane.
        Dim zmienione = Path.Combine(Folder, "zmieniona_umowa.json")
        ' Changing one modification timestamp marks only contract 501 as changed; it is added
        ' again and the other three are skipped.
        File.WriteAllText(zmienione, File.ReadAllText(dane).Replace("2020-07-01 10:00:00", "2020-09-01 10:00:00"))
        linie = Synchronizuj(zmienione)
        Assert.Contains(linie, Function(l) l.StartsWith("Dodano umowę (cuc_id: 501 "))
        Assert.Equal(3, linie.Count(Function(l) l.StartsWith("Pomijam umowę (cuc_id: 50")))
    End Sub

    <Fact>
    Public Sub Bledne_haslo_konczy_sie_bledem_logowania()
        ' A different password makes login fail. The run ends with the error line, and no contract
        ' is stored.
        Na_Watku_Okien(Sub() Nowe_Okno("Hasło HRAppki", "inne").Dispose())
        Dim linie = Synchronizuj(Path.Combine(AppContext.BaseDirectory, "dane.json"))
        Assert.Contains(linie, Function(l) l.StartsWith("Błąd logowania! Last_Json: "))
        Assert.Equal("Koniec importu (są błędy!)", linie.Last())
        Assert.Equal(0L, Wartosc("SELECT count(*) FROM JK_HRappka_Umowy"))
    End Sub

    ''' <summary>Wywołanie metody API HRAppki wobec serwera, który zapisuje żądanie i odpowiada {}: "METODA ścieżka", nagłówek Authorization, treść (obiekt JSON).</summary>
    Private Shared Function Zadanie(wywolanie As Action) As Object()
        ' Wolny_Port supplies the port, and the listener accepts requests on the loopback address
        ' only.
        Dim adres = "http://127.0.0.1:" & Wolny_Port() & "/"
        Using sluchacz As New Net.HttpListener
            sluchacz.Prefixes.Add(adres)
            sluchacz.Start()
            ' The API methods read these shared fields for the base address and the token, so they
            ' are set before the call starts.
            _www = adres
            _API_KEY = "klucz"
            ' The wait for a request starts before the call runs.
            Dim kontekst = sluchacz.GetContextAsync()
            Dim praca = Task.Run(wywolanie)
            ' WaitAny returns 0 if the request arrived first. If the call finished first with an
            ' exception, the inner exception is rethrown so the test shows the real error.
            If Task.WaitAny({kontekst, praca}, 10000) <> 0 AndAlso praca.IsFaulted Then Throw praca.Exception.InnerException
            ' On a timeout without a fault, this check fails with a clear message.
            Assert.True(kontekst.Wait(1000), "Metoda nie wysłała żądania")
            Dim odebrane = kontekst.Result.Request
            ' The whole body is read; for a GET request it is empty, which leads to Nothing in the
            ' result.
            Dim tresc = New StreamReader(odebrane.InputStream).ReadToEnd()
            Dim odpowiedz = Text.Encoding.UTF8.GetBytes("{}")
            kontekst.Result.Response.OutputStream.Write(odpowiedz, 0, odpowiedz.Length)
            ' Closing the response lets the client call return; the call then gets up to ten
            ' seconds to finish.
            kontekst.Result.Response.Close()
            praca.Wait(10000)
            ' JavaScriptSerializer turns a JSON object into a string-keyed dictionary and an array
            ' into an object array, so the tests index the third item by name.
            Return {odebrane.HttpMethod & " " & odebrane.Url.PathAndQuery, odebrane.Headers("Authorization"), If(tresc = "", Nothing, New Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(tresc))}
        End Using
    End Function

    <Fact>
    Public Sub Metody_API_HRAppki_wysylaja_poprawny_JSON_z_tokenem_pod_wlasciwy_adres()
        Dim z = Zadanie(Sub() Contractors_Add_Notes(7, "Pilne"))
        ' Indexing the Object result with a string relies on late binding.
        Assert.Equal({"POST /api/contractors/note/7", "Bearer klucz", "Pilne"}, {z(0), z(1), z(2)("not_body")})
        z = Zadanie(Sub() Contractors_Get_Tags(7))
        Assert.Equal({"GET /api/contractors/tags/7", "Bearer klucz"}, {z(0), z(1)})
        z = Zadanie(Sub() Contractors_Add_Tags(7, "FAKTURA BARTER", "tak"))
        Assert.Equal({"FAKTURA BARTER", "tak"}, {z(2)("class"), z(2)("tag_body")})
        ' Reading notes is sent as a POST, unlike the tag read above.
        z = Zadanie(Sub() Employees_Get_Notes(8))
        Assert.Equal("POST /api/employees/notes/8", z(0))
        z = Zadanie(Sub() Employees_Add_Notes(8, "Pilne"))
        Assert.Equal("Pilne", z(2)("not_body"))
        z = Zadanie(Sub() Employees_Add_Tag(8, "FAKTURA BARTER", "tak"))
        Assert.Equal({"FAKTURA BARTER", "tak"}, {z(2)("class"), z(2)("tag_body")})
        z = Zadanie(Sub() Requests_Edit_Position(1, 0, 2, "Magazynier", 3, "", "", "UZ", "pełny etat", "08:00", "16:00"))
        Assert.Equal("UZ", z(2)("contract_type"))
        z = Zadanie(Sub() Calendar_Get_Employee_Calendar(8, False, "2024-01-01", "2024-01-01", "2024-01-31", "1", "true", 10, 0))
        Assert.Equal(True, z(2)("REAL"))
        z = Zadanie(Sub() Calendar_Get_Employee_Calendar_Agregate("2024-01-01", "2024-01-01", "2024-01-31"))
        ' The query string carries the three dates in argument order, with no encoding visible in
        ' the expected path.
        Assert.Equal("GET /api/employees/calendar-aggregate?modifiedAfter=2024-01-01&start=2024-01-01&end=2024-01-31", z(0))
        z = Zadanie(Sub() Invoices_Get_List("2024-01-01", 10, 0))
        Assert.Equal("GET /api/invoices/list?modifiedAfter=2024-01-01&limit=10&offset=0", z(0))
        z = Zadanie(Sub()
                        Dim kultura = Threading.Thread.CurrentThread.CurrentCulture
                        ' Polish culture uses a comma as the decimal mark; this checks that 1.5 is
                        ' still sent as a JSON number.
                        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pl-PL")
                        Try
                            Settlements_Add("2024-01-01", "2024-01-31", 8, 9, 1.5, 0, 0)
                        Finally
                            ' The culture is restored in Finally because the call runs on a
                            ' thread-pool thread that may be reused.
                            Threading.Thread.CurrentThread.CurrentCulture = kultura
                        End Try
                    End Sub)
        ' JavaScriptSerializer reads a number with a fraction as Decimal, hence the 1.5D literal.
        Assert.Equal(1.5D, z(2)("employees")(0)("amount"))
    End Sub
End Class

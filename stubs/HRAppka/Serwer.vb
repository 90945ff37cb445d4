' Zastępstwo (stand-in) API HRAppki dla testów i uruchomień lokalnych: prosty serwer HTTP
' obsługujący te same ścieżki co prawdziwe API (logowanie, pracownicy, rozliczenia, kontrahenci,
' notatki, umowy), liczący odpowiedzi z danych wczytanych z pliku JSON.
' Użycie: mono HRAppkaSerwer.exe <port> <plik danych .json>
Module Serwer

    Private ReadOnly Json As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
    Private ReadOnly Tokeny As New HashSet(Of String)
    Private Dane As Dictionary(Of String, Object)

    ''' <summary>Błąd żądania z kodem HTTP, który trafi do klienta.</summary>
    Private Class BladZadania
        Inherits Exception
        Public ReadOnly Kod As Integer
        Public Sub New(kod As Integer, komunikat As String)
            MyBase.New(komunikat)
            Me.Kod = kod
        End Sub
    End Class

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Użycie: mono HRAppkaSerwer.exe <port> <plik danych .json>")
            Return 2
        End If
        Dane = DirectCast(Json.Deserialize(Of Object)(File.ReadAllText(args(1), Encoding.UTF8)), Dictionary(Of String, Object))
        Dim adres = "http://127.0.0.1:" & args(0) & "/"
        Dim sluchacz As New HttpListener()
        sluchacz.Prefixes.Add(adres)
        sluchacz.Start()
        Console.WriteLine("HRAppka: nasłuchuję na " & adres)
        Console.Out.Flush()
        Do
            Obsluz(sluchacz.GetContext())
        Loop
    End Function

    Private Sub Obsluz(kontekst As HttpListenerContext)
        Dim kod = 200
        Dim wynik As Object
        Try
            wynik = Odpowiedz(kontekst.Request)
        Catch ex As BladZadania
            kod = ex.Kod
            wynik = Blad(ex.Message)
        Catch ex As Exception
            kod = 400
            wynik = Blad("Błędne żądanie: " & ex.Message)
        End Try
        Try
            Dim bajty = Encoding.UTF8.GetBytes(Json.Serialize(wynik))
            kontekst.Response.StatusCode = kod
            kontekst.Response.ContentType = "application/json; charset=utf-8"
            kontekst.Response.ContentLength64 = bajty.Length
            kontekst.Response.OutputStream.Write(bajty, 0, bajty.Length)
            kontekst.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine("HRAppka: nie udało się wysłać odpowiedzi: " & ex.Message)
        End Try
    End Sub

    Private Function Odpowiedz(zadanie As HttpListenerRequest) As Object
        Dim sciezka = zadanie.Url.AbsolutePath.TrimStart("/"c).ToLowerInvariant()
        Dim metoda = zadanie.HttpMethod.ToUpperInvariant()
        Dim q = zadanie.QueryString
        If metoda = "POST" AndAlso sciezka = "api/auth" Then Return Zaloguj(Tresc(zadanie))
        If Not Tokeny.Contains(Token(zadanie)) Then Throw New BladZadania(401, "Brak lub nieprawidłowy token autoryzacji")

        Select Case metoda & " " & sciezka
            Case "GET api/employees/get"
                Dim wybrani = Strona(Lista("employees"), Function(r) Pole(r, "employee", "usr_last_update_time"), q)
                Return Obiekt("employees", wybrani.Select(AddressOf Skrot).ToList())
            Case "POST api/employees/get"
                Dim ids = Identyfikatory(DirectCast(Tresc(zadanie)("ids"), Collections.IEnumerable))
                Return Lista("employees").Where(Function(r) ids.Contains(Liczba(Pole(r, "employee", "usr_id")))).ToList()
            Case "GET api/settlements/get"
                Dim od = DataLubNic(q("settlementFrom")), doDaty = DataLubNic(q("settlementTo"))
                Dim pracownicy = ListaZParametru(q("employeesIds")), kontrahenci = ListaZParametru(q("contractorsIds"))
                Return Obiekt("settlements", Lista("settlements").Where(
                    Function(r) (od Is Nothing OrElse Data(r("settlement_date")) >= od.Value) AndAlso
                                (doDaty Is Nothing OrElse Data(r("settlement_date")) <= doDaty.Value) AndAlso
                                (pracownicy Is Nothing OrElse pracownicy.Contains(Liczba(r("usr_id")))) AndAlso
                                (kontrahenci Is Nothing OrElse kontrahenci.Contains(Liczba(r("contractor_id"))))).ToList())
            Case "GET api/contractors/get"
                Return Obiekt("contractors", Strona(Lista("contractors"), Function(r) r("last_update_time"), q))
            Case "GET api/contracts/list"
                Dim umowy = Lista("contracts")
                If Not String.IsNullOrEmpty(q("usr_id")) Then
                    Dim pracownik = Long.Parse(q("usr_id"), CultureInfo.InvariantCulture)
                    umowy = umowy.Where(Function(r) Liczba(r("usr_id")) = pracownik)
                End If
                Return Obiekt("contracts", Strona(umowy, Function(r) r("cuc_last_update_time"), q))
        End Select
        If metoda = "POST" AndAlso sciezka.StartsWith("api/contractors/notes/") Then
            Dim id = Long.Parse(sciezka.Substring("api/contractors/notes/".Length), CultureInfo.InvariantCulture)
            Return Lista("notes").Where(Function(r) Liczba(r("contractor_id")) = id).ToList()
        End If
        Throw New BladZadania(404, "Nieznany adres: " & metoda & " /" & sciezka)
    End Function

    Private Function Zaloguj(tresc As Dictionary(Of String, Object)) As Object
        Dim email = CStr(tresc("email")), haslo = CStr(tresc("password"))
        If Lista("users").Any(Function(u) String.Equals(CStr(u("email")), email, StringComparison.OrdinalIgnoreCase) AndAlso CStr(u("password")) = haslo) Then
            Dim nowy = Guid.NewGuid().ToString("N")
            Tokeny.Add(nowy)
            Return Obiekt("token", nowy)
        End If
        Throw New BladZadania(401, "Nieprawidłowy e-mail lub hasło")
    End Function

    ''' <summary>Filtruje po dacie modyfikacji (modifiedAfter) i stronicuje (offset, limit).</summary>
    Private Function Strona(rekordy As IEnumerable(Of Dictionary(Of String, Object)), dataZmiany As Func(Of Dictionary(Of String, Object), Object), q As NameValueCollection) As List(Of Dictionary(Of String, Object))
        Dim granica = DataLubNic(q("modifiedAfter"))
        If granica IsNot Nothing Then rekordy = rekordy.Where(Function(r) Data(dataZmiany(r)) >= granica.Value)
        If Not String.IsNullOrEmpty(q("offset")) Then rekordy = rekordy.Skip(Integer.Parse(q("offset"), CultureInfo.InvariantCulture))
        If Not String.IsNullOrEmpty(q("limit")) Then rekordy = rekordy.Take(Integer.Parse(q("limit"), CultureInfo.InvariantCulture))
        Return rekordy.ToList()
    End Function

    Private Function Skrot(r As Dictionary(Of String, Object)) As Object
        Return New Dictionary(Of String, Object) From {
            {"id", Pole(r, "employee", "usr_id")},
            {"name", Pole(r, "employeePersonal", "up_first_name") & " " & Pole(r, "employeePersonal", "up_last_name")},
            {"usr_last_update_time", Pole(r, "employee", "usr_last_update_time")}}
    End Function

    Private Function Lista(klucz As String) As IEnumerable(Of Dictionary(Of String, Object))
        If Not Dane.ContainsKey(klucz) Then Return New List(Of Dictionary(Of String, Object))
        Return DirectCast(Dane(klucz), Collections.IEnumerable).Cast(Of Dictionary(Of String, Object))()
    End Function

    Private Function Pole(r As Object, ParamArray klucze As String()) As Object
        For Each klucz In klucze
            r = DirectCast(r, Dictionary(Of String, Object))(klucz)
        Next
        Return r
    End Function

    Private Function Tresc(zadanie As HttpListenerRequest) As Dictionary(Of String, Object)
        Using czytnik As New StreamReader(zadanie.InputStream, Encoding.UTF8)
            Dim wynik = TryCast(Json.Deserialize(Of Object)(czytnik.ReadToEnd()), Dictionary(Of String, Object))
            If wynik Is Nothing Then Throw New BladZadania(400, "Treść żądania musi być obiektem JSON")
            Return wynik
        End Using
    End Function

    Private Function Token(zadanie As HttpListenerRequest) As String
        Dim naglowek = If(zadanie.Headers("Authorization"), "")
        If Not naglowek.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then Return ""
        Return naglowek.Substring(7).Trim()
    End Function

    ''' <summary>Lista identyfikatorów w postaci "[101,102]"; Nothing, gdy parametru nie podano.</summary>
    Private Function ListaZParametru(wartosc As String) As HashSet(Of Long)
        If String.IsNullOrEmpty(wartosc) Then Return Nothing
        Return Identyfikatory(wartosc.Trim().Trim("["c, "]"c).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    Private Function Identyfikatory(wartosci As Collections.IEnumerable) As HashSet(Of Long)
        If wartosci Is Nothing OrElse TypeOf wartosci Is String Then Throw New BladZadania(400, "Oczekiwano listy identyfikatorów")
        Return New HashSet(Of Long)(wartosci.Cast(Of Object)().Select(AddressOf Liczba))
    End Function

    Private Function Liczba(wartosc As Object) As Long
        Return Convert.ToInt64(If(TypeOf wartosc Is String, CStr(wartosc).Trim(), wartosc), CultureInfo.InvariantCulture)
    End Function

    Private Function Data(wartosc As Object) As Date
        Return Date.Parse(CStr(wartosc), CultureInfo.InvariantCulture)
    End Function

    Private Function DataLubNic(wartosc As String) As Date?
        If String.IsNullOrEmpty(wartosc) Then Return Nothing
        Return Data(wartosc)
    End Function

    Private Function Obiekt(klucz As String, wartosc As Object) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{klucz, wartosc}}
    End Function

    Private Function Blad(komunikat As String) As Object
        Return Obiekt("error", komunikat)
    End Function

End Module

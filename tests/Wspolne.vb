Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Wspólne dla testów: jeden wątek okien, okna modalne, okno programu na bazie testowej, pliki, serwer HRAppki.</summary>
Public Module Wspolne
    Public ReadOnly Baza As String = If(Environment.GetEnvironmentVariable("BAZA"), "optima_testy")
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jk_testy_" & Process.GetCurrentProcess().Id)
    Private ReadOnly Kolejka As New BlockingCollection(Of Action)

    Sub New()
        Dim watek As New Thread(Sub()
                                    For Each zadanie In Kolejka.GetConsumingEnumerable()
                                        zadanie()
                                    Next
                                End Sub) With {.IsBackground = True}
        watek.SetApartmentState(ApartmentState.STA)
        watek.Start()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>Wykonuje akcję na jedynym wątku okien (WinForms pod Mono trzyma okna przy wątku, który je utworzył).</summary>
    Public Sub Na_Watku_Okien(akcja As Action)
        Dim blad As Exception = Nothing
        Using gotowe As New ManualResetEventSlim
            Kolejka.Add(Sub()
                            Try
                                akcja()
                            Catch ex As Exception
                                blad = ex
                            Finally
                                gotowe.Set()
                            End Try
                        End Sub)
            gotowe.Wait()
        End Using
        If blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(blad).Throw()
    End Sub

    ''' <summary>Wykonuje akcję; każde okno modalne, które się przy tym otworzy, dostaje obsługa (domyślnie: zamknięcie). Zwraca ich tytuły.</summary>
    Public Function Z_Oknami(akcja As Action, Optional obsluga As Action(Of Form) = Nothing) As List(Of String)
        Dim tytuly As New List(Of String), obsluzone As New HashSet(Of Form)
        Using zegar As New Windows.Forms.Timer With {.Interval = 20}
            AddHandler zegar.Tick, Sub()
                                       For Each okno In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal AndAlso o.Visible AndAlso obsluzone.Add(o)).ToList()
                                           tytuly.Add(okno.Text)
                                           If obsluga Is Nothing Then okno.Close() Else obsluga(okno)
                                       Next
                                   End Sub
            zegar.Start()
            akcja()
        End Using
        Return tytuly
    End Function

    ''' <summary>Parametry programu w rejestrze: baza testowa, folder dziennika i podane pary nazwa, wartość.</summary>
    Public Sub Ustaw_Parametry(ParamArray pary As String())
        Rejestr_Zapisz(Par_Polaczenie, "Server=localhost;Database=" & Baza & ";User Id=optima;Password=optima")
        Rejestr_Zapisz(Par_Sciezka_LOG, Folder)
        For i As Integer = 0 To pary.Length - 1 Step 2
            Rejestr_Zapisz(pary(i), pary(i + 1))
        Next
    End Sub

    ''' <summary>Nowe, pokazane okno programu na bazie testowej, z której usunięto to, co zapisują testy.</summary>
    Public Function Nowe_Okno(ParamArray pary As String()) As Form1
        Ustaw_Parametry(pary)
        Dim okno As New Form1
        Wartosc("TRUNCATE cdn.PracPracaDniGodz, cdn.PracPracaDni, cdn.PracNieobec, cdn.DodatkiHist, cdn.Dodatki, JK_HRappka_Pracownicy, JK_HRappka_Umowy")
        okno.Show()
        Application.DoEvents()
        Return okno
    End Function

    Public Function Wartosc(sql As String) As Object
        Return Tabela_WykonajPolecenie(sql, False)
    End Function

    ''' <summary>Podgląd pliku w oknie, jak po wskazaniu go przyciskiem Wskaż plik.</summary>
    Public Sub Wczytaj(okno As Form1, tresc As String, Optional rozszerzenie As String = ".csv")
        Dim plik As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & rozszerzenie)
        If rozszerzenie = ".csv" Then File.WriteAllText(plik, tresc) Else File.Copy(tresc, plik)
        okno.OpenFileDialog1.FileName = plik
        Assert.Empty(Z_Oknami(Sub() GetType(Form1).GetMethod("Importuj_Dane", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(okno, Nothing)))
    End Sub

    ''' <summary>Import (Rozpocznij import) za sprawdzeniem licencji; zwraca tytuły komunikatów.</summary>
    Public Function Importuj(okno As Form1) As List(Of String)
        _Czy_Wersja_Demo = False
        Try
            Return Z_Oknami(Sub() okno.Button_Zapisz.PerformClick())
        Finally
            _Czy_Wersja_Demo = True
        End Try
    End Function

    ''' <summary>Kolumna status, jak ją pokazuje tabela okna po imporcie.</summary>
    Public Function Statusy(okno As Form1) As String()
        Return okno.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(w) w.Cells("status").Value.ToString()).ToArray()
    End Function

    ''' <summary>Serwer HRAppki (stubs/HRAppka) na wolnym porcie z podanym plikiem danych; parametr adresu wskazuje na niego.</summary>
    Public Function Serwer_HRAppki(dane As String) As Process
        Dim port As Integer = Wolny_Port()
        Dim serwer As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "HRAppkaSerwer.exe") & """ " & port & " """ & dane & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        serwer.StandardOutput.ReadLine()
        Rejestr_Zapisz("Adres API HRAppki", "http://127.0.0.1:" & port & "/")
        Return serwer
    End Function

    Public Function Wolny_Port() As Integer
        Dim gniazdo As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        gniazdo.Start()
        Wolny_Port = CType(gniazdo.LocalEndpoint, Net.IPEndPoint).Port
        gniazdo.Stop()
    End Function
End Module

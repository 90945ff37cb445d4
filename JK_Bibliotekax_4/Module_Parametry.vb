Imports Microsoft.Win32

''' <summary>
''' Parametr programu: nazwa, wartość domyślna, opis i (opcjonalnie) lista dozwolonych wartości.
''' </summary>
Public Class JK_Parametr
    Public Nazwa As String
    Public Domyslna As Object
    Public Opis As String
    Public Dozwolone As String()
End Class

''' <summary>
''' Lista parametrów; AddNew rejestruje parametr (ponowna rejestracja tej samej nazwy go zastępuje).
''' </summary>
Public Class JK_Parametry
    Inherits List(Of JK_Parametr)

    Public Sub AddNew(_Nazwa As String, _Domyslna As Object, _Opis As String, Optional _Dozwolone As String() = Nothing)
        RemoveAll(Function(p) p.Nazwa = _Nazwa)
        Add(New JK_Parametr With {.Nazwa = _Nazwa, .Domyslna = _Domyslna, .Opis = _Opis, .Dozwolone = _Dozwolone})
    End Sub
End Class

''' <summary>
''' Parametry zapisane w rejestrze (HKCU\Software\JK\nazwa programu): własne parametry biblioteki
''' i dodatkowe parametry programu (MyApp_Par_Dodatkowe).
''' </summary>
Public Module Module_Parametry
    Public Const Par_Sciezka_LOG As String = "Ścieżka do plików LOG"
    Public Const Par_Polaczenie As String = "Połączenie z bazą danych firmy (SQL Server)"

    Public MyApp_Par_Dodatkowe As New JK_Parametry
    Public ReadOnly Par_Biblioteki As New JK_Parametry From {
        New JK_Parametr With {.Nazwa = Par_Sciezka_LOG, .Domyslna = Path.Combine(Application.StartupPath, "LOG"), .Opis = "Folder plików dziennika"},
        New JK_Parametr With {.Nazwa = Par_Polaczenie, .Domyslna = "Server=localhost;Database=CDN_Firma;User Id=sa;Password=", .Opis = "Serwer, baza, użytkownik i hasło bazy firmy Optimy"}}

    Private Function Klucz() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
    End Function

    ''' <summary>Wszystkie parametry: najpierw biblioteki, potem programu.</summary>
    Public Function Wszystkie_Parametry() As List(Of JK_Parametr)
        Return Par_Biblioteki.Concat(MyApp_Par_Dodatkowe).ToList()
    End Function

    ''' <summary>Wartość zapisana w rejestrze, a gdy jej brak - wartość domyślna parametru ("" dla nieznanego).</summary>
    Public Function Rejestr_Odczytaj(_Nazwa As String) As String
        Dim par As JK_Parametr = Wszystkie_Parametry().Find(Function(p) p.Nazwa = _Nazwa)
        Using k As RegistryKey = Klucz()
            Return CStr(k.GetValue(_Nazwa, If(par Is Nothing, "", par.Domyslna)))
        End Using
    End Function

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As String)
        Using k As RegistryKey = Klucz()
            k.SetValue(_Nazwa, _Wartosc)
        End Using
    End Sub
End Module

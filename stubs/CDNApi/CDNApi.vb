' Zastępstwo (stand-in) API Optimy (obiekty COM CDNBase, CDNPrac, CDNHeal): tylko elementy, których używa program.
' Nie zapisuje niczego w bazie: dodani pracownicy zostają w pamięci (CDNPrac.Pracownicy.Dodani), by dało się ich odczytać.
' CreateObject("CDNBase.Application") znajduje klasę po atrybucie ProgId.
Namespace CDNBase
    <Runtime.InteropServices.ProgId("CDNBase.Application")>
    Public Class Application
        ''' <summary>Logowanie operatora do firmy; bez operatora lub firmy odmawia.</summary>
        Public Function Login(_Operator As String, _Haslo As String, _Firma As String) As Login
            If String.IsNullOrWhiteSpace(_Operator) OrElse String.IsNullOrWhiteSpace(_Firma) Then Throw New ArgumentException("Nie podano operatora lub firmy.")
            Return New Login With {.[Operator] = _Operator, .Firma = _Firma}
        End Function
    End Class

    Public Class Login
        Public [Operator] As String
        Public Firma As String
        Public Zalogowany As Boolean = True

        Public Function CreateSession() As Session
            If Not Zalogowany Then Throw New InvalidOperationException("Operator jest wylogowany.")
            Return New Session
        End Function

        Public Sub Logout()
            Zalogowany = False
        End Sub
    End Class

    Public Class Session
        Public Function CreateObject(_Nazwa As String) As Object
            If _Nazwa = "CDN.Pracownicy" Then Return New CDNPrac.Pracownicy
            Throw New ArgumentException("Nieznany obiekt: " & _Nazwa)
        End Function
    End Class
End Namespace

Namespace CDNPrac
    Public Class Pracownicy
        Public Shared ReadOnly Dodani As New List(Of Pracownik)

        Public Function AddNew() As Pracownik
            Dim nowy As New Pracownik
            Dodani.Add(nowy)
            Return nowy
        End Function
    End Class

    Public Class Pracownik
        Public ReadOnly Historia As New HistoriaPracownika
    End Class

    Public Class HistoriaPracownika
        Inherits List(Of Historia)

        Public Function AddNew() As Historia
            Dim nowa As New Historia
            Add(nowa)
            Return nowa
        End Function
    End Class

    Public Class Historia
        Public Akronim, Kod, Nazwisko, Imie1, Imie2, NazwRodowe, ImieOjca, ImieMatki, NazwRodoweM, MiejsceUr, Obywatelstwo, Plec As String
        Public DataUr As Date
        Public ReadOnly Adres As New CDNHeal.Adres, ZamAdres As New CDNHeal.Adres, KorAdres As New CDNHeal.Adres
    End Class
End Namespace

Namespace CDNHeal
    Public Class Adres
        Public Kraj, Wojewodztwo, Powiat, Gmina, Ulica, NrDomu, NrLokalu, Miasto, KodPocztowy, Poczta As String
    End Class
End Namespace

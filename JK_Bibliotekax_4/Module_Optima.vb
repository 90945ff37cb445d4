''' <summary>
''' Logowanie do API Optimy (obiekt COM "CDNBase.Application", wiązany późno): JK_OPT_Login i jego sesja JK_OPT_Sesja.
''' </summary>
Public Module Module_Optima
    Public JK_OPT_Login As Object
    Public JK_OPT_Sesja As Object

    ''' <summary>
    ''' _Dane: "operator;firma". Loguje do Optimy, ustawia JK_OPT_Login i JK_OPT_Sesja i zwraca True;
    ''' po błędzie zgłasza przyczynę i zwraca False.
    ''' </summary>
    Public Function JK_CDN_LogowanieAutomatyczne(_Dane As String) As Boolean
        Try
            Dim czesci() As String = _Dane.Split(";"c)
            Dim aplikacja As Object = CreateObject("CDNBase.Application")
            JK_OPT_Login = aplikacja.Login(czesci(0), "", czesci(1))
            JK_OPT_Sesja = JK_OPT_Login.CreateSession()
            Return True
        Catch ex As Exception
            JK_OPT_Login = Nothing
            JK_OPT_Sesja = Nothing
            Zglos_Blad("Błąd logowania do Optimy! " & ex.Message, False)
            Return False
        End Try
    End Function
End Module

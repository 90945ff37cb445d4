' Turns the first element of a deserialized JSON employee array into a new CDNPrac employee with
' one Historia entry, then records the source usr_id in the JK_HRappka_Pracownicy table.
' dodaj_pracownika opens a fresh session from the shared JK_OPT_Login and keeps it in the shared
' JK_OPT_Sesja, so a login must exist before it is called. Wylogowanie_Z_Optimy ends that login
' and clears both shared references. Each JSON section is read inside its own Try, so a missing or
' malformed section is passed over and the rest are still read, while failures outside those
' blocks end the import with "Błąd" instead of an empty string.
Imports JK_Bibliotekax_4

Module Module_Optima_HRappka

    Public Function dodaj_pracownika(ByVal PracID As Integer, ByVal _JSON As Object) As String
        Try
            'Ustanawiam połączenie do bazy OPTIMA
            JK_OPT_Sesja = JK_OPT_Login.CreateSession()

            ' Every field filled below goes into this single Historia entry of the new Pracownik;
            ' the objects come from the session opened just above, so they belong to this call's
            ' JK_OPT_Sesja.
            Dim Pracownicy As CDNPrac.Pracownicy = JK_OPT_Sesja.CreateObject("CDN.Pracownicy")
            Dim Pracownik As CDNPrac.Pracownik = Pracownicy.AddNew()
            Dim Historia As CDNPrac.Historia = Pracownik.Historia.AddNew()

            ' Declared as Object because the nested JSON values are indexed by key, such as
            ' ("usr_id"), which only late binding allows on an Object.
            Dim Pracownicy_data As Object
            Dim Pracownicy_data_personal_details As Object
            Dim Pracownicy_data_registrations As Object
            Dim Pracownicy_data_extras As Object
            Dim Pracownicy_data_extras_PAY_IN_CURRENCY As Object
            Dim Pracownicy_data_extras_OTHER_EMPLOYER_CONTRACT_TYPE As Object
            Dim Pracownicy_data_extras_DEDUCTABLE_EXPENSES As Object
            Dim Pracownicy_data_addresses As Object
            Dim Pracownicy_data_addresses_residence As Object
            Dim Pracownicy_data_addresses_PERMANENT_RESIDENCE As Object
            Dim Pracownicy_data_addresses_CORRESPONDENCE As Object

            Dim Pracownicy_data_bank_accounts As Object

            Dim Pracownicy_data_contacts As Object
            Dim Pracownicy_data_role As Object
            Dim Pracownicy_data_passport As Object

            ' The cast requires _JSON to be a JSON array (an object array, or an ArrayList from Mono's
            ' serializer), or it throws into the outer Catch.
            ' Only element 0 is imported. An empty array skips all field filling and still returns
            ' "".
            If CType(_JSON, ICollection).Count > 0 Then

                '------ dane pracownika
                Pracownicy_data = _JSON(0)("employee")

                ' These reads sit outside any inner Try, so if the employee section or its usr_id
                ' lookup throws, the import stops at the outer Catch and returns "Błąd". Akronim
                ' and Kod both get the same usr_id value.
                Historia.Akronim = Pracownicy_data("usr_id")
                Historia.Kod = Pracownicy_data("usr_id")

                '-- data personal_details - dane osobowe pracownika
                Try
                    ' Fields are assigned in order; if a later lookup throws, the ones already set
                    ' stay on Historia and the rest of this section is skipped.
                    Pracownicy_data_personal_details = _JSON(0)("employeePersonal")
                    Historia.Nazwisko = Pracownicy_data_personal_details("up_last_name")
                    Historia.Imie1 = Pracownicy_data_personal_details("up_first_name")
                    Historia.Imie2 = Pracownicy_data_personal_details("up_middle_name")
                    Historia.NazwRodowe = Pracownicy_data_personal_details("up_family_name")
                    Historia.ImieOjca = Pracownicy_data_personal_details("up_father_name")
                    Historia.ImieMatki = Pracownicy_data_personal_details("up_mother_name")
                    Historia.NazwRodoweM = Pracownicy_data_personal_details("up_mother_last_name")

                    Historia.MiejsceUr = Pracownicy_data_personal_details("up_birth_locality")
                    Historia.Obywatelstwo = Pracownicy_data_personal_details("up_citizenship")
                    Historia.Plec = Pracownicy_data_personal_details("up_sex")
                    Try
                        ' Assigning into a String turns a missing value into Nothing, which the
                        ' checks below test. A blank or whitespace-only date leaves DataUr unset,
                        ' and a value that cannot be stored is caught by the inner Catch, so the
                        ' personal fields above are kept either way.
                        Dim data_urodzenia As String = Pracownicy_data_personal_details("up_birth_date")
                        If Not IsNothing(data_urodzenia) Then
                            If data_urodzenia.Trim() <> "" Then
                                Historia.DataUr = data_urodzenia
                            End If
                        End If
                    Catch ex As Exception
                        oo()
                    End Try

                Catch ex As Exception
                    oo()
                End Try


                '-- employeeIds - identyfikatory z systemów zewnętrznych
                Try
                    Pracownicy_data_registrations = _JSON(0)("employeeIds")
                Catch ex As Exception
                    oo()
                End Try


                '-- employeeExtras - dodatkowe dane pracownika
                Try
                    ' The nested Try blocks let one missing extras key be passed over without
                    ' skipping the others; a missing employeeExtras section itself is caught by
                    ' the outer Catch.
                    Pracownicy_data_extras = _JSON(0)("employeeExtras")

                    Try
                        Pracownicy_data_extras_PAY_IN_CURRENCY = _JSON(0)("employeeExtras")("PAY_IN_CURRENCY")
                    Catch ex As Exception
                        oo()
                    End Try


                    Try
                        Pracownicy_data_extras_OTHER_EMPLOYER_CONTRACT_TYPE = _JSON(0)("employeeExtras")("OTHER_EMPLOYER_CONTRACT_TYPE")
                    Catch ex As Exception
                        oo()
                    End Try

                    Try
                        Pracownicy_data_extras_DEDUCTABLE_EXPENSES = _JSON(0)("employeeExtras")("DEDUCTABLE_EXPENSES")

                    Catch ex As Exception
                        oo()
                    End Try

                Catch ex As Exception
                    oo()
                End Try


                '-- employeeAddresses - dane adresowe
                Try
                    Pracownicy_data_addresses = _JSON(0)("employeeAddresses")

                    ' Count is read through late binding, so the section must be a collection or
                    ' dictionary. An empty one skips all three addresses, and each address has its
                    ' own Try, so a missing CORRESPONDENCE entry does not stop RESIDENCE and
                    ' PERMANENT_RESIDENCE from being filled.
                    If Pracownicy_data_addresses.count > 0 Then
                        '-- RESIDENCE  - adres zamieszkania
                        Try
                            ' RESIDENCE fills ZamAdres, PERMANENT_RESIDENCE fills Adres and
                            ' CORRESPONDENCE fills KorAdres. If, say, ua_street is absent, Kraj,
                            ' Wojewodztwo, Powiat and Gmina are already written, and the fields
                            ' from Ulica onward keep their prior values.
                            Pracownicy_data_addresses_residence = _JSON(0)("employeeAddresses")("RESIDENCE")
                            Historia.ZamAdres.Kraj = Pracownicy_data_addresses_residence("ua_country")
                            Historia.ZamAdres.Wojewodztwo = Pracownicy_data_addresses_residence("ua_province")
                            ' In all three addresses, Powiat, NrLokalu and Poczta are always set
                            ' to empty text; no JSON key feeds them.
                            Historia.ZamAdres.Powiat = ""
                            Historia.ZamAdres.Gmina = Pracownicy_data_addresses_residence("ua_commune")
                            Historia.ZamAdres.Ulica = Pracownicy_data_addresses_residence("ua_street")
                            Historia.ZamAdres.NrDomu = Pracownicy_data_addresses_residence("ua_home_number")
                            Historia.ZamAdres.NrLokalu = ""
                            Historia.ZamAdres.Miasto = Pracownicy_data_addresses_residence("ua_locality")
                            Historia.ZamAdres.KodPocztowy = Pracownicy_data_addresses_residence("ua_post_code")
                            Historia.ZamAdres.Poczta = ""
                        Catch ex As Exception
                            oo()
                        End Try


                        '-- PERMANENT_RESIDENCE - adres stały
                        Try
                            Pracownicy_data_addresses_PERMANENT_RESIDENCE = _JSON(0)("employeeAddresses")("PERMANENT_RESIDENCE")
                            Historia.Adres.Kraj = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_country")
                            Historia.Adres.Wojewodztwo = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_province")
                            Historia.Adres.Powiat = ""
                            Historia.Adres.Gmina = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_commune")
                            Historia.Adres.Ulica = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_street")
                            Historia.Adres.NrDomu = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_home_number")
                            Historia.Adres.NrLokalu = ""
                            Historia.Adres.Miasto = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_locality")
                            Historia.Adres.KodPocztowy = Pracownicy_data_addresses_PERMANENT_RESIDENCE("ua_post_code")
                            Historia.Adres.Poczta = ""
                        Catch ex As Exception
                            oo()
                        End Try

                        '-- CORRESPONDENCE - adres korespondencyjny
                        Try
                            Pracownicy_data_addresses_CORRESPONDENCE = _JSON(0)("employeeAddresses")("CORRESPONDENCE")
                            Historia.KorAdres.Kraj = Pracownicy_data_addresses_CORRESPONDENCE("ua_country")
                            Historia.KorAdres.Wojewodztwo = Pracownicy_data_addresses_CORRESPONDENCE("ua_province")
                            Historia.KorAdres.Powiat = ""
                            Historia.KorAdres.Gmina = Pracownicy_data_addresses_CORRESPONDENCE("ua_commune")
                            Historia.KorAdres.Ulica = Pracownicy_data_addresses_CORRESPONDENCE("ua_street")
                            Historia.KorAdres.NrDomu = Pracownicy_data_addresses_CORRESPONDENCE("ua_home_number")
                            Historia.KorAdres.NrLokalu = ""
                            Historia.KorAdres.Miasto = Pracownicy_data_addresses_CORRESPONDENCE("ua_locality")
                            Historia.KorAdres.KodPocztowy = Pracownicy_data_addresses_CORRESPONDENCE("ua_post_code")
                            Historia.KorAdres.Poczta = ""
                        Catch ex As Exception
                            oo()
                        End Try
                    End If

                Catch ex As Exception
                    oo()
                End Try


                '-- employeeBankAccounts - numer rachunku bankowego
                Try
                    Pracownicy_data_bank_accounts = _JSON(0)("employeeBankAccounts")
                Catch ex As Exception
                    oo()
                End Try

                '-- employeeContacts - kontakty do pracownika
                Try
                    Pracownicy_data_contacts = _JSON(0)("employeeContacts")
                Catch ex As Exception
                    oo()
                End Try

                '--- employeeRole
                Try
                    Pracownicy_data_role = _JSON(0)("employeeRole")
                Catch ex As Exception
                    oo()
                End Try

                '--- employeePassportUnactive
                Try
                    Pracownicy_data_passport = _JSON(0)("employeePassportUnactive")
                Catch ex As Exception
                    oo()
                End Try

                '--- Zapisuje pobrany id z HRappki pracownika do JK_ tabeli
                JK_Bibliotekax_4.Tabela_WykonajPolecenie("insert into JK_HRappka_Pracownicy ( HRappka_Pracownicy_PracownikID, HRappka_Pracownicy_DataImportu, HRappka_Pracownicy_DataModyfikacji) values (" & CLng(Pracownicy_data("usr_id")) & ",getdate(),'" & Format(CDate(Pracownicy_data("usr_last_update_time")), "yyyy-MM-dd HH:mm:ss") & "')", False, 0)


                oo()
            Else
                '-- jeżeli nie ma żadnych zmian
                oo()
            End If

            ' Both branches end here, so a filled record and an empty array both return "" and the
            ' caller cannot tell them apart by the result. The preceding insert runs outside any
            ' inner Try. A usr_id of "1234" is written unquoted as 1234, the import time comes
            ' from the server's getdate(), and the last update time is written as quoted
            ' yyyy-MM-dd HH:mm:ss text. A usr_id that CLng rejects or a time that CDate cannot
            ' parse lands in the outer Catch after the Historia fields are already filled.
            Return ""

        Catch ex As Exception

            ' PracID appears only in these error texts; the stored employee number comes from
            ' usr_id. The status message carries a "#C" prefix that the log text below leaves out.
            Form_Status_Dodaj_Opis("#CBłąd dodawania pracownika (ID pracownika HRappka: " & PracID & ") " & ex.Message, False, "", False, False)

            LOG_Zapisz_do_LOGu("Błąd dodawania pracownika (ID pracownika HRappka: " & PracID & ") " & ex.Message, "", "Ścieżka do plików LOG")

            ' Returned for every failure caught here. For example, a call made after
            ' Wylogowanie_Z_Optimy fails because CreateSession is called on a JK_OPT_Login that is
            ' Nothing.
            Return "Błąd"
        End Try
    End Function

    Public Function edytuj_pracownika(ByVal _PRE_PraId As Integer, ByVal _JSON As String, ByVal _Funkcja_Wolajaca As String, ByVal _form As Object, ByVal _KEY As String) As String


    End Function
    ''' <summary>
    ''' Checking for Nothing first lets this run more than once: a second call skips Logout and only
    ''' clears references that are already empty. After it, dodaj_pracownika fails until
    ''' JK_OPT_Login is set again.
    ''' </summary>
    Public Sub Wylogowanie_Z_Optimy(ByVal _form As Object)
        If JK_OPT_Login IsNot Nothing Then JK_OPT_Login.Logout()
        JK_OPT_Login = Nothing
        JK_OPT_Sesja = Nothing
    End Sub
End Module

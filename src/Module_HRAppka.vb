Imports System.IO
Imports System.Net

Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_LOG
Imports JK_Bibliotekax_4.Module_JK_Funkcje

Public Module Module_HRAppka
#Region "Zmienne ONLY dla tego modułu"
    ''' <summary>
    ''' Module-wide state shared by every call: the base address, the token set by Auth, the scheme
    ''' prefix sent before the token, and the last raw reply or error text.
    ''' </summary>
    Public _www As String = "https://app.hrappka.pl/", _API_KEY As String = "", _API_KEY_prefix As String = "Bearer ", _Last_Json As String = ""
#End Region
#Region "Autoryzacja"
    ''' <summary>
    ''' Returns True only when the reply held a token and it was stored in _API_KEY. Every failure
    ''' is written to the status form and the log, then reported as False.
    ''' </summary>
    Public Function Auth(_email As String, _Pass As String, _companyID As Integer) As Boolean
        Dim _state As Boolean = False 'Zwracana wartość
        ' Cleared first so that a failed login keeps no token from an earlier session. Later calls
        ' then go out without a usable key instead of an old one.
        _API_KEY = ""

        Try

            Form_Status_Dodaj_Opis("Logowanie do HRAppki...", False, "", False, False)
            LOG_Zapisz_do_LOGu("Logowanie do HRAppki...", "", "Ścieżka do plików LOG")

            ' Set up the request
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            Dim _JSON As Object = _POST_GET("api/auth", "{""email"": " & serializer.Serialize(_email.Trim) & ",""password"": " & serializer.Serialize(_Pass.Trim) & "}", True)
            ' If the login failed, _POST_GET has returned an empty ArrayList or Nothing, and this
            ' lookup throws. The Catch below turns that into a False result rather than an error
            ' for the caller.
            _API_KEY = _JSON("token")

            ' Reached only after the token lookup succeeded and _API_KEY holds the new token.
            Form_Status_Dodaj_Opis("#ZZalogowano do HRAppki.", False, "", False, False)
            LOG_Zapisz_do_LOGu("Zalogowano do HRAppki.", "", "Ścieżka do plików LOG")

            _state = True

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd logowania do HRAppki." & ex.Message, False, "", False, False)
            LOG_Zapisz_do_LOGu("Błąd logowania do HRAppki." & ex.Message, "", "Ścieżka do plików LOG")
        End Try

        ' False here means the login failed and _API_KEY is empty, because it was cleared at the
        ' start and only set after a successful lookup.
        Return (_state)
    End Function
#End Region
#Region "Metody syncronizujące API"
#Region "Contractors"
    ''' <summary>
    ''' Contractors
    ''' </summary>
    ''' <param name="_modifiedAfter">Tekst (YYYY-MM-DD) do którego daty modyfikacji po danej dacie nawiasowo włącznie (modifiedAfter >= _modifiedAfter) rozważać wystąpienia (nie ma w żyrze HRAPPKI to, że będzie to błędem, sama się ogarnie za drugim razem)</param>
    ''' <param name="_limit">Limit pobranych rekordów; max 500; </param>
    ''' <param name="_offset">Offset pobranych rekordów;   </param>
    ''' <returns>    array of objects First element (->json.data[0]) has the meta information about the request:
    '''The other elements have the selected data items.</returns>
    Public Function Contractors_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request
        Return _POST_GET("api/contractors/get", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
    ''' <summary>
    ''' Contractors PRZY POMÓCY IDs pobieramy pełne dane 'kontrahenta'
    ''' </summary>
    ''' <param name="_IDs">Contractors IDs (do pobrania pełnych danych kontraktorów i zleceniodawców);  hash with the "ids" key which value is an array of the Contractors' ids which contain the requested data to be returned</param>
    ''' <returns>    array of objects First element (->json.data[0]) has the meta information about the request:
    '''The other elements have the selected data items.</returns>
    Public Function Contractors_Get_Full_Data(_IDs As String) As Object
        ' Set up the request
        Return _POST_GET("api/contractors/get", "{""ids"": [" & _IDs & "]}", True)
    End Function
    ''' <summary>
    ''' Contractors  NOTES
    ''' </summary>
    ''' <param name="_Contractors_ID">Contractors ID</param>
    ''' <returns></returns>
    Public Function Contractors_Get_Notes(_Contractors_ID As Integer) As Object
        ' Set up the request
        Return _POST_GET("api/contractors/notes/" & _Contractors_ID, "", True)
    End Function
    ''' <summary>
    ''' DOdajemy NOTATKE 'KONTRAHENTOWI'
    ''' </summary>
    ''' <param name="_Contractors_ID">Id 'kontrahenta' dla którego dodajemy notatkę już w wypustce </param>
    ''' <param name="_Notatka">treść noitatki</param>
    ''' <returns></returns>
    Public Function Contractors_Add_Notes(_Contractors_ID As Integer, _Notatka As String) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/contractors/note/" & _Contractors_ID), HttpWebRequest)

        ' Set up the HTTP method
        httpRequest.Method = "POST"

        ' Set up the content type
        httpRequest.ContentType = "application/json"
        ' Requires a prior successful Auth, because the token is read from _API_KEY at the moment
        ' the request is built.
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""not_body"": """ & _Notatka & """}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            ' Returns the raw reply text without decoding it. Unlike _POST_GET, this method
            ' catches nothing, so network and HTTP errors reach the caller as exceptions.
            Return _outStream
        End Using

    End Function
    ''' <summary>
    ''' Contractors   TAG - >>> ZWRACA TAGI 'Kontrahenta'
    ''' </summary>
    ''' <param name="_Contractors_ID">Contractors ID</param>
    ''' <returns></returns>
    Public Function Contractors_Get_Tags(_Contractors_ID As Integer) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/contractors/tags/" & _Contractors_ID), HttpWebRequest)

        ' Set up the HTTP method
        httpRequest.Method = "GET"

        ' Set up the content type
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)
        ' A GET carries no body, so the length is fixed at zero and no request stream is opened.
        httpRequest.ContentLength = 0

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)

            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            ' Raw reply text. Exceptions from GetResponse, including HTTP error statuses,
            ' propagate to the caller.
            Return _outStream
        End Using

    End Function
    ''' <summary>
    ''' DODAJ TAG DO 'Kontrahent' Osoby
    '''  'class' parameter is for the TAG NAME (e.g. "FAKTURA BARTER"). If the given tag already exists, it will receive the new value
    '''  'tag_body 'opcjonalnie może być pusta 
    ''' </summary>
    ''' <param name="_Contractors_ID"></param>
    ''' <param name="_TAG_Name">TAG NAME (e.g. "FAKTURA BARTER"). If the given tag already exists, it will receive the new value</param>
    ''' <param name="_TAG_Text">'tag_body 'opcjonalnie może być pusta </param>
    ''' <returns></returns>
    Public Function Contractors_Add_Tags(_Contractors_ID As Integer, _TAG_Name As String, _TAG_Text As String) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/contractors/tag/" & _Contractors_ID), HttpWebRequest)

        ' Set up the HTTP method
        httpRequest.Method = "POST"

        ' Set up the content type
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""class"": """ & _TAG_Name & """,""tag_body"": """ & _TAG_Text & """}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            ' Raw reply text. Nothing is caught here, so a rejected request surfaces as a
            ' WebException in the caller.
            Return _outStream
        End Using

    End Function
#End Region
#Region "Employees"
    ''' <summary>
    ''' EDYCJA Osób na podstawie paczki JSONA - IDENTYFIKACJA WG PESEL
    ''' </summary>
    ''' <returns></returns>
    Public Function Employees_Add_Edit() As String
        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/employees/edit"), HttpWebRequest)
        ' Set up the HTTP method
        httpRequest.Method = "POST"
        ' Set up the content type
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)

        ' Set up the request body
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            Return _outStream
        End Using

    End Function
    ''' <summary>
    ''' ODCZYT Osoby
    ''' </summary>
    ''' <param name="_Employees_ID"></param>
    ''' <returns></returns>
    Public Function Employees_Get_Full_Data(_Employees_ID As Integer) As Object
        ' Set up the request
        Return _POST_GET("api/employees/get", "{""ids"": [" & _Employees_ID & "]}", True)
    End Function
    ''' <summary>
    ''' Employee - get notes 'notatki'
    ''' </summary>
    ''' <param name="_Employees_ID">employeules ID</param>
    ''' <returns></returns>
    Public Function Employees_Get_Notes(_Employees_ID As Integer) As Object
        ' Set up the request
        Return _POST_GET("api/employees/notes/" & _Employees_ID, "", True)
    End Function
    ''' <summary>
    ''' Employee - add notes 'notatka' 
    '''  We add a NOTE to the 'Kontrahent' emploeeys
    ''' </summary>
    ''' <param name="_Employees_ID"> employess ID</param>
    ''' <param name="_Notatka_Text">value of note</param>
    ''' <returns></returns>
    Public Function Employees_Add_Notes(_Employees_ID As Integer, _Notatka_Text As String) As Object
        ' Set up the request
        Return _POST_GET("api/employees/note/" & _Employees_ID, "{""not_body"": """ & _Notatka_Text & """}", True)
    End Function
    ''' <summary>
    ''' Employee -Gets tags
    '''  Zwraca dane wszystkich tagów osoby 'kontrahenta'
    ''' </summary>
    ''' <param name="_Employees_ID"> employess ID</param>
    ''' <returns></returns>
    Public Function Employees_Get_Tags(_Employees_ID As Integer) As Object
        ' Set up the request
        Return _POST_GET("api/employees/tags/" & _Employees_ID, "", True)
    End Function
    ''' <summary>
    '''Employee - Add tag
    '''      response = {
    '    "status": "SUCCESS",
    '    "message": "Tag saved: FAKTURA BARTER"
    ' }
    '''   'class' parameter is for the TAG NAME (e.g. "FAKTURA BARTER"), 'tag_body' for its value. If the given tag already exists, it will receive the new value
    ''' </summary>
    ''' <param name="_Employees_ID">employees ID</param>
    ''' <param name="_TAG_Name">TAG NAME</param>
    ''' <param name="_TAG_Text">TAG TEXT (value of tag)</param>
    ''' <returns></returns>
    Public Function Employees_Add_Tag(_Employees_ID As Integer, _TAG_Name As String, _TAG_Text As String) As Object
        ' Set up the request
        Return _POST_GET("api/employees/tag/" & _Employees_ID, "{""class"":""" & _TAG_Name & """,""tag_body"":""" & _TAG_Text & """}", True)
    End Function
#End Region
#Region "Settlements"
    ''' <summary>
    ''' Settlements [ public Add(_FromDate As String, _ToDate As String, _UTP_Data As String) _Fetch(api / settlements / add)]
    ''' Update settlement data by POSTing the given array of objects. 
    ''' </summary>
    ''' <param name="_settlementFrom">settlementFrom	body	string	HTTP 422 {field => {error_code}} YYYY-MM-DD format - settlement period body</param>
    ''' <param name="_settlementTo">          settlementTo	body	string	HTTP 422 {field => {error_code}}YYYY-MM-DD format - settlement period end</param>
    ''' <returns>
    ''' employees	body	array(length > 0)	HTTP 422 {field => {error_code}}a hash with the following data:externalId	body	string	HTTP 422 {field => {error_code}}internalId	body	integer	HTTP 422 {field => {error_code}}amount	body	double	HTTP 422 {field => {error_code}}refund	body	double	HTTP 422 {field => {error_code}}deductables	body	double	HTTP 200 
    '''</returns>
    Public Function Settlements_Add(_settlementFrom As String, _settlementTo As String, _externalId As Integer, _internalId As Integer, _amount As Double, _refund As Double, _deductable As Double) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/settlements/add"), HttpWebRequest)
        httpRequest.Method = "POST"
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("accept-charset", "utf-8")
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""settlementFrom"": """ & _settlementFrom & """,""settlementTo"": """ & _settlementTo & """,""employees"": [{""externalId"": """ & _externalId & """,""internalId"": " & _internalId & ",""amount"": " & _amount.ToString(Globalization.CultureInfo.InvariantCulture) & ",""refund"": " & _refund.ToString(Globalization.CultureInfo.InvariantCulture) & ",""deductable"": " & _deductable.ToString(Globalization.CultureInfo.InvariantCulture) & "}]}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            ' Raw reply text. A rejected request surfaces as a WebException in the caller, not as
            ' a logged message.
            Return _outStream
        End Using
    End Function
    ''' <summary>
    ''' Get settlement data.
    ''' </summary>
    ''' <param name="_settlementFrom">settlementFrom	YYYY-MM-DD format - settlement period start</param>
    ''' <param name="_settlementTo">    settlementTo	YYYY-MM-DD format - settlement period end</param>
    ''' <param name="_employeesId">     employeesIds	optional array of integers (whole batch needed) - filtering by internal employee (idEmployee) identifiers (will return settlements for exactly those idEmployees)</param>
    ''' <param name="_contractorsId">   contractorsIds	optional array of integers (whole batch needed) - filtering by internal contractor (idContractor) identifiers (will return settlements for exactly those idContractors)</param>
    ''' <returns>
    '''    array of objects -- json.data[0] contains the data about the whole process.json.data[1...n] are the settlement objects for the given employee on the given period.
    '''</returns>
    Public Function Settlements_Get(_settlementFrom As String, _settlementTo As String, Optional _employeesId As Integer = -1, Optional _contractorsId As Integer = -1) As Object
        ' Set up the request

        Return _POST_GET("api/settlements/get", "settlementFrom=" & _settlementFrom & "&settlementTo=" & _settlementTo & IIf(_employeesId > -1, "&employeesIds=[" & _employeesId & "]", "") & IIf(_contractorsId > -1, "&contractorsIds=[" & _contractorsId & "]", ""), False)
    End Function
#End Region
#Region "Requests"
    ''' <summary>
    ''' Requests LISTS  L
    ''' List all requests.
    ''' </summary>
    ''' <param name="_modifiedAfter">modifiedAfter	string	HTTP 200 {field => {error_code}} YYYY-MM-DD format - return departments modified after the given date</param>
    ''' <param name="_limit">limit	integer	HTTP 200 {field => {error_code}} positive integer - the maximum number of departments being returned (with offset option, can be used with paging.</param>
    ''' <param name="_offset">offset	integer	HTTP 200 {field => {error_code}} positive integer - the number of departments to be skipped</param>
    ''' <returns>  array of objects - first element (json.data[0]) has the meta information about the request:</returns>
    Public Function Requests_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request

        Return _POST_GET("api/requests/list", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
    ''' <summary>
    ''' Requests ADD EDIT
    ''' Add or edit a single request.
    ''' </summary>
    ''' <param name="_id">id	integer	HTTP 422 {field => {error_code}} If the given id field is set (greater then 0) edit the request with this id. If 0 a new request will be added.</param>
    Public Function Requests_Add_Edit(_id As Integer, _status As String, _number As String, _description As String, _contractor_fkey As Integer, _start_date As String, _end_date As String, _locality As String, _name As String, _short_description As String, _work_hours_from As String, _work_hours_to As String) As String


        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/requests/edit"), HttpWebRequest)
        httpRequest.Method = "POST"
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""id"": " & _id & ",""status"": """ & _status & """,""number"": """ & _number & """,""description"": """ & _description & """,""contractor_fkey"": " & _contractor_fkey & ",""start_date"": """ & _start_date & """,""end_date"": """ & _end_date & """,""locality"": """ & _locality & """,""name"": """ & _name & """,""short_description"": """ & _short_description & """,""work_hours_from"": """ & _work_hours_from & """,""work_hours_to"": """ & _work_hours_to & """}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            Return _outStream
        End Using
    End Function
    ''' <summary>
    ''' Requests EDIT POSITION 
    ''' </summary>
    ''' <param name="_request_id">request_id	integer	HTTP 422 {field => {error_code}} request primary key (parent request of the edited position)</param>
    ''' <param name="_id">                     id	integer	HTTP 200 - idRequest - If the given idRequest field is set (greater then 0) edit the request with this idRequest. If 0 a new request will be added</param>
    ''' <param name="_contractor_position_id">contractor_position_id	integer	HTTP 422 {field => {error_code}} primary key of contractor's position</param>
    Public Function Requests_Edit_Position(_request_id As Integer, _id As Integer, _contractor_position_id As Integer, _name As String, _places_count As Integer, _description As String, _requirements As String, _contract_type As String, _work_type As String, _from As String, _to As String) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/requests/edit-position"), HttpWebRequest)
        httpRequest.Method = "POST"
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""request_id"": " & _request_id & ",""id"": " & _id & ",""contractor_position_id"": " & _contractor_position_id & ",""name"": """ & _name & """,""places_count"": " & _places_count & ",""description"": """ & _description & """,""requirements"": """ & _requirements & """,""contract_type"": """ & _contract_type & """,""work_type"": """ & _work_type & """,""from"": """ & _from & """,""to"": """ & _to & """}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            Return _outStream
        End Using
    End Function

#End Region
#Region "Transports"
    ''' <summary>
    ''' 'Transports_Rides_Report'
    ''' </summary>
    ''' <returns></returns>
    Public Function Transports_Rides_Report() As Object

        ' Sent as a GET with an empty query, so the address carries no parameters. The decoded
        ' reply, Nothing or an empty ArrayList comes back as described in _POST_GET.
        Return _POST_GET("api/transports/rides-report", "", False)


    End Function
#End Region
#Region "Calendar"
    ''' <summary>
    ''' Calendar  ...Pobranie informacji absencji 'kontrahenta'  komplet API
    ''' </summary>
    ''' <param name="_usr_id">usr_id	integer or null	HTTP 200 {field => {error_code}} If given id then returns calendar for given employee</param>
    ''' <param name="_get_for_all_employees">get_for_all_employees	boolean	HTTP 200 {field => {error_code}} Method returns calendar of all firm employees (true) or just single employee (false)</param>
    ''' <param name="_modifiedAfter">modifiedAfter	string	HTTP 200 {field => {error_code}} YYYY-MM-DD format - return employees modified after the given date</param>
    ''' <param name="_start">start	string	HTTP 200 {field => {error_code}} YYYY-MM-DD format - return employees modified after the given date</param>
    ''' <param name="_end">end	string	HTTP 200 {field => {error_code}} YYYY-MM-DD format - return employees modified after the given date</param>
    ''' <param name="_type">type	integer	HTTP 200 {field => {error_code}} positive integer - the maximum number of employees being returned (with offset option, can be used with paging.</param>
    ''' <param name="_REAL">true or false optional - If true show hours from erecord. No organizations needed for get_for_all_employees</param>
    ''' <param name="_limit">limit	integer	HTTP 200 {field => {error_code}} positive integer - the maximum number of employees being returned (with offset option, can be used with paging.</param>
    ''' <param name="_offset">offset	integer	HTTP 200 {field => {error_code}} positive integer - the number of employees to be skipped</param>
    ''' <returns></returns>
    Public Function Calendar_Get_Employee_Calendar(_usr_id As Integer, _get_for_all_employees As Boolean, _modifiedAfter As String, _start As String, _end As String, _type As String, _REAL As String, _limit As Integer, _offset As Integer) As String

        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/employees/calendar"), HttpWebRequest)
        httpRequest.Method = "POST"
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""usr_id"": " & _usr_id & ",""get_for_all_employees"": " & IIf(_get_for_all_employees, "1", "0") & ",""modifiedAfter"": """ & _modifiedAfter & """,""start"": """ & _start & """,""end"": """ & _end & """,""type"": " & _type & ",""REAL"": " & _REAL & ",""limit"": " & _limit & ",""offset"": " & _offset & "}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            Return _outStream
        End Using

    End Function

    Public Function Calendar_Get_Employee_Calendar_Agregate(_modifiedAfter As String, _start As String, _end As String) As Object
        Return _POST_GET("api/employees/calendar-aggregate", "modifiedAfter=" & _modifiedAfter & "&start=" & _start & "&end=" & _end, False)
    End Function
#End Region
#Region "Apartments...."
    ''' <summary>
    ''' Paged GET. Calling with limit 500 and offsets 0, 500 and 1000 walks the list in consecutive
    ''' blocks: records 1–500, 501–1000 and 1001–1500.
    ''' </summary>
    Public Function Apartments_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request

        Return _POST_GET("api/apartments/list", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
#End Region

    Public Function Invoices_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request

        Return _POST_GET("api/invoices/list", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
    Public Function Invoices_Get_Full_Data(_number As String, _withAllocation As Boolean) As String
        ' Set up the request
        Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(JK_LastChar(_www, "/") & "api/invoices/get"), HttpWebRequest)
        httpRequest.Method = "POST"
        httpRequest.ContentType = "application/json"
        httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)


        ' Set up the request body
        Dim requestBody As Byte() = System.Text.Encoding.UTF8.GetBytes("{""ids"": ""array[" & _number & "]"",""withAllocation"": " & IIf(_withAllocation, "true", "false") & "}")
        httpRequest.ContentLength = requestBody.Length
        Using streamWriter As StreamWriter = New StreamWriter(httpRequest.GetRequestStream())
            streamWriter.BaseStream.Write(requestBody, 0, requestBody.Length)
            streamWriter.Close()
        End Using

        ' Read the response
        Using httpResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)
            Dim _outStream As String

            Using streamReader As StreamReader = New StreamReader(httpResponse.GetResponseStream())
                _outStream = streamReader.ReadToEnd()
            End Using

            Return _outStream
        End Using

    End Function
    ''' <summary>
    ''' List all CARS
    ''' </summary>
    ''' <param name="_modifiedAfter">string	HTTP 200 {field => {error_code}} YYYY-MM-DD format - return departments modified after the given date</param>
    ''' <param name="_limit">integer	HTTP 200 {field => {error_code}} positive integer - the maximum number of departments being returned (with offset option, can be used with paging.</param>
    ''' <param name="_offset">integer	HTTP 200 {field => {error_code}} positive integer - the number of departments to be skipped</param>
    ''' <returns> array of objects - first element (json.data[0]) has the meta information about the request</returns>
    Public Function Cars_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request

        Return _POST_GET("api/cars/list", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
    ''' <summary>
    ''' Employees GET (_modifiedAfter, _limit As Integer, _offset As Integer)
    ''' LISTE
    ''' </summary>
    ''' <param name="_modifiedAfter">YYYY-MM-DD format - return employees modified after the given date</param>
    ''' <param name="_limit">positive integer - the maximum number of employees being returned (with offset option, can be used with paging.</param>
    ''' <param name="_offset">positive integer - the number of employees to be skipped</param>
    ''' <returns> array of objects - first element (json.data[0]) has the meta information about the request:
    ''' The other elements are the selected employees.</returns>
    Public Function Employees_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer) As Object
        ' Set up the request

        Return _POST_GET("api/employees/get", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset, False)
    End Function
    ''' <summary>
    ''' A negative _Employees_ID (the default -1) leaves out the usr_id filter, and 0 or more adds
    ''' "&amp;usr_id=&lt;id&gt;". Paging example: limit 100 with offset 200 asks for records 201 to
    ''' 300.
    ''' </summary>
    Public Function Contracts_Get_List(_modifiedAfter As String, _limit As Integer, _offset As Integer, Optional _Employees_ID As Integer = -1) As Object
        ' Set up the request

        Return _POST_GET("api/contracts/list", "modifiedAfter=" & _modifiedAfter & "&limit=" & _limit & "&offset=" & _offset & IIf(_Employees_ID > -1, "&usr_id=" & _Employees_ID, ""), False)
    End Function
    ''' <summary>
    ''' Shared transport for most calls. Returns the decoded reply, Nothing when the reply is not
    ''' valid JSON, or an empty ArrayList when the request itself fails. It never throws, so callers
    ''' must check for both cases before indexing the result.
    ''' </summary>
    Public Function _POST_GET(_Metoda As String, _JSON As String, _Jako_Post As Boolean) As Object
        Dim _WYNIK As String
        Dim httpRequest As WebRequest
        Try
            If _Jako_Post Then
                ' POST callers send _JSON as the request body and add nothing to the address.
                httpRequest = WebRequest.Create(JK_LastChar(_www, "/") & _Metoda)
            Else
                ' GET callers pass a query string in _JSON, not JSON, e.g.
                ' "modifiedAfter=YYYY-MM-DD&limit=500&offset=0". _www already ends with "/", so
                ' this yields _www & "api/cars/list?modifiedAfter=...". With an empty _JSON the
                ' address ends in a bare "?".
                httpRequest = WebRequest.Create(_www & _Metoda & "?" & _JSON)
            End If

            'api - key_Auth
            If _Metoda <> "api/auth" Then
                httpRequest.Headers.Add("authorization", _API_KEY_prefix & _API_KEY)
            End If
            httpRequest.ContentType = "application/json"

            ' For POST, ContentLength is set before GetRequestStream is called. HttpWebRequest
            ' refuses header changes once the request stream is open, so this order must stay.
            If _Jako_Post Then
                Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(_JSON)
                httpRequest.Method = "POST"
                httpRequest.ContentLength = data.Length
                Dim stream As System.IO.Stream = httpRequest.GetRequestStream
                stream.Write(data, 0, data.Length)
                ' The body is flushed and the stream closed before GetResponse, so the whole body
                ' has been handed over when the reply is awaited.
                stream.Flush()
                stream.Close()
            Else
                httpRequest.Method = "GET"
            End If


            ' GetResponse throws a WebException for 4xx and 5xx replies. Error bodies such as HTTP
            ' 422 field errors therefore never reach the decoder and end in the Catch below.
            Using respStream = httpRequest.GetResponse.GetResponseStream
                Using StreamReader = New IO.StreamReader(respStream)
                    _WYNIK = StreamReader.ReadToEnd
                End Using
            End Using

            ' Holds the raw text of the last reply, or the exception message after a failure, for
            ' later inspection by the caller.
            _Last_Json = _WYNIK


            ' Decoding failures are logged inside dekoduj_dane and come back here as Nothing, not
            ' as an exception.
            Return dekoduj_dane(_WYNIK)
        Catch ex As Exception
            _Last_Json = ex.Message
            ' The login body carries the plain password, so for "api/auth" the logged request is
            ' masked as "***". Every other body or query string is written to the status form and
            ' the log file unchanged.
            Dim _JSON_Log As String = If(_Metoda = "api/auth", "***", _JSON)
            Form_Status_Dodaj_Opis("#CBłąd pobierania danych! (POST_GET(Metoda: " & _Metoda & ", _JSON: " & _JSON_Log & ", Jako_Post: " & _Jako_Post & "))  " & ex.Message, False, "", False, False)
            LOG_Zapisz_do_LOGu("Błąd pobierania danych! (POST_GET(Metoda: " & _Metoda & ", _JSON: " & _JSON_Log & ", Jako_Post: " & _Jako_Post & "))  " & ex.Message, "", "Ścieżka do plików LOG")
        End Try
        ' Reached only after an exception. An empty ArrayList looks the same as an empty result,
        ' so read _Last_Json to tell the two apart.
        Return (New ArrayList())
    End Function
    ''' <summary>
    ''' Dekoduje podmienione dane
    ''' </summary>
    ''' <param name="jsonText">JSON w TXT</param>
    ''' <returns>ARRAY</returns>
    Public Function dekoduj_dane(jsonText As String) As Object

        ' JavaScriptSerializer turns JSON objects into dictionaries keyed by property name, so
        ' callers read fields as obj("token"). Its default MaxJsonLength of 2,097,152 characters
        ' applies, and a longer reply throws and ends in the Catch.
        Try
            ' Make a new serializer...
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()

            Dim obj = serializer.Deserialize(Of Object)(jsonText)

            ' Now you have a dictionary that works just like regular
            ' JavaScript objects.
            Return obj
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd dekodowania danych! " & ex.Message, False, "", False, False)
            ' The whole undecodable text is written to the log between two markers, so one large
            ' reply produces an equally large log entry.
            LOG_Zapisz_do_LOGu("Błąd dekodowania danych! " & ex.Message & vbNewLine & vbNewLine & jsonText & vbNewLine & vbNewLine & "END Błąd dekodowania danych!", "", "Ścieżka do plików LOG")
        End Try

        ' Reached only when deserialization threw. An empty or whitespace-only reply also ends
        ' here rather than as an empty collection.
        Return Nothing
    End Function
#End Region
End Module

Imports System.Text
Imports System.Data.OleDb
Imports System.Globalization
Imports JK_Bibliotekax_4


''' <summary>
''' Main import form. It reads a CSV or Excel file into the shared table dt, shows it in
''' DataGridView1, and on save writes each row to the CDN tables according to the selected radio
''' button. Button1 runs a separate synchronisation against an external HR API.
''' </summary>
Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta
    ''' <summary>
    ''' Chooses Excel or CSV input for the bonus mode only. The True default is overwritten on Load
    ''' from the saved "Format pliku premii" parameter, so the setting, not this initializer,
    ''' decides.
    ''' </summary>
    Dim czy_dodatki_XLS As Boolean = True
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Importuj_Dane fills this table and Button_Zapisz_Click reads it and adds a "status" column
    ''' to it. Its column layout depends on the radio button that was checked when the file was
    ''' read.
    ''' </summary>
    Public dt As New DataTable
#Enable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Set on Load from the saved parameter. When True, a saved bonus closes the employee's latest
    ''' history row for that bonus instead of refusing a period that already has an entry.
    ''' </summary>
    Public _Importuj_Jako_Aktualizacja As Boolean = False

    ''' <summary>
    ''' Picks the dialog filter from the current mode, then imports straight after a file is
    ''' confirmed. Cancelling the dialog leaves dt and the grid as they were.
    ''' </summary>
    Private Sub Button_Plik_Click(sender As Object, e As EventArgs) Handles Button_Plik.Click
        If RadioButton_Dodatki.Checked = True Then
            If czy_dodatki_XLS = True Then
                OpenFileDialog1.Filter = "Excel 97-2003|*.xls|Excel 2007|*.xlsx"
                ' The wildcard name pre-fills the dialog's file box. Importuj_Dane treats several
                ' such wildcard names as "no file chosen".
                OpenFileDialog1.FileName = "*.xls"
            Else
                OpenFileDialog1.Filter = "Plik CSV|*.csv"
                OpenFileDialog1.FileName = "*.csv"
            End If
        Else
            OpenFileDialog1.Filter = "Plik CSV|*.csv"
            OpenFileDialog1.FileName = "*.csv"
        End If
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = OpenFileDialog1.FileName
            Importuj_Dane()
        End If
    End Sub

    ''' <summary>
    ''' Hides the progress bar on Form_Autor before showing it modally, with this form as owner.
    ''' </summary>
    Private Sub Button_Autorzy_Click(sender As Object, e As EventArgs)
        Form_Autor.ProgressBar1.Visible = False
        Form_Autor.ShowDialog(Me)

    End Sub

    ''' <summary>
    ''' End stops the process at once, without the usual form closing sequence.
    ''' </summary>
    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        End
    End Sub

    ''' <summary>
    ''' Registers the configurable parameters with their defaults, routes errors to the status bar
    ''' and log, and opens the database connection. The process ends if the connection step leaves
    ''' the form unusable.
    ''' </summary>
    Public Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Each label text also works as the key passed to Rejestr_Odczytaj elsewhere in this form.
        ' A label changed here must be changed in every read of it, or the read will look up a
        ' different entry. The arrays list the allowed choices.
        MyApp_Par_Dodatkowe.AddNew("Własne kody nieobecności", "Tak", "", {"Tak", "Nie"})
        ' Importuj_Dane reads "Dodatek 1" up to "Dodatek n" for this count. Only eight names are
        ' registered below, so a count above 8 asks for labels that are not added here.
        MyApp_Par_Dodatkowe.AddNew("Ilość dodatków (1-8)", 8, "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 1", "Nagroda sprint 1", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 2", "Nagroda sprint 2", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 3", "Nagroda sprint 3", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 4", "Nagroda release 1", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 5", "Nagroda release 2", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 6", "Nagroda release 3", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 7", "premia handlowa", "")
        MyApp_Par_Dodatkowe.AddNew("Dodatek 8", "Nagroda uznaniowa", "")
        MyApp_Par_Dodatkowe.AddNew("Czy plik premii zawiera symbol listy płac <Tak/Nie>", "Nie", "", {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Format pliku premii <CSV/XLS>", "CSV", "", {"CSV", "XLS"})
        MyApp_Par_Dodatkowe.AddNew("Importuj premie jako aktualizację <Tak/Nie>", "Tak", "", {"Tak", "Nie"})
        ' The current _www value becomes the default address. Button1_Click later writes the saved
        ' address back into _www.
        MyApp_Par_Dodatkowe.AddNew("Adres API HRAppki", _www, "")
        MyApp_Par_Dodatkowe.AddNew("Login HRAppki", "import@firma.example", "")
        MyApp_Par_Dodatkowe.AddNew("Hasło HRAppki", "<PASSWORD>", "")
        ' Both flags send reported errors to the status strip and to the log file.
        _Bledy_Do_Statusu = True
        _Bledy_Do_Logu = True

        ' Receives the form itself. The Tag test on the next step is evaluated only after this
        ' call.
        Ustal_Connection(Me, "KB;KP")


        ' Ends the application if the form's Tag is False after the connection step, so the form
        ' never opens.
        If Me.Tag = False Then End

    End Sub

    ''' <summary>
    ''' Switching mode clears the grid, because dt's columns depend on the mode. The zone selector
    ''' is shown only for working-time import, the only mode that uses it.
    ''' </summary>
    Private Sub RadioButton_Czas_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Czas.CheckedChanged
        If RadioButton_Czas.Checked = True Then
            Label_Strefa.Visible = True
            ComboBox_Strefa.Visible = True
            Wyczysc_Dane()
        End If
    End Sub

    Private Sub RadioButton_Nieobecnosci_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Nieobecnosci.CheckedChanged
        If RadioButton_Nieobecnosci.Checked = True Then
            Label_Strefa.Visible = False
            ComboBox_Strefa.Visible = False
            Wyczysc_Dane()
        End If
    End Sub

    Private Sub RadioButton_Dodatki_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Dodatki.CheckedChanged
        If RadioButton_Dodatki.Checked = True Then
            Label_Strefa.Visible = False
            ComboBox_Strefa.Visible = False
            Wyczysc_Dane()
        End If
    End Sub

    ''' <summary>
    ''' Binds the zone list and loads the two bonus settings that Importuj_Dane and
    ''' Button_Zapisz_Click rely on.
    ''' </summary>
    Private Sub JK_Import_DorreLor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        _Czy_Wersja_Demo = _Czy_Wersja_Demo

        Me.Text = "Import DorreLor z HRAPPKA [ver." & My.Application.Info.Version.ToString() & "]"
        ' ValueMember is DST_DstId, so ComboBox_Strefa.SelectedValue gives the zone id written to
        ' PGR_Strefa on save. DisplayMember shows the zone name.
        ComboBox_Strefa.DataSource = Tabela_Select("DST_DstId, DST_Nazwa", "CDN.DefinicjeStref", "", "", False)
        ComboBox_Strefa.DisplayMember = "DST_Nazwa"
        ComboBox_Strefa.ValueMember = "DST_DstId"
        DataGridView1.Rows.Clear()
        DataGridView1.Columns.Clear()
        ' Compared after trimming and upper-casing. Any value other than "XLS" selects CSV.
        czy_dodatki_XLS = (Rejestr_Odczytaj("Format pliku premii <CSV/XLS>").ToString.ToUpper.Trim = "XLS")
        ' Only "TAK", after trimming and upper-casing, turns update mode on. Every other value
        ' turns it off.
        _Importuj_Jako_Aktualizacja = (Rejestr_Odczytaj("Importuj premie jako aktualizację <Tak/Nie>").ToString.Trim.ToUpper = "TAK")
    End Sub

    ''' <summary>
    ''' Unbinding empties the grid but leaves dt's rows in place.
    ''' </summary>
    Private Sub Wyczysc_Dane()
        DataGridView1.DataSource = Nothing
    End Sub


    ''' <summary>
    ''' Rebuilds dt from the chosen file. It always starts with Lp and pracownik, then adds the
    ''' columns for the current mode and copies fields by position. Every column is String; values
    ''' are converted only when saving.
    ''' </summary>
    Private Sub Importuj_Dane()
        Dim nieobecnosc As String
        Dim lp As Integer = 0
        DataGridView1.AutoGenerateColumns = True
        DataGridView1.Columns.Clear()
        DataGridView1.DataSource = Nothing
        dt.Rows.Clear()
        dt.Columns.Clear()
        dt.Columns.Add("Lp", Type.GetType("System.String"))
        dt.Columns.Add("pracownik", Type.GetType("System.String"))

        ' Rejects an empty name and a few wildcard placeholders left over from the dialog
        ' pre-fill.
        If OpenFileDialog1.FileName <> "" And OpenFileDialog1.FileName <> "*.txt" And OpenFileDialog1.FileName <> "*.xls" And OpenFileDialog1.FileName <> "*.xlsx" And OpenFileDialog1.FileName <> "*.*" Then
            Try
                ' Working-time rows carry four fields: employee, date, start time and end time.
                If RadioButton_Czas.Checked = True Then
                    dt.Columns.Add("data", Type.GetType("System.String"))
                    dt.Columns.Add("od", Type.GetType("System.String"))
                    dt.Columns.Add("do", Type.GetType("System.String"))
                    Using MyReader As New Microsoft.VisualBasic.FileIO.  _
                        TextFieldParser(OpenFileDialog1.FileName)
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.SetDelimiters(";")
                        Dim currentRow As String()
                        ' Loop through all fields in the file.  
                        ' If any lines are corrupt, report an error and continue parsing.  
                        While Not MyReader.EndOfData
                            Try
                                ' lp is incremented before ReadFields. A malformed line therefore
                                ' still uses a number, and the Lp values then show a gap.
                                lp += 1
                                currentRow = MyReader.ReadFields()
                                ' The row is added only after ReadFields succeeds, so a malformed
                                ' line adds no row.
                                dt.Rows.Add()
                                dt.Rows(dt.Rows.Count - 1)("Lp") = lp
                                ' A line with fewer than four fields throws an exception that is
                                ' not MalformedLineException. The outer handler then stops the
                                ' whole import and the grid is never bound.
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = currentRow(0)
                                dt.Rows(dt.Rows.Count - 1)("data") = currentRow(1)
                                dt.Rows(dt.Rows.Count - 1)("od") = currentRow(2)
                                dt.Rows(dt.Rows.Count - 1)("do") = currentRow(3)
                            Catch ex As Microsoft.VisualBasic.FileIO.  _
                                    MalformedLineException
                                ' Only the label records the problem; the loop carries on with the
                                ' next line.
                                Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                            End Try
                        End While
                    End Using

                ElseIf RadioButton_Stawki.Checked = True Then
                    ' Rates rows carry employee name, code and rate. Button_Zapisz_Click reads the
                    ' rate as dr(3), the fourth column after Lp, pracownik and akronim.
                    dt.Columns.Add("akronim", Type.GetType("System.String"))
                    dt.Columns.Add("stawka", Type.GetType("System.String"))
                    Using MyReader As New Microsoft.VisualBasic.FileIO.  _
                        TextFieldParser(OpenFileDialog1.FileName, Encoding.Default)
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.SetDelimiters(";")
                        Dim currentRow As String()
                        ' Loop through all fields in the file.  
                        ' If any lines are corrupt, report an error and continue parsing.  
                        While Not MyReader.EndOfData
                            Try
                                lp += 1
                                currentRow = MyReader.ReadFields()
                                dt.Rows.Add()
                                dt.Rows(dt.Rows.Count - 1)("Lp") = lp
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = currentRow(0)
                                dt.Rows(dt.Rows.Count - 1)("akronim") = currentRow(1)
                                ' Spaces are removed so grouped numbers can be parsed later. For
                                ' example "1 234,56" is stored as "1234,56", and the save step
                                ' turns it into 1234.56.
                                dt.Rows(dt.Rows.Count - 1)("stawka") = currentRow(2).ToString.Replace(" ", "")
                            Catch ex As Microsoft.VisualBasic.FileIO.  _
                                    MalformedLineException
                                Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                            End Try
                        End While
                    End Using
                ElseIf RadioButton_Nieobecnosci.Checked = True Then
                    Label_Ostatnio.Text = "nieobecności z pliku : " & OpenFileDialog1.FileName
                    dt.Columns.Add("od", Type.GetType("System.String"))
                    dt.Columns.Add("do", Type.GetType("System.String"))
                    ' The absence type is stored by name, not code, and Button_Zapisz_Click looks
                    ' the type up again by this name.
                    dt.Columns.Add("nieobecność", Type.GetType("System.String"))
                    Using MyReader As New Microsoft.VisualBasic.FileIO.  _
                        TextFieldParser(OpenFileDialog1.FileName)
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.SetDelimiters(";")
                        Dim currentRow As String()
                        ' Loop through all fields in the file.  
                        ' If any lines are corrupt, report an error and continue parsing.  
                        While Not MyReader.EndOfData
                            Try
                                lp += 1
                                currentRow = MyReader.ReadFields()
                                dt.Rows.Add()
                                dt.Rows(dt.Rows.Count - 1)("Lp") = lp
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = currentRow(0)
                                dt.Rows(dt.Rows.Count - 1)("od") = currentRow(1)
                                dt.Rows(dt.Rows.Count - 1)("do") = currentRow(2)
                                ' Kept as the cell value when no active absence type matches the
                                ' code in the fourth field.
                                nieobecnosc = "błąd odszukania nieobecności"
                                Dim tab2 As DataTable = Nothing
                                ' With own codes on, only the first two characters of TNB_Akronim
                                ' are compared with the file code. A code "AB" then matches every
                                ' active type whose akronim starts with "AB", and the first one
                                ' ordered by TNB_Nazwa is used. Otherwise the akronim must match
                                ' exactly.
                                If Rejestr_Odczytaj("Własne kody nieobecności") = "Tak" Then
                                    tab2 = Tabela_Select("TNB_TnbId, TNB_Akronim, TNB_Nazwa", "CDN.TypNieobec", "TNB_Nieaktywny=0 and substring(TNB_Akronim,1,2)='" & currentRow(3).Replace("'", "''") & "'", "TNB_Nazwa", False)
                                Else
                                    tab2 = Tabela_Select("TNB_TnbId, TNB_Akronim, TNB_Nazwa", "CDN.TypNieobec", "TNB_Nieaktywny=0 and TNB_Akronim='" & currentRow(3).Replace("'", "''") & "'", "TNB_Nazwa", False)
                                End If
                                If tab2.Rows.Count > 0 Then
                                    nieobecnosc = tab2.Rows(0).Item("TNB_Nazwa")
                                End If
                                dt.Rows(dt.Rows.Count - 1)("nieobecność") = nieobecnosc
                            Catch ex As Microsoft.VisualBasic.FileIO.  _
                                    MalformedLineException
                                Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                            End Try
                        End While
                    End Using
                   
                Else
                    Label_Ostatnio.Text = "dodatki płacowe z pliku : " & OpenFileDialog1.FileName
                    Dim ilosc_dodatkow As Integer
                    ' Converted implicitly to Integer. A count of 0 or less creates no bonus
                    ' columns, and the period is then read from the second field.
                    ilosc_dodatkow = Rejestr_Odczytaj("Ilość dodatków (1-8)")

                    Dim czy_symbol_listy As Boolean = (Rejestr_Odczytaj("Czy plik premii zawiera symbol listy płac <Tak/Nie>").ToString.Trim.ToUpper = "TAK")
                    For i As Integer = 1 To ilosc_dodatkow
                        ' Column names look like "dod3 Nagroda sprint 3". The save step removes
                        ' the first five characters to get the pay-component name, which works
                        ' while the number is a single digit.
                        dt.Columns.Add("dod" & i & " " & Rejestr_Odczytaj("Dodatek " & i), Type.GetType("System.String"))
                    Next
                    dt.Columns.Add("okres", Type.GetType("System.String"))
                    ' "lista" is always created. It is filled only when the file is set to carry a
                    ' payroll list symbol.
                    dt.Columns.Add("lista", Type.GetType("System.String"))
                    If czy_dodatki_XLS = True Then
                        'xlsx:
                        Try
                            Dim dbtabela As New DataTable
                            Dim connectionString As String
                            ' Needs the ACE OLEDB provider installed. HDR=YES makes the first
                            ' sheet row the header, so data starts from the second row.
                            connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" &
            "Data Source=" & OpenFileDialog1.FileName & ";" &
            "Extended Properties='Excel 12.0;HDR=YES';"
                            ' The sheet must be named "premie", or the query fails and the message
                            ' box below reports the error.
                            Dim Query As String = "SELECT * FROM [premie$]"
                            Using cn As New OleDbConnection(connectionString)
                                cn.Open()
                                Dim cmd As New OleDbCommand(Query, cn)
                                Dim da As New OleDbDataAdapter(cmd)
                                da.Fill(dbtabela)
                                da.Dispose()
                                cmd.Dispose()
                            End Using
                            ' Counting restarts here because every Excel row is read in one go; no
                            ' line is skipped on error as in the CSV loops.
                            lp = 0
                            For Each dr3 As DataRow In dbtabela.Rows
                                lp += 1
                                dt.Rows.Add()
                                dt.Rows(dt.Rows.Count - 1)("Lp") = lp
                                ' Sheet columns are used by position, not by header: column 0 is
                                ' the employee, 1..n the bonus values, n+1 the period and n+2 the
                                ' list symbol.
                                dt.Rows(dt.Rows.Count - 1)("pracownik") = dr3(0)
                                Dim kolumna As Integer = 1
                                ' A VB For loop leaves its counter one past the end value. With 8
                                ' bonuses kolumna is 9 afterwards, which is the period column.
                                For kolumna = 1 To ilosc_dodatkow
                                    dt.Rows(dt.Rows.Count - 1).Item("dod" & kolumna & " " & Rejestr_Odczytaj("Dodatek " & kolumna)) = dr3(kolumna)
                                Next
                                dt.Rows(dt.Rows.Count - 1)("okres") = dr3(kolumna)
                                If czy_symbol_listy = True Then
                                    ' The list symbol follows the period, for example column 10
                                    ' when there are 8 bonuses.
                                    dt.Rows(dt.Rows.Count - 1)("lista") = dr3(kolumna + 1)
                                End If
                            Next
                            ' The save button is enabled only on this Excel path.
                            Button_Zapisz.Enabled = True
                        Catch ex As Exception
                            ' An Excel failure is shown in a message box and caught here, so the
                            ' grid is still bound below with whatever rows were read.
                            Module_Komunikat.JK_Komunikat(_Tlo.Zadnia, _Ikona.Wykrzyknik, "Błąd", ex.Message)
                        End Try

                    Else
                        'csv
                        Using MyReader As New Microsoft.VisualBasic.FileIO.  _
                        TextFieldParser(OpenFileDialog1.FileName)
                            MyReader.TextFieldType = FileIO.FieldType.Delimited
                            MyReader.SetDelimiters(";")
                            Dim currentRow As String()
                            ' Loop through all fields in the file.  
                            ' If any lines are corrupt, report an error and continue parsing.  
                            While Not MyReader.EndOfData
                                Try
                                    lp += 1
                                    currentRow = MyReader.ReadFields()
                                    dt.Rows.Add()
                                    dt.Rows(dt.Rows.Count - 1)("Lp") = lp
                                    dt.Rows(dt.Rows.Count - 1)("pracownik") = currentRow(0)
                                    Dim kolumna As Integer = 1
                                    ' Same positional layout as the Excel path: fields 1..n hold
                                    ' the bonus values, in the order of the "Dodatek" parameters.
                                    For kolumna = 1 To ilosc_dodatkow
                                        dt.Rows(dt.Rows.Count - 1).Item("dod" & kolumna & " " & Rejestr_Odczytaj("Dodatek " & kolumna)) = currentRow(kolumna)
                                    Next
                                    ' After the loop kolumna equals count + 1, so the period is
                                    ' the field right after the last bonus.
                                    dt.Rows(dt.Rows.Count - 1)("okres") = currentRow(kolumna)
                                    If czy_symbol_listy = True Then
                                        dt.Rows(dt.Rows.Count - 1)("lista") = currentRow(kolumna + 1)
                                    End If

                                Catch ex As Microsoft.VisualBasic.FileIO.  _
                                                       MalformedLineException
                                    Label_Ostatnio.Text = "nie udało się poprawnie zaimportować danych!"
                                End Try
                            End While
                        End Using

                    End If
                End If

                ' Binding happens only if nothing escaped to the outer handler. After a failure
                ' the grid keeps the DataSource = Nothing set at the start.
                DataGridView1.DataSource = dt
            Catch ex As Exception
                Label_Ostatnio.Text = "nie udało się zaimportować danych!"
            End Try
        Else
            ' Also reached when the dialog name is still one of the listed placeholders.
            Label_Ostatnio.Text = "nie wybrałeś pliku do zaimportowania!"
        End If

    End Sub

    ''' <summary>
    ''' Writes each row of dt to the database for the current mode and records the outcome in that
    ''' row's "status" column. Lookups and inserts are done row by row, so earlier rows stay saved
    ''' even if a later row throws.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' Nothing is written in demo mode.
        If JK_Czy_Demo() = False Then
            ' The status column is added only once per table build. Rebinding makes the grid
            ' generate a column for it.
            If Not TypeOf dt.Columns("status") Is DataColumn Then
                dt.Columns.Add("status")
                DataGridView1.DataSource = Nothing
                DataGridView1.DataSource = dt
            End If

            Try
                If RadioButton_Czas.Checked = True Then
                    ' An empty zone stops the working-time save before any row is touched.
                    If ComboBox_Strefa.Text <> "" Then
                        For Each dr As DataRow In dt.Rows
                            ' In name mode the file text is compared with "first name + space +
                            ' surname" built from trimmed columns; the selected and sorted column
                            ' uses surname first. In code mode PRE_Kod is compared. Only the first
                            ' matching row is used.
                            Dim dt2 As DataTable = Tabela_Select("PRE_PraId as PRE_PraId, " & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & " AS pre_Nazwisko_imie", "CDN.PracEtaty", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", "RTRIM(PRE_Kod)") & "='" & dr("pracownik").ToString.Replace("'", "''") & "'", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & "")
                            If dt2.Rows.Count > 0 Then
                                Dim praId As Integer
                                praId = dt2.Rows(0)(0)


                                Dim czasod, kom As String
                                ' Only the day of the "data" field is kept. The day record is
                                ' keyed by that midnight value.
                                czasod = Format(CDate(dr("data")), "yyyy-MM-dd") & " 00:00:00"
                                kom = ""
                                Dim czas As Date = Now
                                Dim strefa As Integer
                                strefa = ComboBox_Strefa.SelectedValue
                                ' Only the time part of "od" and "do" is used, joined to a fixed
                                ' base date, so any date part in those fields is ignored.
                                Dim godz1 As String = "1899-12-30 " & Format(CDate(dr("od")), "HH:mm:ss")
                                Dim godz2 As String = "1899-12-30 " & Format(CDate(dr("do")), "HH:mm:ss")
                                Dim dt3 As DataTable
                                ' One CDN.PracPracaDni record is kept per employee and day. It is
                                ' created with operator and station id 1 when missing, and the
                                ' return of Tabela_Insert is used as its PPR_PprId.
                                dt3 = Tabela_Select("*", "CDN.PracPracaDni", "PPR_PraId=" & praId & " and PPR_Data='" & czasod & "'", "", False)
                                Dim prDnId As Integer = 0
                                If dt3.Rows.Count = 0 Then
                                    prDnId = Tabela_Insert("CDN.PracPracaDni", "PPR_PraId, PPR_Data, PPR_OpeZalId, PPR_StaZalId, PPR_TS_Zal, PPR_OpeModId, PPR_StaModId, PPR_TS_Mod, PPR_Zrodlo", "" & praId & ",'" & czasod & "',1,1,'" & czas & "',1,1,'" & czas & "',0", "PPR_PprId", "PPR_PprId", False)
                                Else
                                    prDnId = dt3.Rows(0).Item("PPR_PprId")
                                End If
                                Dim lp As Integer = 1
                                Dim dt4 As DataTable = Tabela_Select("isnull(MAX(PGR_Lp),0) AS LP", "CDN.PracPracaDniGodz", "PGR_PprId = " & prDnId, "", False)
                                If dt4.Rows.Count > 0 Then
                                    lp = dt4.Rows(0).Item("LP") + 1
                                End If
                                ' The value order must follow the column list passed to
                                ' Tabela_Insert on the next lines: day id, line number, start,
                                ' end, zone, then fixed values.
                                kom = "" & prDnId & "," & lp & ",'" & godz1 & "','" & godz2 & "'," & strefa & ",1,1,'',1"
                                ' A message box with the assembled values appears for each matched
                                ' row before its insert.
                                Module_Komunikat.JK_Komunikat(_Tlo.Zadnia, _Ikona.Wykrzyknik, "Uwaga!", kom)
                                ' A nonzero return from Tabela_Insert counts as a successful
                                ' insert.
                                If Tabela_Insert("CDN.PracPracaDniGodz", "PGR_PprId, PGR_Lp, PGR_OdGodziny, PGR_DoGodziny, PGR_Strefa, PGR_DzlId, PGR_PrjId, PGR_Uwagi, PGR_OdbNadg", kom, "PGR_PgrId", "PGR_PgrId") <> 0 Then
                                    dr("status") = "zaimportowano"
                                Else
                                    dr("status") = "niepowodzenie!"
                                End If
                            Else
                                dr("status") = "pominięto!" & vbNewLine & "brak pracownika"
                            End If
                        Next
                    Else
                        Label_Ostatnio.Text = "nie wybrano strefy!"
                    End If
                ElseIf RadioButton_Nieobecnosci.Checked = True Then
                    ' For absences, both the employee and the absence type must resolve. Otherwise
                    ' the row is skipped with a reason.
                    For Each dr As DataRow In dt.Rows
                        Dim dt2 As DataTable = Tabela_Select("PRE_PraId as PRE_PraId, " & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & " AS pre_Nazwisko_imie", "CDN.PracEtaty", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", "RTRIM(PRE_Kod)") & "='" & dr("pracownik").ToString.Replace("'", "''") & "'", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & "")
                        If dt2.Rows.Count > 0 Then
                            Dim czasod, czasdo, com As String
                            ' Matched by the name stored while reading the file. The placeholder
                            ' written for an unmatched code finds a type only if some active type
                            ' actually has that name.
                            Dim dt3 As DataTable = Tabela_Select("TNB_TnbId, TNB_Akronim, TNB_Nazwa", "CDN.TypNieobec", "TNB_Nieaktywny=0 and TNB_Nazwa='" & dr("nieobecność").ToString.Replace("'", "''") & "'", "TNB_Nazwa", False)
                            If dt3.Rows.Count > 0 Then
                                Dim praId As Integer
                                praId = dt2.Rows(0)(0)
                                Dim czas = Now
                                Dim nbTnbId As Integer = dt3.Rows(0).Item("TNB_TnbId")
                                ' Both ends are cut to midnight of their day. The same day-start
                                ' values are also built again for the second pair of procedure
                                ' arguments.
                                czasod = Format(CDate(dr("od")), "yyyy-MM-dd") & " 00:00:00"
                                czasdo = Format(CDate(dr("do")), "yyyy-MM-dd") & " 00:00:00"
                                Dim czasodt, czasdot As String
                                czasodt = Format(CDate(dr("od")), "yyyy-MM-dd") & " 00:00:00"
                                czasdot = Format(CDate(dr("do")), "yyyy-MM-dd") & " 00:00:00"
                                Dim typ1Minuty As Integer = 1
                                Dim OdbiorUrlopu As Integer = 1
                                ' Positional arguments to CDN.PracModyfikujNieobecnosc, with the
                                ' current time and a fixed description text. Their order must
                                ' follow the procedure's parameter list.
                                com = "exec CDN.PracModyfikujNieobecnosc   " & praId & ",'" & czas & "',NULL," & nbTnbId & ",'" & czasod & "','" & czasdo & "','Zapis powstał przy użyciu Import DorreLor',22,'" & czasodt & "','" & czasdot & "','',"  & typ1Minuty & "," & OdbiorUrlopu
                                Module_Komunikat.JK_Komunikat(_Tlo.Zadnia, _Ikona.Wykrzyknik, "Uwaga!", com)
                                ' Tabela_WykonajPolecenie_Message runs the call, and its result,
                                ' one of the two texts passed to it, becomes the row status.
                                dr("status") = Tabela_WykonajPolecenie_Message(com, False, "zaimportowano", "niepowodzenie!")
                            Else
                                dr("status") = "pominięto!" & vbNewLine & "brak nieobecności"
                            End If
                        Else
                            dr("status") = "pominięto!" & vbNewLine & "brak pracownika"
                        End If
                    Next
                ElseIf RadioButton_Stawki.Checked = True Then
                    For Each dr As DataRow In dt.Rows
                        ' Name mode matches the pracownik field and code mode matches the akronim
                        ' field. TOP (1) with PRE_PreId DESC picks the employee's highest
                        ' PRE_PreId record.
                        Dim pra1 As DataTable = Tabela_Select("TOP (1) PRE_PreId", "CDN.PracEtaty", IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & "='" & IIf(RB_Nazwisko.Checked, dr("pracownik"), dr("akronim")).ToString.Replace("'", "''") & "'", "PRE_PreId DESC")
                        If pra1.Rows.Count > 0 Then
                            Dim stawka As String = ""
                            ' dr(3) is the stawka column. The comma becomes a point so
                            ' Liczba_SQL's invariant parse accepts it, and an unparsable rate
                            ' marks the row as failed without touching the database.
                            If Not Liczba_SQL(dr(3).ToString.Replace(",", "."), stawka) Then
                                dr("status") = "niepowodzenie!"
                            Else
                                Dim komenda As String = "update TOP (1) cdn.pracetaty set PRE_ETAStawka = " & stawka & " where pre_preid = " & pra1.Rows(0)("PRE_PreId")
                                ' Only a result of 1 from Tabela_WykonajPolecenie counts as
                                ' success. Any other result is reported with the same text as a
                                ' missing employee.
                                If Tabela_WykonajPolecenie(komenda) = 1 Then
                                    dr("status") = "zaimportowano"
                                Else
                                    dr("status") = "pominięto!" & vbNewLine & "brak pracownika"
                                End If
                            End If
                        Else
                            dr("status") = "pominięto!" & vbNewLine & "brak pracownika"
                        End If
                    Next
                Else
                    ' The column lists fix the order that dod_zap and dodh_zap must follow below.
                    ' A column added here needs a value at the same position there.
                    Dim dod_kol As String = "DOD_PraId	,DOD_Nazwa	,DOD_RdzId	,DOD_Rodzaj	"
                    Dim dodh_kol As String = "DOH_DodId, DOH_TwpId, DOH_ListaPlacSymbol, DOH_Nazwa, DOH_OkresOd, DOH_OkresDo, DOH_WaznyOd, DOH_WaznyDo, DOH_Wartosc1, DOH_Wartosc2, DOH_PozyczkaNr, DOH_Opis, DOH_OpeZalId, DOH_StaZalId, DOH_TS_Zal, DOH_OpeModId, DOH_StaModId, DOH_TS_Mod, DOH_OpeModKod, DOH_OpeModNazwisko, DOH_OpeZalKod, DOH_OpeZalNazwisko"

                    Dim dod_zap As String = ""
                    Dim dodh_zap As String = ""
                    ' Read again here, so a setting changed after the file was read still takes
                    ' effect on save.
                    Dim czy_symbol_listy As Boolean = (Rejestr_Odczytaj("Czy plik premii zawiera symbol listy płac <Tak/Nie>").ToString.Trim.ToUpper = "TAK")

                    For Each dr As DataRow In dt.Rows
                        ' One status per file row, built up across all its bonus columns. Once a
                        ' column sets "niepowodzenie", later successful columns write that same
                        ' text, so the row keeps showing the failure.
                        Dim pom_status As String = "zaimportowano"
                        Dim dt2 As DataTable = Tabela_Select("PRE_PraId as PRE_PraId, " & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & " AS pre_Nazwisko_imie", "CDN.PracEtaty", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Imie1) + ' ' + RTRIM(PRE_Nazwisko)", "RTRIM(PRE_Kod)") & "='" & dr("pracownik").ToString.Replace("'", "''") & "'", "" & IIf(RB_Nazwisko.Checked, "RTRIM(PRE_Nazwisko) + ' ' + RTRIM(PRE_Imie1)", "RTRIM(PRE_Kod)") & "")
                        If dt2.Rows.Count > 0 Then 'znaleziono pracownika
                            For Each column As DataColumn In dt.Columns
                                ' Skips the fixed columns by their leading letters, leaving only
                                ' the "dodN ..." bonus columns. The case-insensitive prefix test
                                ' also covers "status" and "lista".
                                If UCase(Mid(column.ColumnName, 1, 2)) <> UCase("LP") And UCase(Mid(column.ColumnName, 1, 9)) <> UCase("Pracownik") And UCase(Mid(column.ColumnName, 1, 5)) <> UCase("Okres") And UCase(Mid(column.ColumnName, 1, 6)) <> UCase("Status") And UCase(Mid(column.ColumnName, 1, 6)) <> UCase("Lista") Then
                                    ' Mid from position 6 removes the "dodN " prefix. "dod3
                                    ' Nagroda sprint 3" gives "Nagroda sprint 3", which must equal
                                    ' a CDN.TypWyplata name.
                                    Dim dt3 As DataTable = Tabela_Select("TWP_TwpId, TWP_Nazwa", "CDN.TypWyplata", "TWP_Nazwa='" & Mid(column.ColumnName, 6) & "'", "", False)
                                    If dt3.Rows.Count > 0 Then

                                        Dim waznydo As String
                                        ' Values for CDN.Dodatki in dod_kol order: employee id,
                                        ' pay-component name, NULL and 0.
                                        dod_zap = dt2.Rows(0)("PRE_PraId") & ",'" & dt3.Rows(0)("TWP_Nazwa") & "',NULL,0"

                                        If _Importuj_Jako_Aktualizacja = False Then
                                            ' The period text is read by position. Characters 4–7
                                            ' are the year and 1–2 the month, so it must look like
                                            ' MM?YYYY with any separator. The result is the first
                                            ' day of that month.
                                            Dim poczatek_okresu As String = Mid(dr("okres"), 4, 4) & "-" & Mid(dr("okres"), 1, 2) & "-01"
                                            ' Adding a month and going back one day gives the
                                            ' month's last day, so month lengths and leap years
                                            ' come out right.
                                            Dim koniec_okresu As Date = CDate(poczatek_okresu).AddMonths(1).AddDays(-1)
                                            waznydo = Format(koniec_okresu, "yyyy-MM-dd")
                                            ' The period is refused only when a history row for
                                            ' this employee and component has exactly this
                                            ' first-day and last-day validity.
                                            Dim dt4 As DataTable = Tabela_Select("*", "CDN.Dodatki INNER JOIN CDN.DodatkiHist ON CDN.Dodatki.DOD_DodId = CDN.DodatkiHist.DOH_DodId", "(CDN.Dodatki.DOD_PraId =" & dt2.Rows(0)("PRE_PraId") & ") AND (CDN.Dodatki.DOD_Nazwa = '" & dt3.Rows(0)("TWP_Nazwa") & "') AND (CDN.DodatkiHist.DOH_WaznyOd = CONVERT(DATETIME, '" & Mid(dr("okres"), 4, 4) & "-" & Mid(dr("okres"), 1, 2) & "-01 00:00:00', 102)) AND (CDN.DodatkiHist.DOH_WaznyDo = CONVERT(DATETIME, '" & waznydo & " 00:00:00', 102))")
                                            If dt4.Rows.Count = 0 Then 'nie znaleziono premii
                                                Dim wartosc As String = dr(column.ColumnName).ToString
                                                Dim wartoscSql As String = ""
                                                Dim poprawnaWartosc As Boolean = Liczba_SQL(wartosc, wartoscSql)
                                                ' An invalid value skips the insert and yields 0,
                                                ' which sends the row to the failure branch.
                                                Dim dodid_nowy As Integer = If(poprawnaWartosc, Tabela_Insert("CDN.Dodatki", dod_kol, dod_zap, "DOD_DodId", "DOD_DodId"), 0)
                                                If dodid_nowy <> 0 Then
                                                    poczatek_okresu = Mid(dr("okres"), 4, 4) & "-" & Mid(dr("okres"), 1, 2) & "-01"
                                                    koniec_okresu = CDate(poczatek_okresu).AddMonths(1).AddDays(-1)
                                                    waznydo = Format(koniec_okresu, "yyyy-MM-dd")
                                                    ' Kept as the literal text NULL so it drops straight
                                                    ' into the SQL value list when there is no symbol or
                                                    ' no match.
                                                    Dim id_listy As Object = "NULL"
                                                    If czy_symbol_listy = True Then
                                                        ' The list symbol is looked up among
                                                        ' CDN.DokDefinicje rows with DDf_Klasa = 600. An
                                                        ' unknown symbol leaves NULL.
                                                        Dim dt6 As DataTable = Tabela_Select("DDf_DDfID", "CDN.DokDefinicje", "(DDf_Klasa = 600) AND (DDf_Symbol = '" & dr("lista").ToString.Replace("'", "''") & "')")
                                                        If dt6.Rows.Count > 0 Then
                                                            id_listy = dt6.Rows(0)("DDf_DDfID")
                                                        End If
                                                    End If
                                                    ' The new history row spans a very wide
                                                    ' OkresOd–OkresDo range, while WaznyOd–WaznyDo is
                                                    ' the file's month. Audit columns get operator and
                                                    ' station 1 and the current time.
                                                    dodh_zap = dodid_nowy & "," & dt3.Rows(0)("TWP_TwpId") & "," & id_listy & ",'" & dt3.Rows(0)("TWP_Nazwa") & "','1900-01-01 00:00:00','2999-12-31 00:00:00','" & Mid(dr("okres"), 4, 4) & "-" & Mid(dr("okres"), 1, 2) & "-01 00:00:00','" & waznydo & " 00:00:00'," & wartoscSql & ",0,'','',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','ADMIN','Administrator','ADMIN','Administrator'"
                                                    ' AndAlso skips the insert when the value did not
                                                    ' parse.
                                                    If poprawnaWartosc AndAlso Tabela_Insert("CDN.DodatkiHist", dodh_kol, dodh_zap, " DOH_DohId", " DOH_DohId") <> 0 Then
                                                        dr("status") = pom_status
                                                    Else
                                                        pom_status = "niepowodzenie"
                                                        dr("status") = pom_status
                                                    End If
                                                Else
                                                    pom_status = "niepowodzenie"
                                                    dr("status") = pom_status
                                                End If
                                            Else 'istnieje premia na ten okres - sprawdzic czy dodac historię
                                                ' The "zaimportowano" text is dropped and the
                                                ' message for this component is appended, so one row
                                                ' can list several components already present in the
                                                ' period.
                                                pom_status = Replace(pom_status, "zaimportowano", "") & IIf(pom_status.Trim <> "", vbNewLine, "") & "isnieje premia : " & Mid(column.ColumnName, 6) & vbNewLine & "w tym okresie"
                                                dr("status") = pom_status
                                            End If
                                        Else


                                            ' Update mode takes the employee's most recent history
                                            ' row for this component, by highest DOH_DohId,
                                            ' whatever its period.
                                            Dim dt4 As DataTable = Tabela_Select(" top(1) *", "CDN.Dodatki INNER JOIN CDN.DodatkiHist ON CDN.Dodatki.DOD_DodId = CDN.DodatkiHist.DOH_DodId", "(CDN.Dodatki.DOD_PraId =" & dt2.Rows(0)("PRE_PraId") & ") AND (CDN.Dodatki.DOD_Nazwa = '" & dt3.Rows(0)("TWP_Nazwa") & "') ", "DOH_DohId DESC")

                                            Dim id_listy As Object = "NULL"
                                            Dim wartosc As String = dr(column.ColumnName).ToString
                                            Dim wartoscSql As String = ""
                                            Dim poprawnaWartosc As Boolean = Liczba_SQL(wartosc, wartoscSql)
                                            Dim waznyod As String
                                            Dim poczatek_okresu As String
                                            poczatek_okresu = Mid(dr("okres"), 4, 4) & "-" & Mid(dr("okres"), 1, 2) & "-01"
                                            Dim koniec_okresu As Date = CDate(poczatek_okresu).AddMonths(1).AddDays(-1)
                                            waznydo = Format(koniec_okresu, "yyyy-MM-dd")
                                            ' A component the employee does not have yet gets this
                                            ' early OkresOd. An existing one gets the period start
                                            ' instead, so the ranges follow each other.
                                            waznyod = "1900-01-01"
                                            Dim DOH_DohId As Integer = -1
                                            Dim dodid_nowy As Integer

                                            If dt4.Rows.Count <> 0 Then 'istnieje premia - sprawdzic czy znalezione jest aktualne
                                                ' The existing CDN.Dodatki id is reused, so the new
                                                ' history row joins the same component.
                                                dodid_nowy = dt4.Rows(0)("DOD_DodID")

                                                waznyod = poczatek_okresu
                                                DOH_DohId = dt4.Rows(0)("DOH_DohId")
                                                Dim dodzap As String
                                                ' The previous row's OkresDo becomes the day before
                                                ' the new period starts, for example the last day of
                                                ' the prior month. The update runs only when the new
                                                ' value parsed.
                                                dodzap = "update CDN.DodatkiHist set DOH_OkresDo = '" & Format(CDate(waznyod).AddDays(-1), "yyyy-MM-dd") & "' where DOH_DohId = " & DOH_DohId
                                                If poprawnaWartosc Then Tabela_WykonajPolecenie(dodzap)
                                                Module_JK_Funkcje.oo()
                                            Else 'NIE znaleziono - dodaj dodatek 
                                                ' A new CDN.Dodatki row is inserted only for a valid
                                                ' value. Otherwise dodid_nowy is 0.
                                                dodid_nowy = If(poprawnaWartosc, Tabela_Insert("CDN.Dodatki", dod_kol, dod_zap, "DOD_DodId", "DOD_DodId"), 0)

                                                If dodid_nowy = 0 Then
                                                    pom_status = "niepowodzenie"
                                                    dr("status") = pom_status
                                                End If
                                            End If
                                            If czy_symbol_listy = True Then
                                                Dim dt6 As DataTable = Tabela_Select("DDf_DDfID", "CDN.DokDefinicje", "(DDf_Klasa = 600) AND (DDf_Symbol = '" & dr("lista").ToString.Replace("'", "''") & "')")
                                                If dt6.Rows.Count > 0 Then
                                                    id_listy = dt6.Rows(0)("DDf_DDfID")
                                                End If
                                            End If
                                            ' Same layout as the insert-mode history row, but
                                            ' OkresOd is waznyod and the month bounds come from
                                            ' the file's period.
                                            dodh_zap = dodid_nowy & "," & dt3.Rows(0)("TWP_TwpId") & "," & id_listy & ",'" & dt3.Rows(0)("TWP_Nazwa") & "','" & waznyod & " 00:00:00','" & "2999-12-31 00:00:00','" & poczatek_okresu & " 00:00:00','" & Format(koniec_okresu, "yyyy-MM-dd") & " 00:00:00'," & wartoscSql & ",0,'','',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "',1,1,'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','ADMIN','Administrator','ADMIN','Administrator'"


                                            ' The status becomes pom_status only if the value
                                            ' parsed and the history insert returned nonzero.
                                            If poprawnaWartosc AndAlso Tabela_Insert("CDN.DodatkiHist", dodh_kol, dodh_zap, " DOH_DohId", " DOH_DohId") <> 0 Then
                                                dr("status") = pom_status
                                            Else
                                                pom_status = "niepowodzenie"
                                                dr("status") = pom_status
                                            End If
                                        End If
                                    Else
                                        ' The component name has no match in CDN.TypWyplata. The
                                        ' missing name is added to the row's accumulated status.
                                        pom_status = Replace(pom_status, "zaimportowano", "") & vbNewLine & "brak dodatku : " & Mid(column.ColumnName, 6)
                                        dr("status") = pom_status
                                    End If
                                End If
                            Next

                        Else
                            ' With no employee match, none of the row's bonus columns is
                            ' processed.
                            dr("status") = "pominięto!" & vbNewLine & "brak pracownika"
                        End If
                    Next
                End If


                DataGridView1.DataSource = dt

            Catch ex As Exception
                ' Rows already handled keep their status; the exception message is appended to the
                ' label.
                Label_Ostatnio.Text = "nie udało się zapisać danych! " & ex.Message
            End Try
            If TypeOf dt.Columns("status") Is DataColumn Then
                dt.Columns("status").Dispose()
                DataGridView1.DataSource = dt
            End If
            ' Status texts can contain line breaks, so each row is resized to show every line.
            For Each row As DataGridViewRow In DataGridView1.Rows
                DataGridView1.AutoResizeRow(row.Index, DataGridViewAutoSizeRowMode.AllCells)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Turns a value into a number literal for SQL text. The parse uses the invariant culture, so
    ''' the result always has a point as decimal separator. Returns False and leaves wynik unchanged
    ''' when the value does not parse.
    ''' </summary>
    Private Function Liczba_SQL(wartosc As Object, ByRef wynik As String) As Boolean
        Dim liczba As Decimal
        ' NumberStyles.Float allows surrounding spaces, a sign, a decimal point and an exponent,
        ' but no thousands separators. "12.50" gives "12.50", "1e3" gives "1000", and "12,5" or an
        ' empty value fails.
        If Decimal.TryParse(Convert.ToString(wartosc), NumberStyles.Float, CultureInfo.InvariantCulture, liczba) Then
            wynik = liczba.ToString(CultureInfo.InvariantCulture)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks whether the given range overlaps any of the six hour ranges in each row of pom_czas.
    ''' Each range goes to the CDN.CzasPracyWNocy function, and any positive result sets the flag.
    ''' </summary>
    Private Function czy_pokrywa_inne(pom_czas As DataTable, czasod As String, czasdo As String) As Boolean
        Dim czaspracy1 As Object
        Dim czaspracy2 As Object
        Dim czaspracy3 As Object
        Dim czaspracy4 As Object
        Dim czaspracy5 As Object
        Dim czaspracy6 As Object
        Dim czy_jest_wiecej As Boolean = False
        For Each dr As DataRow In pom_czas.Rows
            ' Each pair PPR_OdGodziny_n/PPR_DoGodziny_n is given only its time part, joined to the
            ' same fixed base date used when saving working time.
            czaspracy1 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_1"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_1"), "HH:mm:ss") & "')")
            czaspracy2 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_2"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_2"), "HH:mm:ss") & "')")
            czaspracy3 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_3"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_3"), "HH:mm:ss") & "')")
            czaspracy4 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_4"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_4"), "HH:mm:ss") & "')")
            czaspracy5 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_5"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_5"), "HH:mm:ss") & "')")
            czaspracy6 = Tabela_WykonajPolecenie("select [CDN].[CzasPracyWNocy](2,'" & czasod & "','" & czasdo & "','1899-12-30 " & Format(dr("PPR_OdGodziny_6"), "HH:mm:ss") & "','1899-12-30 " & Format(dr("PPR_DoGodziny_6"), "HH:mm:ss") & "')")
            ' The loop runs over every row without stopping early, and a later row never clears
            ' the flag once set.
            If czaspracy1 > 0 Or czaspracy2 > 0 Or czaspracy3 > 0 Or czaspracy4 > 0 Or czaspracy5 > 0 Or czaspracy6 > 0 Then
                czy_jest_wiecej = True
            End If
        Next

        Return czy_jest_wiecej

    End Function


    ''' <summary>
    ''' Like the other mode switches, it hides the zone selector and clears the grid.
    ''' </summary>
    Private Sub RadioButton_Stawki_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Stawki.CheckedChanged
        If RadioButton_Stawki.Checked = True Then
            Label_Strefa.Visible = False
            ComboBox_Strefa.Visible = False
            Wyczysc_Dane()
        End If
    End Sub

    ''' <summary>
    ''' Synchronises employees and contracts from the external HR API: sign in to the API, fetch
    ''' employees, sign in to the database, add missing employees, then record new or changed
    ''' contracts. Progress goes both to the status strip and to the log.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Form_Status_Dodaj_Opis("Start importu danych...")
        LOG_Zapisz_do_LOGu("Start importu danych...")
        Try
            ' The saved address goes through JK_LastChar with "/" and is stored in _www, the same
            ' field the constructor used as the address default.
            _www = JK_LastChar(Rejestr_Odczytaj("Adres API HRAppki"), "/")

            ' Everything below runs only when Auth succeeds. Otherwise the last JSON response is
            ' reported as the login error.
            If Auth(Rejestr_Odczytaj("Login HRAppki"), Rejestr_Odczytaj("Hasło HRAppki"), 1) = True Then
                _Last_Json = _Last_Json
                Dim employees_List = Employees_Get_List("2020-07-10 10:00:00", 1000, 0)
                _Last_Json = _Last_Json
                If Not IsNothing(employees_List) Then
                    ' Contracts already recorded are loaded once, before the loop. Rows inserted
                    ' during this run are not in this table, so the duplicate check below sees
                    ' only earlier runs.
                    Dim tablica As DataTable = Tabela_Select("*", "JK_HRappka_Umowy", "", "HRappka_Umowy_ID desc", False)
                    ' The employee loop runs only after this automatic login succeeds, and
                    ' Wylogowanie_Z_Optimy follows the loop.
                    If JK_CDN_LogowanieAutomatyczne("KB;DorreLor") Then
                        For Each pracownik As Object In employees_List("employees")
                            Dim id As Integer = pracownik("id")
                            Settlements_Get("2020-08-10", "2020-08-10", id, -1)
                            _Last_Json = _Last_Json
                            Contractors_Get_List("2020-08-11 10:00:00", 1000, 0)
                            _Last_Json = _Last_Json
                            Module_JK_Funkcje.oo()
                            ' Employees already in the JK_HRappka_Pracownicy mapping table take
                            ' the edit branch. The others are checked against CDN.Pracidx.
                            Dim dt2 As DataTable = Tabela_Select("HRappka_Pracownicy_ID, HRappka_Pracownicy_PracownikID, HRappka_Pracownicy_DataImportu, HRappka_Pracownicy_DataModyfikacji", "JK_HRappka_Pracownicy", "HRappka_Pracownicy_PracownikID = " & id, "")
                            If dt2.Rows.Count = 0 Then
                                Try
                                    ' The remote employee id is compared as text with PRI_Kod, so
                                    ' an employee whose code equals that id counts as already
                                    ' present.
                                    Dim ocdn As DataTable = Tabela_Select("PRI_PraId, PRI_Kod", "cdn.Pracidx", "PRI_Kod = '" & id & "'", "")
                                    If ocdn.Rows.Count = 0 Then
                                        Form_Status_Dodaj_Opis("Dodaję pracownika (ID pracownika HRappka: " & id & ") do Optimy...")
                                        LOG_Zapisz_do_LOGu("Dodaję pracownika (ID pracownika HRappka: " & id & ") do Optimy...")
                                        Dim employee_Full_Data = Employees_Get_Full_Data(id)
                                        _Last_Json = _Last_Json
                                        If Not IsNothing(employee_Full_Data) Then
                                            ' An empty string from dodaj_pracownika counts as
                                            ' success. Any other return adds no success message.
                                            If dodaj_pracownika(id, employee_Full_Data) = "" Then
                                                Form_Status_Dodaj_Opis("#ZDodano pracownika (ID pracownika HRappka: " & id & ") do Optimy.")
                                                LOG_Zapisz_do_LOGu("Dodano pracownika (ID pracownika HRappka: " & id & ") do Optimy.")
                                            End If
                                        Else
                                            Module_JK_Funkcje.oo()
                                            Form_Status_Dodaj_Opis("#CBłąd pobrania pełnych danych pracownika (ID pracownika HRappka: " & id & ") z HRAppki!")
                                            LOG_Zapisz_do_LOGu("Błąd pobrania pełnych danych pracownika (ID pracownika HRappka: " & id & ") z HRAppki!")
                                            ' An id of -1 marks this employee as failed, which
                                            ' skips the contract step below.
                                            id = -1
                                        End If
                                        Contractors_Get_Notes(id)
                                        _Last_Json = _Last_Json
                                        Module_JK_Funkcje.oo()
                                    Else
                                        Form_Status_Dodaj_Opis("#SPracownik (ID pracownika HRappka: " & id & ") już w Optimie.")
                                        LOG_Zapisz_do_LOGu("SPracownik (ID pracownika HRappka: " & id & ") już w Optimie.")
                                    End If

                                Catch ex As Exception
                                    Form_Status_Dodaj_Opis("#CBłąd dodawania pracownika (ID pracownika HRappka: " & id & ") " & ex.Message)
                                    LOG_Zapisz_do_LOGu("Błąd dodawania pracownika (ID pracownika HRappka: " & id & ") " & ex.Message)
                                    id = -1
                                End Try
                            Else
                                Try
                                    Module_JK_Funkcje.oo()
                                Catch ex As Exception
                                    Form_Status_Dodaj_Opis("#CBłąd edycji pracownika! (ID pracownika HRappka: " & id & ") " & ex.Message)
                                    LOG_Zapisz_do_LOGu("Błąd edycji pracownika! (ID pracownika HRappka: " & id & ") " & ex.Message)
                                    id = -1
                                End Try
                            End If
                            ' Contracts are handled only for employees that were found or added
                            ' without an error.
                            If id > -1 Then
                                Dim contracts_List = Contracts_Get_List("2020-06-15 00:00:00", 10000, 0, id)
                                _Last_Json = _Last_Json
                                Module_JK_Funkcje.oo()
                                If Not IsNothing(contracts_List) Then

                                    For Each umowa In contracts_List("contracts")
                                        ' A contract is skipped when a record with the same cuc_id
                                        ' has a stored modification time at or after the remote
                                        ' cuc_last_update_time. A new or newer contract gets a
                                        ' fresh record.
                                        Dim drID() As DataRow = tablica.Select("HRappka_Umowy_UmowaID = " & umowa("cuc_id") & " and HRappka_Umowy_DataModyfikacji >= '" & Format(CDate(umowa("cuc_last_update_time")), "yyyy-MM-dd HH:mm:ss") & "'")
                                        If drID.Length = 0 Then
                                            _Last_Json = _Last_Json
                                            ' The import time comes from the server's getdate().
                                            ' The stored modification time is the remote timestamp
                                            ' in the same format used by the Select filter above.
                                            Tabela_WykonajPolecenie("insert into JK_HRappka_Umowy (HRappka_Umowy_UmowaID,HRappka_Umowy_DataImportu,HRappka_Umowy_DataModyfikacji) values (" & umowa("cuc_id") & ",getdate(),'" & Format(CDate(umowa("cuc_last_update_time")), "yyyy-MM-dd HH:mm:ss") & "')")
                                            Form_Status_Dodaj_Opis("Dodano umowę (cuc_id: " & umowa("cuc_id") & " cuc_number: " & umowa("cuc_number") & ") dla pracownika (id: " & pracownik("id") & ") " & pracownik("name") & " do Optimy pod numerem: ")
                                        Else
                                            ' The date of the earlier import is taken from the
                                            ' first matching record.
                                            Form_Status_Dodaj_Opis("#SPomijam umowę (cuc_id: " & umowa("cuc_id") & " cuc_number: " & umowa("cuc_number") & ") dla pracownika (id: " & pracownik("id") & ") " & pracownik("name") & " - była zaimportowana dnia: " & Format(drID(0)("HRappka_Umowy_DataImportu"), "yyyy-MM-dd HH:mm:ss"), False, "", False)
                                        End If
                                    Next
                                End If
                            End If

                        Next
                        Wylogowanie_Z_Optimy(Me)
                    End If


                End If


            Else
                Form_Status_Dodaj_Opis("#CBłąd logowania! Last_Json: " & _Last_Json)
                LOG_Zapisz_do_LOGu("Błąd logowania! Last_Json: " & _Last_Json)
            End If
        Catch ex As Exception
            ' An unexpected error also logs out of the database, so the session is closed even
            ' when the loop stops early.
            Module_JK_Funkcje.oo()
            Wylogowanie_Z_Optimy(Me)
            Form_Status_Dodaj_Opis("#CBłąd importu danych! " & ex.Message)
            LOG_Zapisz_do_LOGu("Błąd importu danych! " & ex.Message)
        End Try
        ' The closing message depends on the error and warning counters gathered during the run;
        ' each of the four combinations has its own text.
        If Form_Status_Bledow > 0 Then
            If Form_Status_Ostrzezen > 0 Then
                Form_Status_Dodaj_Opis("#CKoniec importu (są ostrzeżenia i błędy!)")
                LOG_Zapisz_do_LOGu("Koniec importu (są ostrzeżenia i błędy!)")
            Else
                Form_Status_Dodaj_Opis("#CKoniec importu (są błędy!)")
                LOG_Zapisz_do_LOGu("Koniec importu (są błędy!)")
            End If
        Else
            If Form_Status_Ostrzezen > 0 Then
                Form_Status_Dodaj_Opis("#PKoniec importu (są ostrzeżenia!)")
                LOG_Zapisz_do_LOGu("Koniec importu (są ostrzeżenia!)")
            Else
                Form_Status_Dodaj_Opis("#ZKoniec importu.")
                LOG_Zapisz_do_LOGu("Koniec importu.")
            End If
        End If
    End Sub




End Class

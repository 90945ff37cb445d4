''' <summary>Start, opcje, wybór rodzaju importu i zamknięcie programu.</summary>
Public Class TestyProgramu

    ''' <summary>
    ''' Checks the window title, the connection flag and the zone list loaded from the database on
    ''' start.
    ''' </summary>
    <Fact>
    Public Sub Start_otwiera_okno_ze_strefami_z_bazy()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               ' The title starts with fixed text followed by the version in
                               ' brackets.
                               Assert.StartsWith("Import DorreLor z HRAPPKA [ver.", okno.Text)
                               ' Tag True is the successful counterpart of the False set on a
                               ' failed connection.
                               Assert.True(CBool(okno.Tag))
                               ' The items are DataRowView objects, so the list is bound to a data
                               ' table, and the zone names are read from DST_Nazwa.
                               Dim strefy = okno.ComboBox_Strefa.Items.Cast(Of DataRowView).Select(Function(w) w("DST_Nazwa").ToString())
                               Assert.Equal({"Czas pracy podstawowy", "Nadgodziny", "Praca w nocy"}, strefy)
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub Opcje_pokazuja_wszystkie_parametry_i_zapisuja_zmiany()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno("Format pliku premii <CSV/XLS>", "CSV")
                               Dim nazwy As String() = Nothing
                               ' The first action clicks the options button. The second receives
                               ' the options form that opens, reads it and accepts it.
                               Z_Oknami(Sub() okno._Form_Opcje.PerformClick(),
                                        Sub(opcje)
                                            ' Every parameter name must match exactly one control
                                            ' in the options form; Single throws if a control is
                                            ' missing or duplicated.
                                            nazwy = Wszystkie_Parametry().Select(Function(p) opcje.Controls.Find(p.Nazwa, True).Single().Text).ToArray()
                                            Dim format = DirectCast(opcje.Controls.Find("Format pliku premii <CSV/XLS>", True).Single(), ComboBox)
                                            ' The format parameter is edited through a combo box
                                            ' offering only these two values.
                                            Assert.Equal({"CSV", "XLS"}, format.Items.Cast(Of String))
                                            format.SelectedItem = "XLS"
                                            ' Accepting the form saves the change, and the
                                            ' registry is read back below.
                                            opcje.AcceptButton.PerformClick()
                                        End Sub)
                               Assert.Equal(2 + 16, nazwy.Length)
                               ' One control shows a bonus name, so the configured bonus names are
                               ' among the listed parameters.
                               Assert.Contains("Nagroda sprint 1", nazwy)
                               Assert.Equal("XLS", Rejestr_Odczytaj("Format pliku premii <CSV/XLS>"))
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub Wybor_rodzaju_importu_pokazuje_strefe_tylko_dla_czasu_pracy_i_czysci_podglad()
        Na_Watku_Okien(Sub()
                           Using okno = Nowe_Okno()
                               Wczytaj(okno, "Jan Kowalski;2024-01-05;08:00;16:00")
                               Assert.NotNull(okno.DataGridView1.DataSource)
                               okno.RadioButton_Nieobecnosci.Checked = True
                               Assert.False(okno.ComboBox_Strefa.Visible)
                               ' Switching the import kind clears the preview's data source and
                               ' hides the zone list; switching back to time of work shows the
                               ' list again.
                               Assert.Null(okno.DataGridView1.DataSource)
                               okno.RadioButton_Czas.Checked = True
                               Assert.True(okno.ComboBox_Strefa.Visible)
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub Zamknij_konczy_uruchomiony_program()
        ' Starts the built program under mono as a separate process and closes it through its
        ' close button, which is found with xdotool.
        Ustaw_Parametry()
        Dim dom As String = Path.Combine(Folder, "dom")
        Dim rejestr As String = Path.Combine(dom, ".mono/registry/CurrentUser/software/jk/jkimportdorrelorhrappka")
        Directory.CreateDirectory(rejestr)
        ' HOME points to a private folder holding a mono registry file with the same connection
        ' string, so the child process connects like the tests do.
        File.WriteAllText(Path.Combine(rejestr, "values.xml"), "<values><value name=""" & Par_Polaczenie & """ type=""string"">" & Rejestr_Odczytaj(Par_Polaczenie) & "</value></values>")
        ' UseShellExecute must be False for the environment variable below to reach the child
        ' process.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "JKImportDorreLorHRAPPKA.exe") & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = dom
        ' The anchored pattern matches only windows named exactly after the import button. The ids
        ' seen before start are kept so that only the new program's button is used.
        Dim przyciski = Function() Xdotool("search --name ""^Rozpocznij import$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim dawne = przyciski()
        Using program = Process.Start(start)
            Try
                ' Button_Zamknij (bez napisu) stoi tuż za Button_Zapisz programu: 6 + 37 / 2 punktów za nim, w skali okna (szerokość 131).
                For proba As Integer = 1 To 60
                    ' Each attempt looks again, because the button appears only once the program
                    ' has shown its window.
                    Dim przycisk As String = przyciski().Except(dawne).FirstOrDefault()
                    If przycisk IsNot Nothing Then
                        ' With --shell, xdotool prints KEY=VALUE lines; each value is parsed as an
                        ' integer and keyed by name, giving WIDTH and HEIGHT.
                        Dim wymiary = Xdotool("getwindowgeometry --shell " & przycisk).Split({vbLf}, StringSplitOptions.None).Select(Function(l) l.Split("="c)).ToDictionary(Function(l) l(0), Function(l) CInt(l.Last()))
                        ' With a width of 131, x is 155, which is 24 points past the right edge,
                        ' per the comment above. Integer division keeps the coordinates whole, and
                        ' y is the vertical middle.
                        Xdotool("mousemove --window " & przycisk & " " & (wymiary("WIDTH") * 155 \ 131) & " " & (wymiary("HEIGHT") \ 2) & " click 1")
                    End If
                    ' Up to 60 one-second waits; the click is repeated until the process ends.
                    If program.WaitForExit(1000) Then Exit For
                Next
                Assert.True(program.HasExited)
                Assert.Equal(0, program.ExitCode)
            Finally
                ' The process is killed if it is still running, so it cannot outlive a failed
                ' assertion.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    Private Function Xdotool(argumenty As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", argumenty) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Standard output is read to the end before waiting, so a full pipe cannot block the
            ' child and hang WaitForExit.
            Dim wynik = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return wynik
        End Using
    End Function
End Class

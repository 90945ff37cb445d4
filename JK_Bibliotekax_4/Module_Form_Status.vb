''' <summary>
''' Okno statusu: kolejne opisy przebiegu pracy. Znacznik na początku opisu: #Z zrobione, #C błąd,
''' #S pominięte, #P ostrzeżenie; błędy i ostrzeżenia są liczone od otwarcia okna.
''' </summary>
Public Module Module_Form_Status
    Public Form_Status_Bledow As Integer = 0
    Public Form_Status_Ostrzezen As Integer = 0
    Friend Okno_Statusu As JK_Form_Status

    ''' <summary>Dodaje opis do okna statusu i pokazuje okno. Pozostałe argumenty nie są używane.</summary>
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, Optional _Argument2 As Boolean = True, Optional _Argument3 As String = "", Optional _Argument4 As Boolean = True, Optional _Argument5 As Boolean = True)
        If Okno_Statusu Is Nothing OrElse Okno_Statusu.IsDisposed Then Okno_Statusu = New JK_Form_Status
        Dim kolor As Color = Color.Black
        Dim znacznik As String = If(_Opis.Length >= 2, _Opis.Substring(0, 2).ToUpper, "")
        Select Case znacznik
            Case "#Z" : kolor = Color.Green
            Case "#C" : kolor = Color.Red : Form_Status_Bledow += 1
            Case "#S" : kolor = Color.Gray
            Case "#P" : kolor = Color.DarkOrange : Form_Status_Ostrzezen += 1
        End Select
        If kolor <> Color.Black Then _Opis = _Opis.Substring(2)
        Okno_Statusu.Dodaj(Format(Now, "HH:mm:ss"), _Opis, kolor)
    End Sub
End Module

''' <summary>Okno statusu (lista opisów w kolorach znaczników).</summary>
Public Class JK_Form_Status
    Inherits Form
    Public ReadOnly Lista As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(700, 400)
        Lista.Columns.Add("Czas", 70)
        Lista.Columns.Add("Opis", 600)
        Controls.Add(Lista)
        Okno_Statusu = Me
        Form_Status_Bledow = 0
        Form_Status_Ostrzezen = 0
    End Sub

    Friend Sub Dodaj(_Czas As String, _Opis As String, _Kolor As Color)
        Lista.Items.Add(New ListViewItem({_Czas, _Opis}) With {.ForeColor = _Kolor}).EnsureVisible()
        If Not Visible Then Show()
        Refresh()
    End Sub
End Class

''' <summary>
''' Formularz bazowy programów: paski stanu SS_Gorny i SS_Dolny (ukryte, pokazuje je program)
''' i przycisk _Form_Opcje otwierający okno parametrów.
''' </summary>
Public Class Form_Pusta
    Inherits Form
    Public WithEvents SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public WithEvents SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom, .Visible = False}
    ''' <summary>
    ''' Undocked and added first, so it stays at the top-left corner and, at z-order index 0, is
    ''' drawn over SS_Gorny once that strip is shown.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Button With {.Name = "_Form_Opcje", .Text = "Opcje", .Size = New Size(50, 20), .FlatStyle = FlatStyle.Flat}

    Public Sub New()
        Controls.Add(_Form_Opcje)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    Private Sub _Form_Opcje_Click(sender As Object, e As EventArgs) Handles _Form_Opcje.Click
        ' ShowDialog does not dispose the form it shows, hence Using; a new dialog per click
        ' rereads the registry each time.
        Using okno As New JK_Form_Opcje
            okno.ShowDialog(Me)
        End Using
    End Sub
End Class

''' <summary>Okno parametrów: każdy parametr z wartością (lista wyboru, gdy ma dozwolone wartości); Zapisz zapisuje je w rejestrze.</summary>
Public Class JK_Form_Opcje
    Inherits Form
    Private ReadOnly Tabela As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    ''' <summary>
    ''' A name present in both parameter lists gets two rows, but the indexer keeps only the later
    ''' editor, so only that editor's value is saved.
    ''' </summary>
    Private ReadOnly Edytory As New Dictionary(Of String, Control)
    Private WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Opcje"
        Size = New Size(760, 520)
        Tabela.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 320))
        Tabela.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For Each par As JK_Parametr In Wszystkie_Parametry()
            Dim edytor As Control
            If par.Dozwolone Is Nothing Then
                edytor = New TextBox
            Else
                Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                lista.Items.AddRange(par.Dozwolone)
                edytor = lista
            End If
            edytor.Name = par.Nazwa
            edytor.Dock = DockStyle.Fill
            ' On a DropDownList a stored value not among Dozwolone selects no item, and Zapisz
            ' then writes an empty text for it.
            edytor.Text = Rejestr_Odczytaj(par.Nazwa)
            Edytory(par.Nazwa) = edytor
            ' An Opis of Nothing equals "" in VB, so no parentheses are added.
            Tabela.Controls.Add(New Label With {.Text = par.Nazwa & If(par.Opis <> "", " (" & par.Opis & ")", ""), .AutoSize = True})
            Tabela.Controls.Add(edytor)
        Next
        ' Added before the button because docking runs from the last-added control: the button
        ' takes the bottom, and the table fills the rest.
        Controls.Add(Tabela)
        Controls.Add(Button_Zapisz)
        AcceptButton = Button_Zapisz
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        For Each para In Edytory
            ' Writes every editor, changed or not, so after one save the registry value overrides
            ' any later change to Domyslna.
            Rejestr_Zapisz(para.Key, para.Value.Text)
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>Okno "O programie" z paskiem postępu.</summary>
Public Class JK_Form_Autor
    Inherits Form
    Public ProgressBar1 As New ProgressBar With {.Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "O programie"
        Controls.Add(New Label With {.Text = Application.ProductName & " " & Application.ProductVersion, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        Controls.Add(ProgressBar1)
    End Sub
End Class

''' <summary>Okno postępu.</summary>
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        Text = "Postęp"
        Size = New Size(400, 80)
    End Sub
End Class

''' <summary>
''' Configuration dialog: a row per setting that Form1 registers, with its stored value in a text box,
''' or for a ComboBox setting in a drop-down of its items. OK stores them, Cancel leaves them.
''' </summary>
Public Class Form2
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles Me.Load
        For Each Parametr As JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy In JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.Lista
            Dim Pole As Control
            If Parametr.Typ = JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox Then
                Dim Lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                Lista.Items.AddRange(Parametr.Elementy)
                Lista.SelectedItem = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj(Parametr.Nazwa, False)
                Pole = Lista
            Else
                Pole = New TextBox With {.Text = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj(Parametr.Nazwa, False)}
            End If
            Pole.Tag = Parametr.Nazwa
            Pole.Dock = DockStyle.Fill
            TLP_Ustawienia.Controls.Add(New Label With {.Text = Parametr.Nazwa, .AutoSize = True, .Anchor = AnchorStyles.Left})
            TLP_Ustawienia.Controls.Add(Pole)
        Next
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        For Each Pole As Control In TLP_Ustawienia.Controls
            If Pole.Tag IsNot Nothing Then JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz(Pole.Tag, Pole.Text, False)
        Next
    End Sub
End Class

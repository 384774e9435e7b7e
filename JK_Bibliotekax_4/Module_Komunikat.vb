''' <summary>
''' Builds a one-button message window in code, shows it modally and returns how it was closed;
''' JK_obsluga_bledow and the licence check call it with DialogResult.OK.
''' </summary>
Public Module Module_Komunikat
    ''' <summary>
    ''' A modal message: Tytul as its title, Tekst as its text ("|" breaks the line), the icon that
    ''' Ikona names and one button. Returns the button's DialogResult.
    ''' </summary>
    Public Function JK_Komunikat(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tekst As String,
                                 ByVal Przycisk1_Tekst As String, ByVal Przycisk1_Ikona As _Button_Ikona,
                                 ByVal Przycisk2_Tekst As String, ByVal Przycisk2_Ikona As _Button_Ikona,
                                 ByVal Modalnie As Boolean, ByVal Parametr10 As Integer, ByVal Przycisk1_Wynik As DialogResult,
                                 ByVal Parametr12 As Integer, ByVal Przycisk3_Tekst As String, ByVal Przycisk3_Ikona As _Button_Ikona,
                                 ByVal Parametr15 As Object) As DialogResult
        Using Okno As New Form With {.Name = "JK_Komunikat", .Text = Tytul, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                     .StartPosition = FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False,
                                     .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(10)}
            ' Only _Ikona.Błąd gives the error icon; any other value shows the information icon.
            Dim Obraz As New PictureBox With {.Location = New Point(10, 10), .Size = New Size(32, 32),
                .Image = If(Ikona = _Ikona.Błąd, SystemIcons.Error, SystemIcons.Information).ToBitmap}
            Dim Opis As New Label With {.Name = "Opis", .Text = Tekst.Replace("|", vbCrLf), .Location = New Point(52, 10),
                                        .AutoSize = True, .MaximumSize = New Size(400, 0)}
            ' An empty button text falls back to OK; clicking returns Przycisk1_Wynik, while
            ' closing the window with its close box gives Cancel.
            Dim Przycisk As New Button With {.Text = If(Przycisk1_Tekst = "", "OK", Przycisk1_Tekst), .DialogResult = Przycisk1_Wynik}
            Okno.Controls.AddRange({Obraz, Opis, Przycisk})
            ' Placed once the controls are added: 10 px below the text, but no higher than 52,
            ' which is 10 px under the icon; a label ending at 40 gives 52, one ending at 110
            ' gives 120.
            Przycisk.Location = New Point(52, Math.Max(52, Opis.Bottom + 10))
            Okno.AcceptButton = Przycisk
            Return Okno.ShowDialog()
        End Using
    End Function
End Module

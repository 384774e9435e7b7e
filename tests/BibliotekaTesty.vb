''' <summary>The rules of JK_Bibliotekax_4 that the program's jobs rest on.</summary>
Public Class BibliotekaTesty
    <Fact>
    Public Sub AddNew_zapisuje_domyslna_tylko_gdy_nic_nie_zapisano()
        ' A fresh Guid in the key keeps registry values left by earlier runs from deciding the
        ' outcome.
        Dim Nowa As String = "Test " & Guid.NewGuid().ToString("N")
        Dim Pusta As String = Nowa & " pusta"
        ' Pusta gets an empty value before AddNew, so the test checks that a value already
        ' written, even an empty one, is kept, while Nowa, never written, takes the default.
        Rejestr_Zapisz(Pusta, "")
        MyApp_Par_Dodatkowe.AddNew(Nowa, "domyślna")
        MyApp_Par_Dodatkowe.AddNew(Pusta, "domyślna")
        Assert.Equal("domyślna", Rejestr_Odczytaj(Nowa))
        Assert.Equal("", Rejestr_Odczytaj(Pusta))
        ' A key never written also reads back as an empty string.
        Assert.Equal("", Rejestr_Odczytaj(Nowa & " nieznana"))
    End Sub

    <Fact>
    Public Sub Tabela_Select_z_bledem_daje_pusta_tabele_i_zglasza_blad_w_logu_na_czerwono_i_w_komunikacie()
        ' The environment's timer appends the text of every message it answers, so the list is
        ' cleared for Assert.Single to count only this test's message.
        Komunikaty.Clear()
        UI(Sub()
               Okno_Programu()
               ' CDN.Brak names no table in the database, so the query fails and is expected to
               ' come back as a table without columns.
               Dim Wynik As DataTable = Tabela_Select("Knt_Akronim", "CDN.Brak", "Knt_Nip = '1'", "Knt_Akronim")
               Assert.Equal(0, Wynik.Columns.Count)
               Dim Tekst As RichTextBox = Form_Status.RTB_Opis
               Dim Poczatek As Integer = Tekst.Text.LastIndexOf("Błąd: ")
               Assert.True(Poczatek >= 0 AndAlso Tekst.Text.Contains("no such table: CDN.Brak"))
               Assert.DoesNotContain("#C", Tekst.Text)
               ' The first five characters, "Błąd:", are selected so their colour can be read.
               Tekst.Select(Poczatek, 5)
               Assert.Equal(Drawing.Color.Red.ToArgb, Tekst.SelectionColor.ToArgb)
           End Sub)
        Assert.Single(Komunikaty)
        Assert.Contains("no such table: CDN.Brak", Komunikaty(0))
    End Sub

    <Fact>
    Public Sub Ustal_Connection_pokazuje_blad_po_poprawce_laczy_i_zapisuje_a_anulowanie_daje_Tag_False()
        Przygotuj()
        Dim Dobry As String = Rejestr_Odczytaj("Serwer")
        Dim Blad As String = Nothing
        Dim Form As New Form
        Try
            ' Nothing listens on port 1, so connecting fails and the connection dialog opens with
            ' its error label filled.
            Rejestr_Zapisz("Serwer", "127.0.0.1,1")
            Polaczenie = Sub(Okno)
                             Blad = Okno.L_Blad.Text
                             Okno.TB_Serwer.Text = Dobry
                             Okno.DialogResult = DialogResult.OK
                         End Sub
            UI(Sub() Ustal_Connection(Form, True, "KB;KP", True))
            Assert.True(Form.Tag)
            Assert.False(String.IsNullOrEmpty(Blad))
            Assert.Equal(Dobry, Rejestr_Odczytaj("Serwer"))
            Assert.Equal(Data.ConnectionState.Open, Connection_Baza.State)

            Rejestr_Zapisz("Serwer", "127.0.0.1,1")
            Polaczenie = Sub(Okno) Okno.DialogResult = DialogResult.Cancel
            UI(Sub() Ustal_Connection(Form, True, "KB;KP", True))
            Assert.False(Form.Tag)
        Finally
            ' Restoring the good server and connecting again in Finally leaves an open connection
            ' for the tests that follow.
            Rejestr_Zapisz("Serwer", Dobry)
            UI(Sub() Ustal_Connection(Form, True, "KB;KP", True))
        End Try
    End Sub
End Class

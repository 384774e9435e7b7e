
''' <summary>The start and the two loads, through Form1 as the program shows it.</summary>
Public Class Form1Testy
    <Fact>
    Public Sub Start_bierze_NIP_i_Gid_firmy_i_pokazuje_wersje_demo()
        UI(Sub()
               ' The values checked below are all set by the time Show has returned.
               Dim Form As New Form1
               Form.Show()
               ' Of the two companies named "Firma O'Test" the one with the highest Frm_GidNumer wins.
               Assert.Equal("5260001246", Rejestr_Odczytaj("NIP"))
               Assert.Equal(7, JK_CDNXL.GidNumer_XL)
               Assert.Equal(449892, JK_CDNXL.GidFirma_XL)
               Assert.Equal("Import VAT XL [DEMO ver.1.0.0.0]", Form.Text)
               Assert.Equal(1, Form.SS_Dolny.Items.Count)
               Assert.Equal(0, Form.ComboBox_Importuj_Do_Firmy.Items.Count)
               Assert.False(Form.ComboBox_Importuj_Do_Firmy.Enabled)
               Assert.False(Form.Button_Zapisz.Enabled)
               ' SPR is the "Rejestr VAT" value the environment writes to the registry.
               Assert.Equal("SPR", JK_CDNXL.pom_rejestr)
               Form.Close()
           End Sub)
    End Sub

    <Fact>
    Public Sub Wczytanie_faktur_daje_5_rekordow_w_UTF8_i_wlacza_import()
        ' The setting is written in lower case and set back to "Nie" after the load; the Polish
        ' name below coming back intact shows the file was read as UTF-8.
        Rejestr_Zapisz("Czy kodowanie UTF-8 <Tak/Nie>", "tak")
        Dim Linie = Enumerable.Range(1, 7).Select(Function(i) Faktura("FV/" & i, "BRAK", "2024-01-0" & i, Nazwa:="Zażółć gęślą jaźń"))
        ' The environment's timer types the queued path into the next open-file dialog.
        Pliki.Enqueue(Plik("faktury.txt", Linie))
        Komunikaty.Clear()
        UI(Sub()
               Dim Form As Form1 = Okno_Programu()
               Form.Button_Wczytaj.PerformClick()
               Assert.Equal({"||Wczytano rekordów: 5"}, Komunikaty)
               Assert.True(Form.Button_Zapisz.Enabled)
           End Sub)
        Rejestr_Zapisz("Czy kodowanie UTF-8 <Tak/Nie>", "Nie")
        Dim Wiersz As DataRow = JK_CDNXL._DataTable_FA.Rows(4)
        Assert.Equal("FV/5", Wiersz(8))
        Assert.Equal("Zażółć gęślą jaźń", Wiersz(9))
        Assert.True(IsDBNull(Wiersz(1)))
        ' The table is expected to have 100 columns, although each invoice line holds 23 fields.
        Assert.Equal(100, JK_CDNXL._DataTable_FA.Columns.Count)
        Assert.False(IO.File.Exists(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plik1.txt")))
    End Sub

    <Fact>
    Public Sub Wczytanie_VDEK7_pokazuje_rekordy_i_kolumny_a_anulowanie_wylacza_import()
        ' VDEK7 builds 49 fields and 30 more are appended, giving the 79 columns named in the
        ' message expected below.
        Dim Dluga As String = VDEK7("FV/1", "FP", True, 14) & "|a|b|c|d|e|f|g|h|i|j|k|l|m|n|o|p|q|r|s|t|u|v|w|x|y|z|1|2|3|4"
        Pliki.Enqueue(Plik("vdek7.txt", {VDEK7("FV/2", "RO", True), Dluga}))
        ' Nothing in the queue makes the second file dialog cancel, which must disable saving and
        ' leave the VDEK7 table empty.
        Pliki.Enqueue(Nothing)
        Komunikaty.Clear()
        UI(Sub()
               Dim Form As Form1 = Okno_Programu()
               Form.Button1.PerformClick()
               Assert.Equal({"||Wczytano rekordów: 2 (kolumn:79)"}, Komunikaty)
               Assert.True(Form.Button_Zapisz.Enabled)
               Form.Button1.PerformClick()
               Assert.False(Form.Button_Zapisz.Enabled)
           End Sub)
        Assert.Equal(0, JK_CDNXL._DataTable_V7.Rows.Count)
    End Sub
End Class

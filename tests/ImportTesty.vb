
''' <summary>The import into the VAT register (JK_CDNXL) with the stand-ins running.</summary>
Public Class ImportTesty
    ''' <summary>
    ''' Net 100.00 and VAT 23.00, the amounts for the 23% columns of an invoice line.
    ''' </summary>
    Private Const Dwadziescia_Trzy As String = "100.00|23.00"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with empty customer,
    ''' document, VAT and JPK tables and with the new VDEK7 layout.
    ''' </summary>
    Public Sub New()
        Przygotuj()
        SQL("DELETE FROM CDN.KntKarty; DELETE FROM CDN.TraNag; DELETE FROM CDN.TraVat; DELETE FROM CDN.TraJPK")
        Rejestr_Zapisz("Format pliku VDEK7", "Nowy")
    End Sub

    ''' <summary>
    ''' Skips the file dialogs by putting the tables straight into JK_CDNXL; without a declaration,
    ''' an empty table takes the place of the VDEK7 data.
    ''' </summary>
    Private Shared Sub Importuj(ByVal Faktury As DataTable, Optional ByVal Deklaracja As DataTable = Nothing)
        UI(Sub()
               Okno_Programu()
               JK_CDNXL._DataTable_FA = Faktury
               JK_CDNXL._DataTable_V7 = If(Deklaracja, New DataTable)
               JK_CDNXL.JK_XLDodajDoRejestruVAT()
           End Sub)
    End Sub

    ''' <summary>Documents by foreign number: customer acronym, day number, VAT month, open flag, JPK type.</summary>
    Private Shared Function Dokumenty() As Dictionary(Of String, DataRow)
        ' The join keeps only documents whose customer card exists, and ToDictionary throws on a
        ' repeated foreign number, so a document added twice also fails the test.
        Return SQL("SELECT TrN_DokumentObcy, TrN_GIDNumer, Knt_Akronim, TrN_Data, TrN_MiesiacVAT, TrN_Bufor, TrN_DokTypJPK " &
                   "FROM CDN.TraNag JOIN CDN.KntKarty ON Knt_GIDNumer = TrN_KntNumer").Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r(0)))
    End Function

    <Fact>
    Public Sub Import_z_programu_zapisuje_dokumenty_linie_VAT_kontrahentow_i_kody_JPK()
        ' FV/1 carries 23% and 8% amounts and FV/2 only 23%; both NIPs, with and without the PL
        ' prefix, must lead to the one card 5260001246.
        Pliki.Enqueue(Plik("fa.txt", {Faktura("FV/1", "PL5260001246", "2024-01-10", "", Dwadziescia_Trzy, "50,00|4,00"),
                                      Faktura("FV/2", "5260001246", "2024-01-11", "", Dwadziescia_Trzy)}))
        ' In the new layout, columns 14 and 40 land on fields 18 and 44; the assert below expects
        ' them to give GTU_01 and MPP.
        Pliki.Enqueue(Plik("v7.txt", {VDEK7("FV/2", "RO", True, 14, 40)}))
        UI(Sub()
               Dim Form As Form1 = Okno_Programu()
               Form.Button_Wczytaj.PerformClick()
               Form.Button1.PerformClick()
               Form.Button_Zapisz.PerformClick()
           End Sub)
        Dim Dok = Dokumenty()
        Assert.Equal({"FV/1", "FV/2"}, Dok.Keys.OrderBy(Function(k) k))
        ' TrN_Bufor 0 means the close step ran for each document; the value comes back as a Long.
        Assert.All(Dok.Values, Sub(r) Assert.Equal(0L, r("TrN_Bufor")))
        Assert.Equal(1, SQL("SELECT * FROM CDN.KntKarty WHERE Knt_Akronim = '5260001246'").Rows.Count)
        ' Three VAT lines: two for FV/1 (23% and 8%) and one for FV/2.
        Assert.Equal(3, SQL("SELECT * FROM CDN.TraVat").Rows.Count)
        Assert.Equal({"GTU_01", "MPP"}, SQL("SELECT TrJ_Wartosc FROM CDN.TraJPK WHERE TrJ_TrNNumer = " & Dok("FV/2")("TrN_GIDNumer") & " ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal("RO", Dok("FV/2")("TrN_DokTypJPK"))
        Assert.Contains("Dodaję dokument: FV/2", Log())
        Assert.Contains("Wylogowywano poprawnie.", Log())
    End Sub

    <Fact>
    Public Sub Kontrahent_znaleziony_po_NIP_bez_prefiksu_albo_dodany_raz_a_BRAK_to_jednorazowy()
        ' The API refuses to add 7770001122: a card with that acronym but another NIP exists.
        SQL("INSERT INTO CDN.KntKarty (Knt_Akronim, Knt_Nazwa1, Knt_Nip) VALUES ('ISTNIEJACY', 'Stary klient', '1234563218'), ('7770001122', 'Inny', '')")
        ' 'PL 123-456-32-18' is expected to match ISTNIEJACY's NIP 1234563218, and FV/3 the card
        ' added for FV/2; an empty NIP and BRAK both go to the one-time customer named in the
        ' registry.
        Importuj(Tabela(Faktura("FV/1", "PL 123-456-32-18", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/2", "5260001246", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/3", "526-000-12-46", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/4", "", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/5", "BRAK", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/6", "7770001122", "2024-01-10", "", Dwadziescia_Trzy)))
        Dim Dok = Dokumenty()
        Assert.Equal({"ISTNIEJACY", "5260001246", "5260001246", "JEDNORAZOWY", "JEDNORAZOWY"},
                     {"FV/1", "FV/2", "FV/3", "FV/4", "FV/5"}.Select(Function(n) Dok(n)("Knt_Akronim")))
        ' Four cards: the two inserted above, 5260001246 added once, and JEDNORAZOWY.
        Assert.Equal(4, SQL("SELECT * FROM CDN.KntKarty").Rows.Count)
        ' The stub refuses the acronym 7770001122 with code 2, so FV/6 gets neither a card nor a
        ' document.
        Assert.False(Dok.ContainsKey("FV/6"))
        Assert.DoesNotContain("Dodano kontrahenta: [7770001122]", Log())
    End Sub

    <Fact>
    Public Sub Daty_z_kolumny_7_lub_5_linia_na_kazda_niezerowa_stawke_a_dokument_bez_linii_skasowany()
        ' FV/1 has two dates, FV/2 a zero 8% pair, FV/4 no amounts at all, and FV/5 a thousands
        ' separator in its 8% net amount.
        Importuj(Tabela(Faktura("FV/1", "5260001246", "2024-01-10", "2024-02-15", Dwadziescia_Trzy, "50,00|4,00", "10|0,5"),
                        Faktura("FV/2", "5260001246", "2024-03-05", "", "200|46", "0|0"),
                        Faktura("FV/3", "BRAK", "2024-04-01", "2024-05-01", Dwadziescia_Trzy),
                        Faktura("FV/4", "5260001246", "2024-03-06"),
                        Faktura("FV/5", "5260001246", "2024-03-07", "", Dwadziescia_Trzy, "1.234,56|284,00")))
        Dim Dok = Dokumenty()
        Assert.False(Dok.ContainsKey("FV/5"))
        ' FV/1's date is its column-7 date, 2024-02-15, in the form JK_Data2XL gives, compared as
        ' a Long.
        Assert.Equal(CLng(JK_CDNXL.JK_Data2XL(#2/15/2024#)), Dok("FV/1")("TrN_Data"))
        Assert.Equal({2L, 3L, 4L}, {"FV/1", "FV/2", "FV/3"}.Select(Function(n) Dok(n)("TrN_MiesiacVAT")))
        Assert.False(Dok.ContainsKey("FV/4"))
        Dim Linie = SQL("SELECT TrV_StawkaPod, TrV_Netto, TrV_Vat, TrV_DeklMiesiac FROM CDN.TraVat WHERE TrV_GIDNumer = " & Dok("FV/1")("TrN_GIDNumer") & " ORDER BY 1")
        ' One line per rate, sorted by StawkaPod, which holds the rate times 100 (5% gives 500, 8%
        ' gives 800, 23% gives 2300); each line carries VAT month 2.
        Assert.Equal({"500;10;0.5;2", "800;50;4;2", "2300;100;23;2"},
                     Linie.Rows.Cast(Of DataRow).Select(Function(r) String.Format(Globalization.CultureInfo.InvariantCulture, "{0};{1};{2};{3}", r.ItemArray)))
        ' FV/2's zero 8% pair gives no line, which leaves only its 23% line.
        Assert.Equal(1, SQL("SELECT * FROM CDN.TraVat WHERE TrV_GIDNumer = " & Dok("FV/2")("TrN_GIDNumer")).Rows.Count)
        ' FV/4 got no VAT line, so its document was deleted and the log reports it.
        Assert.Contains("Skasowano błędny dokument (-9998).", Log())
    End Sub

    <Theory>
    <InlineData("Nowy")>
    <InlineData("Stary")>
    Public Sub Kody_i_typ_JPK_z_pasujacego_wiersza_VDEK7(ByVal Format As String)
        Rejestr_Zapisz("Format pliku VDEK7", Format)
        Dim Nowy As Boolean = Format = "Nowy"
        Importuj(Tabela(Faktura("FV/1", "5260001246", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/2", "5260001246", "2024-01-10", "", Dwadziescia_Trzy)),
                 Tabela(VDEK7("FV/9", "WEW", Nowy, 15), VDEK7("FV/1", "FP", Nowy, 14, 26, 27, 33, 40)))
        Dim Dok = Dokumenty()
        Dim Kody = SQL("SELECT TrJ_TrNTyp, TrJ_TrNFirma, TrJ_TrNLp, TrJ_Wartosc FROM CDN.TraJPK WHERE TrJ_TrNNumer = " & Dok("FV/1")("TrN_GIDNumer") & " ORDER BY TrJ_Wartosc")
        ' Every code row carries the same type number, the company GID 449892 and Lp 0.
        Assert.Equal({"2033;449892;0;GTU_01", "2033;449892;0;GTU_13", "2033;449892;0;MPP", "2033;449892;0;MR_T", "2033;449892;0;SW"},
                     Kody.Rows.Cast(Of DataRow).Select(Function(r) String.Join(";", r.ItemArray)))
        Assert.Equal("FP", Dok("FV/1")("TrN_DokTypJPK"))
        ' FV/2 has no VDEK7 row, so its JPK type stays NULL.
        Assert.True(IsDBNull(Dok("FV/2")("TrN_DokTypJPK")))
        Assert.Equal(5, SQL("SELECT * FROM CDN.TraJPK").Rows.Count)
    End Sub

    <Fact>
    Public Sub Wiersz_bez_pierwszej_kolumny_pominiety_a_zla_data_pomija_tylko_swoja_fakture()
        ' Rodzaj "" leaves column 0 empty, which Tabela turns into DBNull, and that row is
        ' skipped; 'nie data' is not a date, yet FV/4 after it is still imported.
        Importuj(Tabela(Faktura("FV/1", "5260001246", "2024-01-10", "", Dwadziescia_Trzy, Rodzaj:=""),
                        Faktura("FV/2", "5260001246", "2024-01-10", "", Dwadziescia_Trzy),
                        Faktura("FV/3", "5260001246", "nie data", "", Dwadziescia_Trzy),
                        Faktura("FV/4", "5260001246", "2024-01-12", "", Dwadziescia_Trzy)))
        Assert.Equal({"FV/2", "FV/4"}, Dokumenty().Keys.OrderBy(Function(k) k))
        Assert.Equal(2, SQL("SELECT * FROM CDN.TraVat").Rows.Count)
    End Sub

    <Fact>
    Public Sub Zla_sciezka_do_XL_konczy_sie_bledem_logowania()
        ' An empty folder has no CDN.db, so the stub's XLLogin returns 1.
        Dim Pusty As String = IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "pusty")).FullName
        Rejestr_Zapisz("Ścieżka do XL-a", Pusty)
        Try
            Importuj(Tabela(Faktura("FV/1", "5260001246", "2024-01-10", "", Dwadziescia_Trzy)))
        Finally
            Rejestr_Zapisz("Ścieżka do XL-a", Folder)
        End Try
        ' The log is expected to end with the login error code and a bare line feed.
        Assert.EndsWith("Błąd logowania: 1" & vbLf, Log())
        Assert.Empty(Dokumenty())
    End Sub
End Class

' Imports invoice rows into an ERP VAT register through the cdn_api library.
' JK_XLDodajDoRejestruVAT logs in, then for each row of _DataTable_FA finds or adds the contractor
' by NIP, creates a VAT register header, adds up to three VAT-rate lines and closes the document,
' deleting it when any step after the contractor fails. For each closed document it then looks up
' the matching _DataTable_V7 row by invoice number and writes its markers to CDN.TraJPK and its
' JPK type to CDN.TraNag with direct SQL. Module fields carry the session, the last API result,
' the open document handle and the current contractor between these calls, so the steps must run
' in this order within one logged-in session.
Imports cdn_api
Imports JK_Bibliotekax_4

Module JK_CDNXL

    ''' <summary>
    ''' Filled by XLLogin in LogowanieAutomatyczne_XL, passed to XLNowyDokument and
    ''' XLNowyKontrahent, and ended by XLLogout in Wyloguj_XL.
    ''' </summary>
    Public Sesja_XL As Int64           ' Zmienna sesji
    ''' <summary>
    ''' Overwritten by each API wrapper with the last return code; 0 means success in every check
    ''' below, and JK_XLZamknijDokumentRejestruVAT hands it back to its caller.
    ''' </summary>
    Public Wynik_XL As Int64           ' Zmienna wyniku
    Public GidNumer_XL As Integer = 0
    ''' <summary>
    ''' Company ID written into every document header, close and delete request, and into each
    ''' CDN.TraJPK row.
    ''' </summary>
    Public GidFirma_XL As Integer = 0
    Public Wersja_API_XL As Integer = 20220
    ''' <summary>
    ''' Shared handle of the document being built. It is reset before each header, XLNowyDokument
    ''' sets it, and adding lines, closing and deleting all read it, so these steps must run in that
    ''' order for each invoice.
    ''' </summary>
    Public IDDokumentu As Int64

    Public ElemInfo As New XLDokumentElemInfo_20220

    ''' <summary>
    ''' Invoice rows are read by position: 0 must be non-empty, 5 and 7 hold dates, 8 the invoice
    ''' number, 9 the name, 10 the address, 16 the NIP, and 18/19, 21/22 and 24/25 the net and VAT
    ''' amounts.
    ''' </summary>
    Public _DataTable_FA As New DataTable
    ''' <summary>
    ''' A row belongs to an invoice when its column 10 equals the invoice's column 8. Column 13
    ''' holds the JPK type and columns 14 to 40 hold the markers; in the new file format all of
    ''' these sit four columns further right.
    ''' </summary>
    Public _DataTable_V7 As New DataTable

    ''' <summary>
    ''' Appended to each header's description.
    ''' </summary>
    Public FileName1 As String = ""
    Public FileName2 As String = ""
    ''' <summary>
    ''' Set by the contractor lookup or add for the current invoice and read by the header, the VAT
    ''' lines and the status text, so the lookup must run first.
    ''' </summary>
    Private Kontrahent_Akronim As String = ""
    Private Kontrahent_Nazwa1 As String = ""

    ''' <summary>
    ''' Register name copied into each header; it must be set before JK_XLDodajDoRejestruVAT runs.
    ''' </summary>
    Public pom_rejestr As String
    ''' <summary>
    ''' Returns 0 in every path, so failures reach only the status log. Logout runs only when login
    ''' succeeded.
    ''' </summary>
    Public Function JK_XLDodajDoRejestruVAT() As Integer
        If LogowanieAutomatyczne_XL() = True Then
            Dim il_dok As Integer = 0
            ' True when the registry value equals "Nowy", ignoring case and outer spaces; it
            ' shifts every _DataTable_V7 column used below by four.
            Dim POM_VAT_7 As Boolean = Rejestr_Odczytaj("Format pliku VDEK7").ToString.Trim.ToUpper = "Nowy".ToUpper
            ' Declared outside the loops so that after the search's Exit For it still holds the
            ' matched row, which both the marker loop and the JPK type update read.
            Dim dr_VAT_7 As DataRow = Nothing
            ' Lecimy po nagłówkach
            For Each dr_nag As DataRow In _DataTable_FA.Rows
                il_dok += 1
                ' Rows with an empty first column are skipped but still counted in il_dok.
                If (dr_nag(0) & "") <> "" Then
                    Dim Kontrahent_GIDNumer As Integer = JK_XLOddajKontrahenta(dr_nag)
                    ' When a contractor can be neither found nor added, the invoice is skipped
                    ' before any document exists, so there is nothing to delete.
                    If Kontrahent_GIDNumer <> -1 Then
                        Form1.TSL_Status.Text = "(dok: " & il_dok & " z " & _DataTable_FA.Rows.Count & ") Kontrahent: [" & Kontrahent_Akronim & "] " & vbCr & vbLf & Kontrahent_Nazwa1

                        ' Runs only after the contractor lookup has set Kontrahent_Akronim, which
                        ' the header copies.
                        Dim Dokumet_GIDNumer As Integer = JK_XLDodajDokumentRejestruVAT(dr_nag)
                        If Dokumet_GIDNumer <> -1 Then
                            ' IDDokumentu is the handle that the header call just set.
                            If JK_XLDodajPozycjeDokumentRejestruVAT(IDDokumentu, dr_nag) = True Then

                                Dim Wynik As Integer = JK_XLZamknijDokumentRejestruVAT()
                                ' Any non-zero close code deletes the document and appears in the
                                ' delete message; the codes -9998 and -9999 below mark failed
                                ' lines and a failed header.
                                If Wynik <> 0 Then
                                    JK_XLKasujDokumentRejestruVAT(IDDokumentu, Wynik)
                                Else


                                    ' 1. Odszukanie starych (programowych) pozycji VAT na fakturze.
                                    Dim BylyVat As Boolean = False
                                    ' When several rows share the invoice number, only the first
                                    ' matching row is used.
                                    For Each dr_VAT_7 In _DataTable_V7.Rows
                                        If ((dr_VAT_7(10) & "").Trim = (dr_nag(8) & "").Trim) Then ' TrN_DokumentObcyNumer = NrFaktury
                                            ' Odszukałem poprawny dokument
                                            BylyVat = True
                                            Exit For
                                        End If
                                    Next


                                    ' Markers are written only after a successful close, so a
                                    ' deleted document never gets TraJPK rows.
                                    If BylyVat = True Then
                                        Dim Licznik As Integer = 0
                                        ' Lecimy VATiki GTU z Saldo 7, ale puki nie ma:
                                        For licz_z_saldo_7 As Integer = 14 + IIf(POM_VAT_7 = True, 4, 0) To 40 + IIf(POM_VAT_7 = True, 4, 0)
                                            ' Any non-empty cell counts, whatever it holds; only
                                            ' the code chosen by its column is written, never the
                                            ' cell text.
                                            If (dr_VAT_7(licz_z_saldo_7) & "") <> "" Then
                                                Licznik += 1

                                                ' Odszukanie nazwy GTU
                                                Dim GTU As String = ""
                                                Dim IsSW As Integer = 0
                                                Select Case licz_z_saldo_7
                                                    Case 14 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_01" : IsSW = 0
                                                    Case 15 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_02" : IsSW = 0
                                                    Case 16 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_03" : IsSW = 0
                                                    Case 17 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_04" : IsSW = 0
                                                    Case 18 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_05" : IsSW = 0
                                                    Case 19 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_06" : IsSW = 0
                                                    Case 20 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_07" : IsSW = 0
                                                    Case 21 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_08" : IsSW = 0
                                                    Case 22 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_09" : IsSW = 0
                                                    Case 23 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_10" : IsSW = 0
                                                    Case 24 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_11" : IsSW = 0
                                                    Case 25 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_12" : IsSW = 0
                                                    Case 26 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "GTU_13" : IsSW = 0

                                                    Case 27 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "SW" : IsSW = 1
                                                    Case 28 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "EE" : IsSW = 1
                                                    Case 29 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "TP" : IsSW = 1
                                                    Case 30 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "TT_WNT" : IsSW = 1
                                                    Case 31 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "TT_D" : IsSW = 1

                                                    Case 33 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "MR_T" : IsSW = 1
                                                    Case 34 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "MR_UZ" : IsSW = 1

                                                    Case 35 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "I_42" : IsSW = 1
                                                    Case 36 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "I_63" : IsSW = 1

                                                    Case 37 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "B_SPV" : IsSW = 1
                                                    Case 38 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "B_SPV_DOSTAWA" : IsSW = 1
                                                    Case 39 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "B_MPV_PROWIZJA" : IsSW = 1

                                                    Case 40 + IIf(POM_VAT_7 = True, 4, 0) : GTU = "MPP" : IsSW = 1
                                                    Case Else : Continue For
                                                End Select

                                                ' Writes one row per marker, keyed by the type value
                                                ' 2033 that the header also gets, the company and
                                                ' the new document's GIDNumer, with line number 0.
                                                Dim SQL_Text As String = "INSERT INTO CDN.TraJPK (TrJ_TrNTyp, TrJ_TrNFirma, TrJ_TrNNumer, TrJ_TrNLp, TrJ_Wartosc) VALUES (" & 2033 & "," & GidFirma_XL & "," & Dokumet_GIDNumer & "," & 0 & ",'" & GTU & "')"
                                                Tabela_WykonajPolecenie(SQL_Text)
                                            End If

                                        Next
                                    End If

                                    ' This second search uses the same condition as the first, so
                                    ' bylVat always equals BylyVat.
                                    Dim bylVat As Boolean = False
                                    'Update typu dokumentu
                                    For Each dr_VAT_7_Spr As DataRow In _DataTable_V7.Rows
                                        If ((dr_VAT_7_Spr(10) & "").Trim = (dr_nag(8) & "").Trim) Then ' TrN_DokumentObcyNumer = NrFaktury
                                            ' Odszukałem poprawny dokument
                                            bylVat = True
                                            Exit For
                                        End If
                                    Next

                                    If bylVat = True Then
                                        Dim LicznikU As Integer = 0
                                        ' Reads dr_VAT_7, which still points at the row the first
                                        ' search stopped on; an empty cell leaves TrN_DokTypJPK
                                        ' untouched.
                                        If (dr_VAT_7(13 + IIf(POM_VAT_7 = True, 4, 0)) & "") <> "" Then
                                            LicznikU += 1
                                            Dim UdokTypJPK As String = dr_VAT_7(13 + IIf(POM_VAT_7 = True, 4, 0)) & ""

                                            ' Single quotes are doubled so the cell text stays
                                            ' inside the SQL string literal.
                                            Dim SQL_Text As String = "update CDN.TraNag set TrN_DokTypJPK = '" & UdokTypJPK.Replace("'", "''") & "' where TrN_GIDNumer = " & Dokumet_GIDNumer
                                            Tabela_WykonajPolecenie(SQL_Text)
                                        End If
                                    End If

                                End If
                            Else
                                ' Reached when a VAT line failed or no rate had a non-zero amount.
                                JK_XLKasujDokumentRejestruVAT(IDDokumentu, -9998)
                            End If
                        Else
                            ' Reached when the header failed; IDDokumentu was reset to 0 at the
                            ' start of the header call.
                            JK_XLKasujDokumentRejestruVAT(IDDokumentu, -9999)
                        End If
                    End If
                End If
            Next
            ' Runs one logout after all rows, using the session from the login above.
            Wyloguj_XL()
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns the new document's GIDNumer. It returns -1 when the API refuses the header or when
    ''' building it throws, for example when the chosen date cell cannot be converted by CDate.
    ''' </summary>
    Public Function JK_XLDodajDokumentRejestruVAT(ByVal pom_tab_TraNag_row As DataRow) As Integer
        Dim ZwrInfo As New XLDokumentNagInfo_20220
        ' Reset so that a header that fails leaves no earlier document's handle behind.
        IDDokumentu = 0
        Try
            With ZwrInfo
                .Wersja = Wersja_API_XL
                .Tryb = 3
                .GIDFirma = GidFirma_XL
                .Rejestr = pom_rejestr
                ' This flag is fixed at True here, and POM_isKorekta is fixed at False below. As a
                ' result, Typ resolves to 2033, ZwrTyp to 0 and Korekta to 0, and the KorektaDo
                ' column is never read.
                Dim _is_Sprzedaz As Boolean = True

                .Avista = 1

                .Akronim = Kontrahent_Akronim
                .NB = "N"

                ' The document is dated from column 7, unless the contractor is the one-off
                ' contractor from the registry or column 7 is empty, in which case column 5 is
                ' used. All five date fields come from the same cell, so the VAT year and month
                ' match the document date.
                If .Akronim <> Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim Then
                    If (pom_tab_TraNag_row(7) & "") <> "" Then
                        .Data = JK_Data2XL(CDate(JK_Null(pom_tab_TraNag_row(7), "")))
                        .DataSpr = JK_Data2XL(CDate(pom_tab_TraNag_row(7)))
                        .DataVat = JK_Data2XL(CDate(pom_tab_TraNag_row(7)))
                        .RokVAT = CDate(pom_tab_TraNag_row(7)).Year
                        .MiesiacVAT = CDate(pom_tab_TraNag_row(7)).Month
                    Else
                        .Data = JK_Data2XL(CDate(JK_Null(pom_tab_TraNag_row(5), "")))
                        .DataSpr = JK_Data2XL(CDate(pom_tab_TraNag_row(5) & ""))
                        .DataVat = JK_Data2XL(CDate(pom_tab_TraNag_row(5) & ""))
                        .RokVAT = CDate(pom_tab_TraNag_row(5) & "").Year
                        .MiesiacVAT = CDate(pom_tab_TraNag_row(5) & "").Month
                    End If
                Else
                    .Data = JK_Data2XL(CDate(JK_Null(pom_tab_TraNag_row(5), "")))
                    .DataSpr = JK_Data2XL(CDate(pom_tab_TraNag_row(5)))
                    .DataVat = JK_Data2XL(CDate(pom_tab_TraNag_row(5)))
                    .RokVAT = CDate(pom_tab_TraNag_row(5)).Year
                    .MiesiacVAT = CDate(pom_tab_TraNag_row(5)).Month
                End If
                .Rozliczac = 1
                .Struktura = 1
                Form_Status_Dodaj_Opis("    Dodaję dokument: " & (pom_tab_TraNag_row(8) & ""))

                ' The same invoice number that is logged above is later matched against column 10
                ' of _DataTable_V7.
                .DokumentObcy = pom_tab_TraNag_row(8) & ""

                ' KOREKTA SALDOWA
                Dim POM_isKorekta As Boolean = False
                .Typ = IIf(POM_isKorekta = False, IIf(_is_Sprzedaz = True, 2033, 1521), IIf(_is_Sprzedaz = True, 2041, 1529))
                .ZwrTyp = IIf(POM_isKorekta = True, IIf(_is_Sprzedaz = True, 2041, 1529), 0)
                .Korekta = IIf(POM_isKorekta = True, 1, 0)
                If POM_isKorekta = True Then
                    .Docelowy = pom_tab_TraNag_row("KorektaDo") & ""
                End If
                .Forma = 10
                .Opis = "Dokument pochodzący z pliku: " & FileName1
            End With

            ' The GIDNumer returned below is read from ZwrInfo after this call.
            Wynik_XL = cdn_api.cdn_api.XLNowyDokument(Sesja_XL, IDDokumentu, ZwrInfo)
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C    Błąd: " & ex.Message)
            ' Setting -1 also makes the check below return -1.
            Wynik_XL = -1 ' nie dodaj pozycji
        End Try

        If Wynik_XL <> 0 Then
            Return -1
        Else
            Return ZwrInfo.GIDNumer
        End If
    End Function


    ''' <summary>
    ''' Closes the document held in IDDokumentu with Tryb 1 and logs a text for each known code.
    ''' Other non-zero codes are returned without a log line; the caller deletes the document on any
    ''' non-zero result.
    ''' </summary>
    Public Function JK_XLZamknijDokumentRejestruVAT() As Integer
        '------------------------------
        'Zatwierdz dokument rejestru VAT w grupie XLC
        Dim ZamDok As New XLZamkniecieDokumentuInfo_20220
        With ZamDok
            'Wymagane pola:
            .Wersja = Wersja_API_XL
            .Tryb = 1 '1 Normalne zamknięcie dokumentu, pozostałe możliwości opisane na stronie 8 oraz w programie Kreator
            .GidFirma = GidFirma_XL
        End With

        'Zatwierdzenie dokumentu
        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(IDDokumentu, ZamDok)       'Zatwierdzenie dokumentu w bazie programu Comarch ERP XL (nie powoduje żadnych zmian w księgach firmy)
        Select Case Wynik_XL
            Case 0
                Form_Status_Dodaj_Opis("    Zapisano dokument.")
            Case -1
                Form_Status_Dodaj_Opis("#C    Błąd: API nie zostało aktywowane bądź błąd wersji")
            Case 3
                Form_Status_Dodaj_Opis("#C    Błąd: Nie znaleziono nagłówka dokumentu")
            Case 4
                Form_Status_Dodaj_Opis("#C    Błąd: Dokument nie jest w buforze")
            Case 7
                Form_Status_Dodaj_Opis("#C    Błąd: Nie udało się zmodyfikować płatności")
            Case 16
                Form_Status_Dodaj_Opis("#C    Błąd: Dokument nie posiada kontrahenta")
            Case 106
                Form_Status_Dodaj_Opis("#C    Błąd: Wystąpił DeadLock (błąd DeadLock zgłaszany jest przez serwer bazy danych, gdy nie może zrealizować zleconego zadania, obsługa tego typu błędu polega najczęściej na ponownym wywołaniu procedury)")
            Case 114
                Form_Status_Dodaj_Opis("#C    Błąd: Nie można zatwierdzić dokumentu bez elementów")

            Case 115
                Form_Status_Dodaj_Opis("#C    Błąd: Niepełne dane kontrahenta")

            Case 116
                Form_Status_Dodaj_Opis("#C    Błąd: Przekroczono limit kredytu dla kontrahenta")

            Case 167
                Form_Status_Dodaj_Opis("#C    Błąd: Brak praw do zatwierdzania dokumentu")

            Case 3000 ' Operacja niedozwolona. Anulowanie dokumentu z podanymi datami jest niemożliwe, gdyż należą one do  zamkniętego okresu operacji handlowych.
                Form_Status_Dodaj_Opis("#C    Błąd: Anulowanie dokumentu z podanymi datami jest niemożliwe, gdyż należą one do  zamkniętego okresu operacji handlowych.")
        End Select

        Return Wynik_XL
    End Function

    ''' <summary>
    ''' Deletes the document whose handle is GIDNumer, using Tryb -1. _Wynik_XL is used only in the
    ''' log text, which is written whatever XLZamknijDokument returns here.
    ''' </summary>
    Public Sub JK_XLKasujDokumentRejestruVAT(ByVal GIDNumer As Integer, ByVal _Wynik_XL As Object)
        '------------------------------
        'Usuń dokument rejestru VAT
        Dim ZamDok As New XLZamkniecieDokumentuInfo_20220
        With ZamDok
            'Wymagane pola:
            .Wersja = Wersja_API_XL
            .Tryb = -1
            '-1 Usunięcie całego dokumentu, pozostałe możliwości opisane na stronie 8
            .GidFirma = GidFirma_XL
            .GidNumer = GIDNumer
        End With

        'Usunięcie dokumentu

        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(GIDNumer, ZamDok)
        Form_Status_Dodaj_Opis("#C    Skasowano błędny dokument (" & _Wynik_XL & ").")
    End Sub
    ''' <summary>
    ''' Performs the same normal close as the parameterless overload, but for a given handle. On
    ''' failure it logs only the raw code and leaves that code in Wynik_XL.
    ''' </summary>
    Public Sub JK_XLZamknijDokumentRejestruVAT(ByVal GIDNumer As Integer)
        '------------------------------
        'Zatwierdz dokument rejestru VAT w grupie XLC
        Dim ZamDok As New XLZamkniecieDokumentuInfo_20220
        With ZamDok
            'Wymagane pola:
            .Wersja = Wersja_API_XL
            .Tryb = 1
            '1 Normalne zamknięcie dokumentu, pozostałe możliwości opisane na stronie 8 oraz w programie Kreator
            .GidFirma = GidFirma_XL
            .GidNumer = GIDNumer
        End With

        'Zatwierdzenie dokumentu

        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(GIDNumer, ZamDok)        'Zatwierdzenie dokumentu w bazie programu Comarch ERP XL (nie powoduje żadnych zmian w księgach firmy)
        If Wynik_XL <> 0 Then
            Form_Status_Dodaj_Opis("#C    Błąd: " & Wynik_XL)
            Exit Sub
        End If

        Form_Status_Dodaj_Opis("#C    Skasowano błędny dokument.")


    End Sub

    ''' <summary>
    ''' Adds one VAT line per rate in the order 5%, 8%, 23%. Columns 24/25, 21/22 and 18/19 hold the
    ''' net and VAT amounts. StawkaPod is in hundredths of a percent, so 500 means 5%. Returns False
    ''' if no rate was added, a cell cannot be read or any API call fails; the caller then deletes
    ''' the document.
    ''' </summary>
    Public Function JK_XLDodajPozycjeDokumentRejestruVAT(ByVal GIDNumer As Integer, ByVal _DataTable_FA_row As DataRow) As Boolean
        ' Stays True unless no rate was added, because each failure returns False directly.
        Dim Wynik_Pom As Boolean = True
        Dim Wstawiono_VAT As Boolean = False


        '------------  5% --------------------------
        Dim ZwrVatInfo As New XLVatInfo_20220

        Try
            ' A zero amount skips the rate. An amount or date that cannot be read ends the lines
            ' with False through the Catch below. Dots are turned into commas to match a comma
            ' decimal separator.
            If (JK_Null(_DataTable_FA_row(24), 0).ToString.Replace(".", ",") + 0) <> 0 Then
                ' 5%
                ZwrVatInfo = New XLVatInfo_20220
                With ZwrVatInfo
                    .Wersja = Wersja_API_XL
                    .StawkaPod = 500
                    .Rozliczac = 1
                    ' Uses the same column choice as the header, so each line is declared in the
                    ' header's VAT year and month; keep the two rules in step.
                    If Kontrahent_Akronim <> Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim Then
                        If (_DataTable_FA_row(7) & "") <> "" Then
                            .DeklMiesiac = CDate(_DataTable_FA_row(7)).Month
                            .DeklRok = CDate(_DataTable_FA_row(7)).Year
                        Else
                            .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                            .DeklRok = CDate(_DataTable_FA_row(5)).Year
                        End If
                    Else
                        .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                        .DeklRok = CDate(_DataTable_FA_row(5)).Year
                    End If
                    .FlagaVat = 1
                    .FlagaNB = "N"
                    ' The amount text is passed on as read, with dots turned into commas, so
                    ' "123.45" goes in as "123,45".
                    .Wartosc = _DataTable_FA_row(24).ToString.Replace(".", ",")
                    .WartoscVat = _DataTable_FA_row(25).ToString.Replace(".", ",")
                End With

                ' A refused rate returns at once and leaves any rates already added on the
                ' document; the caller then deletes the whole document.
                Wynik_XL = cdn_api.cdn_api.XLDodajVAT(GIDNumer, ZwrVatInfo)

                If Wynik_XL <> 0 Then
                    Form_Status_Dodaj_Opis("#C    Błąd: " & Wynik_XL)
                    Return False
                Else
                    Wstawiono_VAT = True
                End If
            End If


        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C    Błąd: " & ex.Message)
            Return False
        End Try
        '------------ 8% --------------------------

        Try
            ' For example, if column 24 holds 0 and column 21 holds "100.00", the 5% rate is
            ' skipped and an 800 line is added here, so the function returns True.
            If (JK_Null(_DataTable_FA_row(21), 0).ToString.Replace(".", ",") + 0) <> 0 Then
                ' 8%
                ZwrVatInfo = New XLVatInfo_20220
                With ZwrVatInfo
                    .Wersja = Wersja_API_XL
                    .StawkaPod = 800
                    .Rozliczac = 1
                    If Kontrahent_Akronim <> Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim Then
                        If (_DataTable_FA_row(7) & "") <> "" Then
                            .DeklMiesiac = CDate(_DataTable_FA_row(7)).Month
                            .DeklRok = CDate(_DataTable_FA_row(7)).Year
                        Else
                            .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                            .DeklRok = CDate(_DataTable_FA_row(5)).Year
                        End If
                    Else
                        .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                        .DeklRok = CDate(_DataTable_FA_row(5)).Year
                    End If
                    .FlagaVat = 1
                    .FlagaNB = "N"
                    .Wartosc = _DataTable_FA_row(21).ToString.Replace(".", ",")
                    .WartoscVat = _DataTable_FA_row(22).ToString.Replace(".", ",")
                End With

                Wynik_XL = cdn_api.cdn_api.XLDodajVAT(GIDNumer, ZwrVatInfo)

                If Wynik_XL <> 0 Then
                    Form_Status_Dodaj_Opis("#C    Błąd: " & Wynik_XL)
                    Return False
                Else
                    Wstawiono_VAT = True
                End If

            End If
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C    Błąd: " & ex.Message)
            Return False
        End Try
        '------------ 23% --------------------------

        Try
            If (JK_Null(_DataTable_FA_row(18), 0).ToString.Replace(".", ",") + 0) <> 0 Then
                ' 23%
                ZwrVatInfo = New XLVatInfo_20220
                With ZwrVatInfo
                    .Wersja = Wersja_API_XL
                    .StawkaPod = 2300
                    .Rozliczac = 1
                    If Kontrahent_Akronim <> Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim Then
                        If (_DataTable_FA_row(7) & "") <> "" Then
                            .DeklMiesiac = CDate(_DataTable_FA_row(7)).Month
                            .DeklRok = CDate(_DataTable_FA_row(7)).Year
                        Else
                            .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                            .DeklRok = CDate(_DataTable_FA_row(5)).Year
                        End If
                    Else
                        .DeklMiesiac = CDate(_DataTable_FA_row(5)).Month
                        .DeklRok = CDate(_DataTable_FA_row(5)).Year
                    End If
                    .FlagaVat = 1
                    .FlagaNB = "N"
                    .Wartosc = _DataTable_FA_row(18).ToString.Replace(".", ",")
                    .WartoscVat = _DataTable_FA_row(19).ToString.Replace(".", ",")
                End With

                Wynik_XL = cdn_api.cdn_api.XLDodajVAT(GIDNumer, ZwrVatInfo)

                If Wynik_XL <> 0 Then
                    Form_Status_Dodaj_Opis("#C    Błąd: " & Wynik_XL)
                    Return False
                Else
                    Wstawiono_VAT = True
                End If
            End If

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C    Błąd: " & ex.Message)
            Return False
        End Try

        ' Reached only when no step failed, so False here means every net amount was zero.
        If Wstawiono_VAT = False Then
            Wynik_Pom = False ' nie dodaj dokumentu
        Else
            ' Dodawanie do dokumentu rejestru VAT powiodło się.
        End If

        Return Wynik_Pom
    End Function

    ''' <summary>
    ''' Returns True only when XLLogin returns 0. Any exception while reading the settings or
    ''' logging in is logged and returns False.
    ''' </summary>
    Public Function LogowanieAutomatyczne_XL() As Boolean
        Dim WynikLog As Boolean = False
        Form_Status_Dodaj_Opis("Rozpoczynam logowanie...")


        Try

            Dim Operator_CDN_XL As String = CStr(Rejestr_Odczytaj("Nakladka_Operator"))
            Dim Haslo_CDN_XL As String = JK_Kr(CStr(Rejestr_Odczytaj("Nakladka_Haslo")), False)


            ' IIf evaluates both branches, so the combo box text and Serwer_Baza are read
            ' whichever one is used. With a licence number above 0, the database is the text
            ' before the first semicolon; otherwise it is Serwer_Baza with ERPXL_ removed, so
            ' ERPXL_Firma becomes Firma.
            Dim myFirma As String = IIf(_Licencja_WersjaNr > 0, Form1.ComboBox_Importuj_Do_Firmy.Text.Split(";")(0), Replace(CStr(Rejestr_Odczytaj("Serwer_Baza")), "ERPXL_", ""))

            System.Environment.CurrentDirectory = Rejestr_Odczytaj("Ścieżka do XL-a").ToString.Trim
            My.Computer.FileSystem.CurrentDirectory = Rejestr_Odczytaj("Ścieżka do XL-a").ToString.Trim

            ' Cleared before XLLogin, which receives Sesja_XL to hold the new session.
            Sesja_XL = 0
            Wynik_XL = 0

            Dim LoginInfo As New XLLoginInfo_20220
            LoginInfo.Wersja = Wersja_API_XL 'podaj wersję API dla której została napisana aplikacja

            ' The assembly name identifies this program to the API.
            LoginInfo.ProgramID = My.Application.Info.AssemblyName
            LoginInfo.Baza = myFirma
            LoginInfo.OpeIdent = CStr(Rejestr_Odczytaj("Operator"))
            LoginInfo.OpeHaslo = CStr(Rejestr_Odczytaj("Hasło"))
            LoginInfo.TrybWsadowy = 1


            Wynik_XL = cdn_api.cdn_api.XLLogin(LoginInfo, Sesja_XL)
            If Wynik_XL <> 0 Then
                Form_Status_Dodaj_Opis("#CBłąd logowania: " & Wynik_XL)
                Return False
            Else
                Form_Status_Dodaj_Opis("Logowanie do poprawne.")
                Return True
            End If
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd logowania! " & vbCr & vbLf & Wynik_XL & vbCr & vbLf & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns the logout code, which is 0 on success; a failure is only logged.
    ''' </summary>
    Public Function Wyloguj_XL() As Integer
        '---------------
        ' WYLOGOWANIE
        Wynik_XL = cdn_api.cdn_api.XLLogout(Sesja_XL)       'wylogowanie

        If Wynik_XL <> 0 Then
            Form_Status_Dodaj_Opis("#CBłąd wylogowywania: " & Wynik_XL)
        Else
            Form_Status_Dodaj_Opis("Wylogowywano poprawnie.")

        End If
        Return Wynik_XL
    End Function
    ''' <summary>
    ''' Counts days from the fixed base date in the code. The year and month are added as offsets to
    ''' a fixed anchor to reach the first of the input's month, the days from the base date to that
    ''' point are counted, and Day - 1 is added. Only year, month and day are used, so the time of
    ''' day is dropped, and two dates one day apart give numbers one apart.
    ''' </summary>
    Public Function JK_Data2XL(ByVal _Data As Date) As Integer
        Return CInt(DateDiff(DateInterval.Day, CDate("1800-12-28"), DateAdd(DateInterval.Month, Month(_Data) - 1, DateAdd(DateInterval.Year, Year(_Data) - 2000, CDate("2000-01-01")))) + _Data.Day - 1)
    End Function

    ''' <summary>
    ''' Returns the GIDNumer of the first CDN.KntKarty row with the cleaned NIP, or of the one-off
    ''' contractor when the NIP is empty or BRAK, and sets Kontrahent_Akronim and Kontrahent_Nazwa1
    ''' on a match. When nothing matches, it adds the contractor instead.
    ''' </summary>
    Public Function JK_XLOddajKontrahenta(ByVal pom_tab_TraNag_row As DataRow) As Integer
        ' Szukanie kontrahenta
        Dim Knt_Nip As String = pom_tab_TraNag_row(16).ToString.Replace(" ", "").Replace("-", "").Replace(".", "").Trim
        If Not IsNumeric(Mid(Knt_Nip, 1, 2)) And Knt_Nip.ToUpper.Trim <> "BRAK" Then
            Knt_Nip = Mid(Knt_Nip, 3)
        End If

        ' Quotes in the NIP are doubled; the one-off akronim from the registry is inserted as
        ' read.
        Dim Dt_Kontrahenci As DataTable = Tabela_Select("Knt_Akronim, Knt_Nazwa1, Knt_GIDNumer", "CDN.KntKarty", _
                                                        IIf(Knt_Nip.ToUpper.Trim = "BRAK" Or Knt_Nip.ToUpper = "", "Knt_Akronim = '" & Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim & "'", "Knt_Nip='" & Knt_Nip.Replace("'", "''") & "'"), "")
        If Dt_Kontrahenci.Rows.Count > 0 Then
            Kontrahent_Akronim = CStr(Dt_Kontrahenci.Rows(0)("Knt_Akronim"))
            Kontrahent_Nazwa1 = CStr(Dt_Kontrahenci.Rows(0)("Knt_Nazwa1"))
            Form_Status_Dodaj_Opis("Kontrahent: [" & Kontrahent_Akronim & "] " & Kontrahent_Nazwa1)
            Return CInt(Dt_Kontrahenci.Rows(0)("Knt_GIDNumer"))
        Else
            ' The add path sets the same two module fields and returns -1 on failure.
            Return JK_XLDodajKontrahenta(pom_tab_TraNag_row)
        End If

    End Function

    ''' <summary>
    ''' Adds a contractor with Tryb 3 and returns its new GIDNumer, or -1 when the add is refused or
    ''' throws. The akronim is the cleaned NIP, or the one-off akronim when the NIP is empty or
    ''' BRAK.
    ''' </summary>
    Public Function JK_XLDodajKontrahenta(ByVal pom_tab_TraNag_row As DataRow) As Integer
        Dim Knt_GIDNumer As Integer = -1

        Try

            Dim Knt_GIDNumer_Out As Integer = 0

            ' Dodawanie kontrahenta
            Dim ZwrInfo As New XLKontrahentInfo_20220
            ZwrInfo.Wersja = Wersja_API_XL
            ZwrInfo.Tryb = 3    '2 = aktualizacja, 3 = dodawanie, 4 = zapisanie
            ' Mirrors the lookup's cleaning, so the NIP that is added matches the value the lookup
            ' searches for.
            Dim Knt_Nip As String = pom_tab_TraNag_row(16).ToString.Replace(" ", "").Replace("-", "").Replace(".", "").Trim
            If Not IsNumeric(Mid(Knt_Nip, 1, 2)) And Knt_Nip.ToUpper <> "BRAK" Then
                Knt_Nip = Mid(Knt_Nip, 3)
            End If
            If Knt_Nip.ToUpper.Trim = "BRAK" Or Knt_Nip = "" Then
                ZwrInfo.NipE = ""
                ZwrInfo.Akronim = Rejestr_Odczytaj("Kontrahent jednorazowy").ToString.Trim
            Else
                ZwrInfo.NipE = Knt_Nip.Trim
                ZwrInfo.Akronim = ZwrInfo.NipE
            End If
            ' Set before the API call, so the module field holds this akronim even when the add
            ' fails.
            Kontrahent_Akronim = ZwrInfo.Akronim
            ZwrInfo.LimitTerminowy = 2
            ZwrInfo.MaxLimitWart = "999999999"
            ZwrInfo.MaxDniPoTerminie = 999
            ' The name is cut into up to three 50-character parts: characters 1 to 50, 51 to 100
            ' and 101 to 150. Anything past character 150 is dropped.
            ZwrInfo.Nazwa1 = Mid(pom_tab_TraNag_row(9) & "", 1, 50)
            Kontrahent_Nazwa1 = ZwrInfo.Nazwa1
            ZwrInfo.Nazwa2 = Mid(pom_tab_TraNag_row(9) & "", 51, 50)

            ZwrInfo.Nazwa3 = Mid(pom_tab_TraNag_row(9) & "", 101, 50)

            ' Adres w formacie: ulica, miasto, kod pocztowy

            If JK_Null(pom_tab_TraNag_row(10), "").ToString.Trim <> "" Then
                ' Each part of the comma-split address is read separately, so a missing part falls
                ' back only for its own field. For example, "A, B, C" gives street A, city B and
                ' postal code C, while "A, B" keeps A and B, sets the postal code to 00-000 and
                ' logs a line.
                Try
                    ZwrInfo.KodP = (JK_Null(pom_tab_TraNag_row(10), "")).ToString.Split(",")(2).Trim
                Catch ex As Exception
                    ZwrInfo.KodP = "00-000"
                    Form_Status_Dodaj_Opis( _
                        "#C    Błąd: Błędny adres (kod pocztowy): " & JK_Null(pom_tab_TraNag_row(10), ""))
                End Try

                Try
                    ZwrInfo.Miasto = (JK_Null(pom_tab_TraNag_row(10), "")).ToString.Split(",")(1).Trim
                Catch ex As Exception
                    ZwrInfo.Miasto = "BRAK"
                    Form_Status_Dodaj_Opis( _
                        "#C    Błąd: Błędny adres (miasto): " & JK_Null(pom_tab_TraNag_row(10), ""))
                End Try

                Try
                    ZwrInfo.Ulica = (JK_Null(pom_tab_TraNag_row(10), "")).ToString.Split(",")(0).Trim
                Catch ex As Exception
                    ZwrInfo.Ulica = "BRAK"
                    Form_Status_Dodaj_Opis( _
                        "#C    Błąd: Błędny adres (ulica): " & JK_Null(pom_tab_TraNag_row(10), ""))
                End Try
            End If
            ' Knt_GIDNumer_Out carries the new contractor's GIDNumer, which is returned below.
            Dim Wynik_Knt As Integer = cdn_api.cdn_api.XLNowyKontrahent(Sesja_XL, Knt_GIDNumer_Out, ZwrInfo)
            If Wynik_Knt <> 0 Then
                Form_Status_Dodaj_Opis("#C    Błąd: Nie dodano kontrahenta [" & ZwrInfo.Akronim & "]: " & Wynik_Knt)
                Return -1
            End If
            Form_Status_Dodaj_Opis("#PDodano kontrahenta: [" & ZwrInfo.Akronim & "] " & ZwrInfo.Nazwa1)

            Knt_GIDNumer = Knt_GIDNumer_Out
        Catch ex As Exception
            ' An exception gives -1 here, as does a refused add above; the caller then skips the invoice.
            Knt_GIDNumer = -1
        End Try
        Return Knt_GIDNumer

    End Function
End Module

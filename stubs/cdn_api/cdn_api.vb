' Stand-in for the ERP system's API (cdn_api). The ERP system itself can't be had here: these
' functions do its work in the ERP database, the SQLite file CDN.db that the SQL Server stand-in
' (stubs/SqlServer) serves, found in the current folder at login. 0 means success.

Public Class cdn_api
    Private Shared ReadOnly Sesje As New Dictionary(Of Integer, SqliteConnection)
    Private Shared ReadOnly Dokumenty As New Dictionary(Of Integer, SqliteConnection)
    Private Shared Ostatnia_Sesja As Integer

    Private Shared Function Wykonaj(ByVal Baza As SqliteConnection, ByVal SQL As String, ParamArray Wartosci() As Object) As Object
        Using Polecenie As New SqliteCommand(SQL, Baza)
            For i As Integer = 0 To Wartosci.Length - 1
                Polecenie.Parameters.AddWithValue("@p" & i, Wartosci(i))
            Next
            Return Polecenie.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Kwota(ByVal Tekst As String) As Double
        Return Double.Parse(Tekst.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Every field of Info is ignored here, so the operator, password and version are never checked
    ''' as the ERP API checks them; a session opens whenever CDN.db exists.
    ''' </summary>
    Public Shared Function XLLogin(ByVal Info As XLLoginInfo_20220, ByRef Sesja As Integer) As Integer
        Dim Plik As String = IO.Path.Combine(Environment.CurrentDirectory, "CDN.db")
        If Not IO.File.Exists(Plik) Then Return 1
        Dim Baza As New SqliteConnection("Data Source=" & Plik)
        Baza.Open()
        Wykonaj(Baza, "PRAGMA busy_timeout = 10000")
        Ostatnia_Sesja += 1
        Sesja = Ostatnia_Sesja
        Sesje(Sesja) = Baza
        Return 0
    End Function

    Public Shared Function XLLogout(ByVal Sesja As Integer) As Integer
        If Not Sesje.ContainsKey(Sesja) Then Return 1
        Sesje(Sesja).Close()
        Sesje.Remove(Sesja)
        Return 0
    End Function

    ''' <summary>
    ''' Only the acronym, names, NIP and address of Info are stored; Tryb and the credit-limit
    ''' fields, which the ERP API applies to the card, are ignored in this stub.
    ''' </summary>
    Public Shared Function XLNowyKontrahent(ByVal Sesja As Integer, ByRef Numer As Integer, ByVal Info As XLKontrahentInfo_20220) As Integer
        If Not Sesje.ContainsKey(Sesja) Then Return 1
        Dim Baza As SqliteConnection = Sesje(Sesja)
        If Wykonaj(Baza, "SELECT COUNT(*) FROM KntKarty WHERE Knt_Akronim = @p0", Info.Akronim) > 0 Then Return 2
        Numer = Wykonaj(Baza, "INSERT INTO KntKarty (Knt_Akronim, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_Nip, Knt_KodP, Knt_Miasto, Knt_Ulica) " &
                        "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7); SELECT last_insert_rowid()",
                        Info.Akronim, Info.Nazwa1, Info.Nazwa2, Info.Nazwa3, Info.NipE, Info.KodP, Info.Miasto, Info.Ulica)
        Return 0
    End Function

    ''' <summary>Adds an open document (in the buffer) for a customer that exists (else 16).</summary>
    Public Shared Function XLNowyDokument(ByVal Sesja As Integer, ByRef Dokument As Integer, ByVal Info As XLDokumentNagInfo_20220) As Integer
        If Not Sesje.ContainsKey(Sesja) Then Return 1
        Dim Baza As SqliteConnection = Sesje(Sesja)
        Dim Kontrahent As Object = Wykonaj(Baza, "SELECT Knt_GIDNumer FROM KntKarty WHERE Knt_Akronim = @p0", Info.Akronim)
        If Kontrahent Is Nothing Then Return 16
        ' Only the listed header fields are stored; Korekta, Avista, Forma, Rozliczac, NB and the
        ' other fields of Info are ignored in this stub.
        Dokument = Wykonaj(Baza, "INSERT INTO TraNag (TrN_GIDTyp, TrN_GIDFirma, TrN_Rejestr, TrN_KntNumer, TrN_DokumentObcy, TrN_Data, TrN_DataSpr, " &
                           "TrN_DataVat, TrN_RokVAT, TrN_MiesiacVAT, TrN_Opis, TrN_Bufor) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, 1); " &
                           "SELECT last_insert_rowid()", Info.Typ, Info.GIDFirma, Info.Rejestr, Kontrahent, Info.DokumentObcy, Info.Data, Info.DataSpr,
                           Info.DataVat, Info.RokVAT, Info.MiesiacVAT, Info.Opis)
        Info.GIDNumer = Dokument
        Dokumenty(Dokument) = Baza
        Return 0
    End Function

    ''' <summary>The document's state: 3 when there is none, 4 when it is closed, else 0.</summary>
    Private Shared Function Stan(ByVal Dokument As Integer) As Integer
        If Not Dokumenty.ContainsKey(Dokument) Then Return 3
        Dim Bufor As Object = Wykonaj(Dokumenty(Dokument), "SELECT TrN_Bufor FROM TraNag WHERE TrN_GIDNumer = @p0", Dokument)
        If Bufor Is Nothing Then Return 3
        Return If(Bufor = 1, 0, 4)
    End Function

    Public Shared Function XLDodajVAT(ByVal Dokument As Integer, ByVal Info As XLVatInfo_20220) As Integer
        Dim Blad As Integer = Stan(Dokument)
        If Blad <> 0 Then Return Blad
        Wykonaj(Dokumenty(Dokument), "INSERT INTO TraVat (TrV_GIDNumer, TrV_StawkaPod, TrV_Netto, TrV_Vat, TrV_DeklRok, TrV_DeklMiesiac) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", Dokument, Info.StawkaPod, Kwota(Info.Wartosc), Kwota(Info.WartoscVat), Info.DeklRok, Info.DeklMiesiac)
        Return 0
    End Function

    ''' <summary>Tryb 1 closes the document (114 without VAT lines); Tryb -1 deletes it with its lines.</summary>
    Public Shared Function XLZamknijDokument(ByVal Dokument As Integer, ByVal Info As XLZamkniecieDokumentuInfo_20220) As Integer
        Dim Blad As Integer = Stan(Dokument)
        If Blad <> 0 Then Return Blad
        Dim Baza As SqliteConnection = Dokumenty(Dokument)
        If Info.Tryb = -1 Then
            Wykonaj(Baza, "DELETE FROM TraVat WHERE TrV_GIDNumer = @p0; DELETE FROM TraNag WHERE TrN_GIDNumer = @p0", Dokument)
            Dokumenty.Remove(Dokument)
            Return 0
        End If
        If Wykonaj(Baza, "SELECT COUNT(*) FROM TraVat WHERE TrV_GIDNumer = @p0", Dokument) = 0 Then Return 114
        Wykonaj(Baza, "UPDATE TraNag SET TrN_Bufor = 0 WHERE TrN_GIDNumer = @p0", Dokument)
        Return 0
    End Function
End Class

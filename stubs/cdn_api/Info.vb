' Stand-in for the ERP system's API (cdn_api): the info structures the program fills in.
Public Class XLLoginInfo_20220
    Public Wersja As Integer
    Public ProgramID As String
    Public Baza As String
    Public OpeIdent As String
    Public OpeHaslo As String
    Public TrybWsadowy As Integer
End Class

Public Class XLKontrahentInfo_20220
    Public Wersja As Integer
    Public Tryb As Integer
    Public Akronim As String
    Public NipE As String
    Public Nazwa1 As String
    Public Nazwa2 As String
    Public Nazwa3 As String
    Public KodP As String
    Public Miasto As String
    Public Ulica As String
    Public LimitTerminowy As Integer
    Public MaxLimitWart As String
    Public MaxDniPoTerminie As Integer
End Class

Public Class XLDokumentNagInfo_20220
    Public Wersja As Integer
    Public Tryb As Integer
    Public Typ As Integer
    Public ZwrTyp As Integer
    Public Korekta As Integer
    Public Docelowy As String
    Public GIDFirma As Integer
    Public GIDNumer As Integer
    Public Rejestr As String
    Public Avista As Integer
    Public Akronim As String
    Public NB As String
    Public Data As Integer
    Public DataSpr As Integer
    Public DataVat As Integer
    Public RokVAT As Integer
    Public MiesiacVAT As Integer
    Public Rozliczac As Integer
    Public Struktura As Integer
    Public DokumentObcy As String
    Public Forma As Integer
    Public Opis As String
End Class

Public Class XLVatInfo_20220
    Public Wersja As Integer
    Public StawkaPod As Integer
    Public Rozliczac As Integer
    Public DeklMiesiac As Integer
    Public DeklRok As Integer
    Public FlagaVat As Integer
    Public FlagaNB As String
    Public Wartosc As String
    Public WartoscVat As String
End Class

Public Class XLZamkniecieDokumentuInfo_20220
    Public Wersja As Integer
    Public Tryb As Integer
    Public GidFirma As Integer
    Public GidNumer As Integer
End Class

''' <summary>
''' In this stub the element structure has no fields at all, whereas the ERP API's own structure
''' carries the element's data.
''' </summary>
Public Class XLDokumentElemInfo_20220
End Class

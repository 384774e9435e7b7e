''' <summary>
''' The licence check. No key exists for this build, so it is the demo edition; nothing sets these
''' otherwise.
''' </summary>
Public Module Module_JK_Licencja
    Public ReadOnly _Czy_Wersja_Demo As Boolean = True
    Public ReadOnly _Licencja_WersjaNr As Integer = 0
    Public ReadOnly _Licencja_Wersja As String = "DEMO"

    ''' <summary>True when the database has no licence, with a message when Komunikat is True.</summary>
    Public Function Sprawdz_Licencje_Bazy(ByVal Baza As String, ByVal Komunikat As Boolean) As Boolean
        If Komunikat Then
            JK_Komunikat(_Tlo.Informacja, _Ikona.Informacja, "Licencja", "Baza " & Baza & " nie posiada licencji.|Program działa w wersji DEMO.", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        End If
        Return True
    End Function
End Module

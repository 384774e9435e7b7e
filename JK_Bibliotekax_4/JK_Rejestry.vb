''' <summary>
''' The program's settings under HKEY_CURRENT_USER\Software\JK\(the program's assembly name).
''' </summary>
Public Module JK_Rejestry
    Friend ReadOnly Klucz_Programu As String = "HKEY_CURRENT_USER\Software\JK\" &
        If(Reflection.Assembly.GetEntryAssembly()?.GetName().Name, "JK")

    ''' <summary>The stored text, "" when none. The program always passes the flag as False.</summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, Optional ByVal Flaga As Boolean = False) As String
        Return If(Microsoft.Win32.Registry.GetValue(Klucz_Programu, Nazwa, ""), "").ToString
    End Function

    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As String, Optional ByVal Flaga As Boolean = False)
        Microsoft.Win32.Registry.SetValue(Klucz_Programu, Nazwa, Wartosc)
    End Sub
End Module

Public Module JK_Struktury
    Public Class MyApp_Par_Dodatkowe_Class
        Public Lista As New List(Of Par_Dodatkowy)

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                ComboBox
            End Enum

            Public Nazwa As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Elementy As String()
        End Class

        ''' <summary>
        ''' Registers a setting (name, type, items: what the configuration dialog shows) and stores its default in the registry when no value is stored yet.
        ''' </summary>
        Public Sub AddNew(ByVal Nazwa As String, ByVal Wartosc_Domyslna As String, Optional ByVal Opis As String = "",
                          Optional ByVal Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst,
                          Optional ByVal Elementy As String() = Nothing)
            Lista.Add(New Par_Dodatkowy With {.Nazwa = Nazwa, .Typ = Typ, .Elementy = Elementy})
            If Microsoft.Win32.Registry.GetValue(Klucz_Programu, Nazwa, Nothing) Is Nothing Then
                Rejestr_Zapisz(Nazwa, Wartosc_Domyslna)
            End If
        End Sub
    End Class
End Module

Public Module Module_JK_Funkcje
    ''' <summary>The text ending in Znak: appended when missing.</summary>
    Public Function JK_LastChar(ByVal Tekst As String, ByVal Znak As String) As String
        If Tekst.EndsWith(Znak) Then Return Tekst
        Return Tekst & Znak
    End Function

    ''' <summary>Domyslna for Nothing or DBNull, else the value itself.</summary>
    Public Function JK_Null(ByVal Wartosc As Object, ByVal Domyslna As Object) As Object
        If Wartosc Is Nothing OrElse IsDBNull(Wartosc) Then Return Domyslna
        Return Wartosc
    End Function

    ''' <summary>
    ''' Reports the error just caught (Err) to the status log, in a message and in the active form's
    ''' status bar, each as its JK_Module1 flag says.
    ''' </summary>
    Public Sub JK_obsluga_bledow()
        Dim Opis As String = "Błąd: " & Err.Description
        If _Bledy_Do_Logu Then Form_Status_Dodaj_Opis("#C" & Opis)
        If _Bledy_Do_Statusu AndAlso TypeOf Form.ActiveForm Is Form_Pusta Then
            CType(Form.ActiveForm, Form_Pusta).TSL_Status.Text = Opis
        End If
        If _Bledy_Do_Komunikatu Then
            JK_Komunikat(_Tlo.Informacja, _Ikona.Błąd, "Błąd", Opis, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With Ukryj True the text is hidden one way (a hash); nothing reads it back. With False the
    ''' text comes back as given.
    ''' </summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal Ukryj As Boolean, Optional ByVal Klucz As String = "") As String
        If Not Ukryj Then Return Tekst
        Using Skrot As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return Convert.ToBase64String(Skrot.ComputeHash(Text.Encoding.UTF8.GetBytes(Klucz & Tekst)))
        End Using
    End Function
End Module

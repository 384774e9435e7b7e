''' <summary>
''' Holds the enums that JK_Komunikat takes to choose its background, icon and buttons, and a helper
''' that gives a form's buttons a flat look only while the mouse is over them.
''' </summary>
Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Informacja
        Informacja_Z_Procedura
    End Enum

    Public Enum _Ikona
        Informacja
        Błąd
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    ''' <summary>
    ''' The form's buttons show their FlatAppearance.BorderColor while the mouse is over them.
    ''' </summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal Form As Form)
        ' Only the form's direct children are walked, so buttons inside panels or other containers
        ' get no handlers.
        For Each Kontrolka As Control In Form.Controls
            If TypeOf Kontrolka Is Button Then
                AddHandler Kontrolka.MouseEnter, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler Kontrolka.MouseLeave, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Standard
            End If
        Next
    End Sub
End Module

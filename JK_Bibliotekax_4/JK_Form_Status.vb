''' <summary>
''' The status log window. A line starting "#C" is an error (red), "#P" a success (green).
''' </summary>
Public Class JK_Form_Status
    Inherits Form

    Public RTB_Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .BackColor = Color.White}

    Public Sub New()
        Text = "Status"
        Size = New Size(600, 400)
        Controls.Add(RTB_Opis)
    End Sub

    Public Sub Dodaj_Opis(ByVal Opis As String)
        Dim Kolor As Color = Color.Black
        If Opis.StartsWith("#C") Then Kolor = Color.Red
        If Opis.StartsWith("#P") Then Kolor = Color.Green
        If Kolor <> Color.Black Then Opis = Opis.Substring(2)
        RTB_Opis.SelectionStart = RTB_Opis.TextLength
        RTB_Opis.SelectionColor = Kolor
        RTB_Opis.AppendText(Opis & vbLf)
        RTB_Opis.ScrollToCaret()
        Refresh()
    End Sub
End Class

Public Module Module_Form_Status
    Public Form_Status As JK_Form_Status = Nothing

    ''' <summary>
    ''' Adds a line to the status log, showing the window (not modal) at the first line. The program
    ''' passes the other arguments as False and ""; they change nothing here.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String, Optional ByVal Parametr2 As Boolean = False, Optional ByVal Parametr3 As String = "", Optional ByVal Parametr4 As Boolean = False, Optional ByVal Parametr5 As Boolean = False)
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then
            Form_Status = New JK_Form_Status
        End If
        If Not Form_Status.Visible Then Form_Status.Show()
        Form_Status.Dodaj_Opis(Opis)
    End Sub
End Module

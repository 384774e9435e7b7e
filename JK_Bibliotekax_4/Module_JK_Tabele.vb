''' <summary>
''' Keeps one shared SQL Server connection and command for the whole program, with the helpers that
''' use them. Ustal_Connection has to succeed first: it loads the server settings from the registry
''' and goes round a connection dialog until the connection opens or the user cancels. Tabela_Select
''' and Tabela_WykonajPolecenie build SQL by concatenating their arguments. They pass any failure to
''' JK_obsluga_bledow rather than throwing, so callers see an empty table or no change.
''' </summary>
Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean
    Public _Wspolpraca_Z_Subiekt As Boolean

    Public _Serwer As String = ""
    Public _Serwer_Baza As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean

    Public Connection_Baza As SqlClient.SqlConnection
    ''' <summary>
    ''' Created only after Connection_Baza opens, so until Ustal_Connection succeeds it is Nothing
    ''' and Tabela_WykonajPolecenie fails into JK_obsluga_bledow.
    ''' </summary>
    Public Tabela_WykonajPolecenie_Baza_Command As SqlClient.SqlCommand

    ''' <summary>
    ''' Opens Connection_Baza with the server settings from the registry. While it can't open, a
    ''' connection dialog shows them with the error. Success stores them and sets Form.Tag = True;
    ''' Cancel sets Form.Tag = False. The program passes True, "KB;KP", True; they change nothing here.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal Form As Form, ByVal Parametr2 As Boolean, ByVal Parametr3 As String, ByVal Parametr4 As Boolean)
        _Serwer = Rejestr_Odczytaj("Serwer")
        _Serwer_Baza = Rejestr_Odczytaj("Serwer_Baza")
        _Serwer_User = Rejestr_Odczytaj("Serwer_User")
        _Serwer_Haslo = Rejestr_Odczytaj("Serwer_Haslo")
        ' Shown only while the server is empty at the start; it is never reset, so clearing the
        ' server later shows the last connection error instead.
        Dim Blad As String = "Podaj serwer i bazę danych."
        Do
            If _Serwer <> "" Then
                Try
                    ' An empty user name means Windows login: with server SRV, database DB and no
                    ' user the string is Data Source=SRV;Initial Catalog=DB;Integrated
                    ' Security=True, and with user u it ends user id=u;password=p.
                    _Serwer_Integrated_Security = (_Serwer_User = "")
                    Connection_Baza = New SqlClient.SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & _Serwer_Baza & ";" &
                        IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo))
                    Connection_Baza.Open()
                    Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = 15, .CommandType = CommandType.Text}
                    ' The registry is written only after Open succeeds, so it keeps the last
                    ' settings that worked and never values from a failed attempt.
                    Rejestr_Zapisz("Serwer", _Serwer)
                    Rejestr_Zapisz("Serwer_Baza", _Serwer_Baza)
                    Rejestr_Zapisz("Serwer_User", _Serwer_User)
                    Rejestr_Zapisz("Serwer_Haslo", _Serwer_Haslo)
                    Form.Tag = True
                    Return
                Catch ex As Exception
                    Blad = ex.Message
                End Try
            End If
            Using Okno As New JK_Form_Polaczenie
                Okno.TB_Serwer.Text = _Serwer
                Okno.TB_Baza.Text = _Serwer_Baza
                Okno.TB_User.Text = _Serwer_User
                Okno.TB_Haslo.Text = _Serwer_Haslo
                Okno.L_Blad.Text = Blad
                ' Any result but OK, including closing the window, ends the loop without a
                ' connection.
                If Okno.ShowDialog() <> DialogResult.OK Then
                    Form.Tag = False
                    Return
                End If
                ' Server, database and user are trimmed; the password below is kept exactly as
                ' typed, spaces included.
                _Serwer = Okno.TB_Serwer.Text.Trim
                _Serwer_Baza = Okno.TB_Baza.Text.Trim
                _Serwer_User = Okno.TB_User.Text.Trim
                _Serwer_Haslo = Okno.TB_Haslo.Text
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' SELECT Pola FROM Tabela [WHERE Warunek] [ORDER BY Sortowanie] on Connection_Baza. On an error,
    ''' JK_obsluga_bledow and an empty table.
    ''' </summary>
    Public Function Tabela_Select(ByVal Pola As String, ByVal Tabela As String, ByVal Warunek As String, ByVal Sortowanie As String,
                                  Optional ByVal Parametr5 As Boolean = False, Optional ByVal Parametr6 As Integer = 0) As DataTable
        Dim Wynik As New DataTable
        Try
            ' Example: Pola "*", Tabela "T", Warunek "A=1", Sortowanie "" give SELECT * FROM T
            ' WHERE A=1; the parts go in as given, so the caller must pass valid SQL with its own
            ' quoting.
            Dim SQL As String = "SELECT " & Pola & " FROM " & Tabela
            If Warunek <> "" Then SQL &= " WHERE " & Warunek
            If Sortowanie <> "" Then SQL &= " ORDER BY " & Sortowanie
            Using Adapter As New SqlClient.SqlDataAdapter(SQL, Connection_Baza)
                Adapter.Fill(Wynik)
            End Using
        Catch ex As Exception
            JK_obsluga_bledow()
            ' A fresh table replaces any rows Fill added before the error, so the caller gets
            ' either all rows or none.
            Wynik = New DataTable
        End Try
        Return Wynik
    End Function

    ''' <summary>Runs the statement through the prepared command; errors go to JK_obsluga_bledow.</summary>
    Public Sub Tabela_WykonajPolecenie(ByVal SQL As String)
        Try
            ' The one shared command is reused, so each call overwrites its text, and its
            ' 15-second timeout applies to every statement.
            Tabela_WykonajPolecenie_Baza_Command.CommandText = SQL
            Tabela_WykonajPolecenie_Baza_Command.ExecuteNonQuery()
        Catch ex As Exception
            JK_obsluga_bledow()
        End Try
    End Sub

    ''' <summary>Writes the server and database now in use to the status log.</summary>
    Public Sub Tabela_STAT()
        ' It reads whatever Connection_Baza last held, so after a cancelled dialog this may be the
        ' connection that failed to open.
        Form_Status_Dodaj_Opis("Serwer: " & Connection_Baza.DataSource & ", baza: " & Connection_Baza.Database)
    End Sub
End Module

''' <summary>
''' The connection dialog: server, database, user, password and the last error.
''' </summary>
Public Class JK_Form_Polaczenie
    Inherits Form

    Public TB_Serwer As New TextBox
    Public TB_Baza As New TextBox
    Public TB_User As New TextBox
    Public TB_Haslo As New TextBox With {.UseSystemPasswordChar = True}
    Public L_Blad As New Label With {.ForeColor = Color.Red, .Location = New Point(10, 130), .Size = New Size(330, 45)}

    Public Sub New()
        Text = "Połączenie z serwerem SQL"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(350, 215)
        Dim Pola() As TextBox = {TB_Serwer, TB_Baza, TB_User, TB_Haslo}
        Dim Opisy() As String = {"Serwer", "Baza danych", "Użytkownik", "Hasło"}
        For i As Integer = 0 To 3
            Controls.Add(New Label With {.Text = Opisy(i), .Location = New Point(10, 13 + i * 28), .AutoSize = True})
            Pola(i).Location = New Point(110, 10 + i * 28)
            Pola(i).Width = 230
            Controls.Add(Pola(i))
        Next
        Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(184, 182)}
        Dim Anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Location = New Point(265, 182)}
        Controls.AddRange({L_Blad, OK, Anuluj})
        ' Enter confirms and Esc cancels, giving the DialogResult that Ustal_Connection checks.
        AcceptButton = OK
        CancelButton = Anuluj
    End Sub
End Class

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the SQL Server stand-in on a temporary folder, the settings in the registry,
''' one UI thread (pl-PL, as the program is written for) on which Form1's default instance lives, and
''' a timer there that answers the program's modal dialogs as a user would.
''' </summary>
Public Module Srodowisko
    Public Folder As String
    Public Serwer As SqlServer.Serwer_TDS
    Public Pliki As New Queue(Of String)          ' answers for the next file dialogs; Nothing cancels
    Public Komunikaty As New List(Of String)      ' texts of the messages answered with OK
    Public Polaczenie As Action(Of JK_Form_Polaczenie) = Sub(Okno) Okno.DialogResult = DialogResult.Cancel
    Private Watek_UI As Control

    Public Sub Przygotuj()
        If Serwer IsNot Nothing Then Return
        ' Mono's file dialog falls back to the Desktop folder when its last folder is gone, and asks about it if missing.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Folder = IO.Path.Combine(IO.Path.GetTempPath(), "jk_testy_" & Guid.NewGuid().ToString("N"))
        Serwer = New SqlServer.Serwer_TDS(Folder, 0)
        Rejestr_Zapisz("Serwer", "127.0.0.1," & Serwer.Port)
        Rejestr_Zapisz("Serwer_Baza", "ERPXL_Testowa")
        Rejestr_Zapisz("Serwer_User", "sa")
        Rejestr_Zapisz("Serwer_Haslo", "haslo")
        Rejestr_Zapisz("Nazwa firmy", "Firma O'Test")
        Rejestr_Zapisz("Ścieżka do XL-a", Folder)
        Rejestr_Zapisz("Kontrahent jednorazowy", "JEDNORAZOWY")
        Rejestr_Zapisz("Rejestr VAT", "SPR")
        SQL("DELETE FROM CDN.Firma; INSERT INTO CDN.Firma VALUES (449892, 3, '111-222-33 44', 'Firma O''Test'), " &
            "(449892, 7, '526-000-12-46', 'Firma O''Test'), (449892, 9, '999', 'Inna')")
        Dim Gotowe As New ManualResetEvent(False)
        Dim Watek As New Thread(Sub()
                                    Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pl-PL")
                                    Watek_UI = New Control
                                    Watek_UI.CreateControl()
                                    Dim Odpowiadacz As New Windows.Forms.Timer With {.Interval = 100}
                                    AddHandler Odpowiadacz.Tick, AddressOf Odpowiedz
                                    Odpowiadacz.Start()
                                    Gotowe.Set()
                                    Application.Run()
                                End Sub) With {.IsBackground = True}
        Watek.SetApartmentState(ApartmentState.STA)
        Watek.Start()
        Gotowe.WaitOne()
    End Sub

    ''' <summary>Runs the action on the UI thread and passes on its exception.</summary>
    Public Sub UI(ByVal Akcja As Action)
        Przygotuj()
        Dim Blad As Exception = Nothing
        Watek_UI.Invoke(Sub()
                            Try
                                Akcja()
                            Catch ex As Exception
                                Blad = ex
                            End Try
                        End Sub)
        If Blad IsNot Nothing Then Throw New Exception(Blad.Message, Blad)
    End Sub

    Private Sub Odpowiedz(sender As Object, e As EventArgs)
        For Each Okno As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not Okno.Modal OrElse Not Okno.Visible Then Continue For
            If Okno.Name = "JK_Komunikat" Then
                Komunikaty.Add(Okno.Controls("Opis").Text.Replace(vbCrLf, "|"))
                Okno.DialogResult = DialogResult.OK
            ElseIf TypeOf Okno Is JK_Form_Polaczenie Then
                Polaczenie(Okno)
            ElseIf Okno.GetType().Name = "DialogForm" Then
                Dim Plik As String = If(Pliki.Count > 0, Pliki.Dequeue(), Nothing)
                If Plik IsNot Nothing Then Okno.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.txt").Text = Plik
                Okno.Controls.OfType(Of Button).First(Function(b) b.Text = If(Plik Is Nothing, "Cancel", "Open")).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>A query on the ERP database through the stand-in (SqlClient, as the program).</summary>
    Public Function SQL(ByVal Polecenie As String) As DataTable
        Dim Wynik As New DataTable
        Using Adapter As New SqlClient.SqlDataAdapter(Polecenie, "Data Source=127.0.0.1," & Serwer.Port & ";Initial Catalog=ERPXL_Testowa;user id=sa;password=x")
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function

    ''' <summary>The status log's text so far.</summary>
    Public Function Log() As String
        Return If(Form_Status?.RTB_Opis.Text, "")
    End Function

    ''' <summary>A text file in the temporary folder.</summary>
    Public Function Plik(ByVal Nazwa As String, ByVal Linie As IEnumerable(Of String)) As String
        Przygotuj()
        Dim Sciezka As String = IO.Path.Combine(Folder, Nazwa)
        IO.File.WriteAllLines(Sciezka, Linie, New Text.UTF8Encoding(False))
        Return Sciezka
    End Function

    ''' <summary>
    ''' An invoice line: column 0 kind, 5 and 7 dates, 8 number, 9 name, 10 address, 16 NIP, net and
    ''' VAT amounts at 18/19 (23%), 21/22 (8%), 24/25 (5%).
    ''' </summary>
    Public Function Faktura(ByVal Numer As String, ByVal NIP As String, ByVal Data5 As String, Optional ByVal Data7 As String = "",
                            Optional ByVal Kwoty23 As String = "|", Optional ByVal Kwoty8 As String = "|", Optional ByVal Kwoty5 As String = "|",
                            Optional ByVal Nazwa As String = "Klient", Optional ByVal Rodzaj As String = "FV") As String
        Return String.Join("|", {Rodzaj, "", "", "", "", Data5, "", Data7, Numer, Nazwa, "Ulica 1, Miasto, 00-950", "", "", "", "", "", NIP, "",
                                 Kwoty23, "", Kwoty8, "", Kwoty5})
    End Function

    ''' <summary>A VDEK7 line: column 10 the invoice number, then the type and the marked GTU/procedure columns (old layout numbers, shifted by 4 in the new one).</summary>
    Public Function VDEK7(ByVal Numer As String, ByVal Typ As String, ByVal Nowy As Boolean, ParamArray Kolumny() As Integer) As String
        Dim Pola(48) As String
        Dim Przesuniecie As Integer = If(Nowy, 4, 0)
        Pola(0) = "1"
        Pola(10) = Numer
        Pola(13 + Przesuniecie) = Typ
        For Each Kolumna As Integer In Kolumny
            Pola(Kolumna + Przesuniecie) = "X"
        Next
        Return String.Join("|", Pola)
    End Function

    ''' <summary>Lines as the text driver gives them: text fields, an empty one DBNull.</summary>
    Public Function Tabela(ByVal ParamArray Linie() As String) As DataTable
        Dim Wynik As New DataTable
        For Each Linia As String In Linie
            Dim Pola() As String = Linia.Split("|"c)
            While Wynik.Columns.Count < Pola.Length
                Wynik.Columns.Add()
            End While
            Wynik.Rows.Add(Pola.Select(Function(Pole) If(Pole = "", DBNull.Value, CObj(Pole))).ToArray())
        Next
        Return Wynik
    End Function

    ''' <summary>Form1's default instance, shown (its Load has run), as the program starts it.</summary>
    Public Function Okno_Programu() As JK_ImportVAT_BP_XL.Form1
        Dim Form As JK_ImportVAT_BP_XL.Form1 = JK_ImportVAT_BP_XL.My.MyProject.Forms.Form1
        If Not Form.Visible Then Form.Show()
        Return Form
    End Function
End Module

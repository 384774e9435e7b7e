' The form loads a pipe-delimited text file into a DataTable held on JK_CDNXL, using the ACE OLE
' DB text driver, and hands it to JK_CDNXL.JK_XLDodajDoRejestruVAT when Button_Zapisz is pressed.
' The constructor registers default settings, connects to the database and copies the firm's
' identifiers into JK_CDNXL. Load reads the license, fills the target-database combo and caches
' the VAT register name. Picking a combo entry swaps the shared connection in Module_JK_Tabele and
' disables saving, so the order is: choose a database, load a file, then save. In demo mode only
' the first 5 rows of a file are imported.
Imports System.Data.OleDb
Imports System.IO
Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False ' jesli bedzie true to nie zapisywac do arxhiyzefski 
    Public Form_Status As JK_Bibliotekax_4.JK_Form_Status = Nothing
    ''' <summary>
    ''' Shared progress indicator, shown centred over the form while databases are listed or a file
    ''' is imported, and hidden again after each of those steps.
    ''' </summary>
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    ''' <summary>
    ''' Starts as True and is overwritten in Load from the license. While it is True, both import
    ''' queries add TOP 5.
    ''' </summary>
    Public demo As Boolean = True
    ''' <summary>
    ''' Stays True through construction and Load and is cleared at the end of Load. No method here
    ''' tests it, so the reconnect triggered from Load is not suppressed.
    ''' </summary>
    Public _load As Boolean = True
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Registers named settings with defaults. Later reads through Rejestr_Odczytaj use these
        ' exact texts ("Nazwa firmy", "Rejestr VAT", "Czy kodowanie UTF-8 <Tak/Nie>"), so renaming
        ' one here breaks its lookup.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Operator", "Admin")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Hasło", "")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Ścieżka do XL-a", "C:\Program Files (x86)\Comarch ERP XL 2019.0\")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa firmy", "GarlaTo")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Rejestr VAT", "SPR")
        ' These entries are combo-type settings with a fixed list of allowed values. The UTF-8 one
        ' is later compared, after Trim and ToUpper, with "TAK".
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy zmieniać ustawienia limitów kontrahenta na Limit nieograniczony <Tak/Nie>", "Tak", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy kodowanie UTF-8 <Tak/Nie>", "Nie", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kontrahent jednorazowy", "JEDNORAZOWY")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Format pliku VDEK7", "Nowy", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, {"Nowy", "Stary"})
        JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        JK_Bibliotekax_4.Module_JK_Tabele._Wspolpraca_Z_Optima = False
        JK_Bibliotekax_4.Module_JK_Tabele._Wspolpraca_Z_Subiekt = False
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Logu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Komunikatu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Statusu = True

        'Add any initialization after the InitializeComponent() call.
        'proby polaczenia
        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, True, "KB;KP", True)
        ' Ustal_Connection reports its result through Me.Tag. When that is False, End stops the
        ' whole process here, so the firm lookup below never runs without a connection.
        If Me.Tag = False Then End

        ' Finds the firm by the configured name. Single quotes are doubled so that O'Neil becomes
        ' O''Neil inside the SQL literal. TOP(1) with Frm_GidNumer DESC picks the highest number
        ' when several firms share the name.
        Dim tabela_firmy As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select(" top(1) Frm_GidFirma, Frm_GidNumer, Frm_NIP", "CDN.Firma", "(Frm_Nazwa1 = '" & Replace(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Nazwa firmy", False).ToString, "'", "''") & "')", " Frm_GidNumer DESC", False, 0)
        If tabela_firmy.Rows.Count > 0 Then
            ' The tax number is stored with dashes and spaces removed, so "123-456-78 90" becomes
            ' "1234567890". When no firm matches, the stored NIP and both Gid values stay as they
            ' were.
            JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("NIP", Replace(Replace(tabela_firmy.Rows(0).Item("Frm_NIP"), "-", ""), " ", ""), False)
            JK_CDNXL.GidNumer_XL = tabela_firmy.Rows(0).Item("Frm_GidNumer")
            JK_CDNXL.GidFirma_XL = tabela_firmy.Rows(0).Item("Frm_GidFirma")

        End If


    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        TSL_Status.TextAlign = ContentAlignment.MiddleLeft


        ' Must be read before any import, because both Wczytaj procedures choose between TOP 5 and
        ' all rows from this flag.
        demo = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo


        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Kr(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)


        ' The title shows the license version name together with the assembly version.
        Me.Text = "Import VAT XL [" & JK_Bibliotekax_4.Module_JK_Licencja._Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        ' _Licencja_WersjaNr acts as a tier. At 1 or below, the combo is disabled and there is no
        ' configuration button. From 2 to 998, the list is capped at that many databases. At 999,
        ' every active database is listed.
        ComboBox_Importuj_Do_Firmy.Enabled = JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 Then
            SS_Dolny.Items.Add("", My.Resources.Resources.KONFIGURACJA_16x16, AddressOf Konfiguracja_Call)
        End If
        ' For example, with WersjaNr = 3 the active databases are scanned in Baz_Nazwa order. An
        ' entry is added only when Sprawdz_Licencje_Bazy returns False, and the loop stops once
        ' the third one has been added.
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 And JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr < 999 Then
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Dim tabela As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)


            ' The scan runs on the UI thread, and these DoEvents calls let the progress indicator
            ' repaint between license checks.
            Application.DoEvents()
            Dim licznik As Integer = 0
            For Each row As DataRow In tabela.Rows
                Application.DoEvents()
                If JK_Bibliotekax_4.Module_JK_Licencja.Sprawdz_Licencje_Bazy(row.Item("Baz_NazwaBazy"), True) = False Then
                    Application.DoEvents()
                    licznik += 1
                    ' The item text is "display name;database name".
                    ' ComboBox_Bazy_SelectedIndexChanged splits it on ";" and uses element 1 as
                    ' the Initial Catalog, so the two formats must stay in step.
                    ComboBox_Importuj_Do_Firmy.Items.Add(row.Item("Baz_Nazwa") & ";" & row.Item("Baz_NazwaBazy"))

                    If licznik >= JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr Then Exit For
                End If
            Next
            Application.DoEvents()
            ' Runs the same check for the database currently connected; the returned value is not
            ' used here.
            JK_Bibliotekax_4.Module_JK_Licencja.Sprawdz_Licencje_Bazy(JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Baza, True)
            Application.DoEvents()

            ' Setting SelectedIndex raises SelectedIndexChanged, so during Load the shared
            ' connection is already switched to the first listed database.
            If ComboBox_Importuj_Do_Firmy.Items.Count > 0 Then ComboBox_Importuj_Do_Firmy.SelectedIndex = 0
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

        End If
        ' The top tier lists every active database without calling Sprawdz_Licencje_Bazy and with
        ' no count limit.
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr = 999 Then  'unlims
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Application.DoEvents()
            Dim tabela As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
            For Each row As DataRow In tabela.Rows
                Application.DoEvents()
                ComboBox_Importuj_Do_Firmy.Items.Add(row.Item("Baz_Nazwa") & ";" & row.Item("Baz_NazwaBazy"))
                Application.DoEvents()
            Next
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

        End If
        Application.DoEvents()

        _load = False


        ' The register name is cached trimmed and upper-cased, so " spr " becomes "SPR". Nothing
        ' in this form re-reads it after Form2 closes.
        JK_CDNXL.pom_rejestr = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Rejestr VAT", False).ToString.Trim.ToUpper

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
    ''' <summary>
    ''' Opens Form2 modally. It is reachable only from the status-strip button that Load adds when
    ''' WersjaNr &gt; 1.
    ''' </summary>
    Sub Konfiguracja_Call()
        Dim frmk As New Form2
        frmk.ShowDialog(Me)
    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_Plik_BP_FA()
    End Sub
    ''' <summary>
    ''' Saving works on whatever JK_CDNXL holds. The button is enabled only after a successful file
    ''' load and disabled again whenever the target database changes.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        JK_CDNXL.JK_XLDodajDoRejestruVAT()

    End Sub
    Private Sub Zapisz_XLS()


    End Sub






    ''' <summary>
    ''' Rebuilds the shared connection for the chosen database, but only for tiers above 1.
    ''' tablica(1) needs the ";" separator that Load put into each item.
    ''' </summary>
    Private Sub ComboBox_Bazy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Importuj_Do_Firmy.SelectedIndexChanged
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 Then 'tylko dla wersji powyzej 1
            Dim txtConn As String
            Dim tablica() As String = ComboBox_Importuj_Do_Firmy.Text.Split(New Char() {";"})
            ' Uses integrated security when the server is configured for it, and otherwise the
            ' stored user id and password.
            txtConn = "Data Source=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer &
                      ";Initial Catalog=" & tablica(1) &
                      ";" & IIf(JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Integrated_Security, "Integrated Security=True",
                                "user id=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_User &
                                ";password=" & JK_Bibliotekax_4.Module_JK_Tabele._Serwer_Haslo)

            ' Any error from closing the old connection is swallowed, for example when it is
            ' already closed, so the switch continues regardless.
            Try
                JK_Bibliotekax_4.Module_JK_Tabele.Connection_Baza.Close()


            Catch ex As Exception


            End Try
            JK_Bibliotekax_4.Module_JK_Tabele.Connection_Baza = New SqlClient.SqlConnection(txtConn)

            ' An exception from Open is not caught here and propagates to the event's caller.
            JK_Bibliotekax_4.Module_JK_Tabele.Connection_Baza.Open()


            ' The shared command is recreated and bound to the new connection before Tabela_STAT
            ' runs. Without this it would still point at the closed connection. Its timeout is set
            ' to 15 seconds.
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.Connection = JK_Bibliotekax_4.Module_JK_Tabele.Connection_Baza
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_STAT()

        End If
        ' Runs for every tier, so rows loaded before a database change have to be loaded again
        ' before saving.
        Button_Zapisz.Enabled = False
    End Sub


    ''' <summary>
    ''' Imports the file read by Button_Wczytaj into JK_CDNXL._DataTable_FA. The table is replaced
    ''' first, so a cancelled or failed import leaves it empty with saving disabled.
    ''' </summary>
    Private Sub Wczytaj_Plik_BP_FA()
        JK_CDNXL._DataTable_FA = New DataTable
        Button_Zapisz.Enabled = False


        OpenFileDialog1.Filter = "Plik TXT|*.txt"
        ' Presetting FileName to "*.txt" is how cancellation is detected: if the user closes the
        ' dialog, the name is unchanged and the check below skips the import.
        OpenFileDialog1.FileName = "*.txt"

        OpenFileDialog1.ShowDialog()
        Me.Refresh()

        If OpenFileDialog1.FileName <> "*.txt" Then
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)


            Try

                JK_CDNXL.FileName1 = OpenFileDialog1.FileName
                ' The file is copied under the fixed name plik1.txt into the application folder.
                ' That folder is the Data Source below, and the driver matches the [plik1.txt]
                ' section of Schema.ini in that folder against this name.
                FileCopy(JK_CDNXL.FileName1, JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "plik1.txt")
                Dim sw As New StreamWriter(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "Schema.ini")
                sw.WriteLine("[plik1.txt]")
                ' The pipe is the field separator, there is no quote qualifier, and there is no
                ' header row, so the first line is read as data.
                sw.WriteLine("Format=Delimited(|)")
                sw.WriteLine("TextDelimiter=None")
                sw.WriteLine("ColNameHeader=False")
                If JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy kodowanie UTF-8 <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then
                    ' 65001 is the UTF-8 code page. Without this line the driver uses its default
                    ' character set.
                    sw.WriteLine("CharacterSet=65001")
                End If


                ' Declares Col1 to Col100 as Text, so every field arrives as a string rather than
                ' a type the driver guesses from the data.
                For index0 As Integer = 1 To 100
                    sw.WriteLine("Col" & index0 & "=CustomerNumber Text Width 500")
                Next
                sw.Flush()
                sw.Close()



                ' HDR=NO matches ColNameHeader=False, and IMEX=1 is the ACE option for mixed-type
                ' columns. Data Source is the folder, and the table name in the SQL is the file
                ' name.
                Dim strproveder As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & ";Extended Properties=""Text;HDR=NO;IMEX=1;"""


                ' In demo mode the query becomes "SELECT  TOP  5  * FROM [plik1.txt]", which
                ' limits the import to five rows.
                Dim sql_string As String = "SELECT " & IIf(demo, " TOP  5 ", "") & " * FROM [" & "plik1.txt" & "]"

                Dim mylocalReadCSVConnection As New OleDbConnection(strproveder)
                mylocalReadCSVConnection.Open()
                Dim mylocalReadCSVCommand As New OleDbCommand(sql_string, mylocalReadCSVConnection)
                Dim mylocalDataAdapter As New OleDbDataAdapter(mylocalReadCSVCommand)
                Try
                    ' The adapter, command and connection are released in Finally, so the driver
                    ' lets go of the file even when Fill throws.
                    mylocalDataAdapter.Fill(JK_CDNXL._DataTable_FA)
                Finally
                    mylocalDataAdapter.Dispose()
                    mylocalReadCSVCommand.Dispose()
                    mylocalReadCSVConnection.Close()
                    mylocalReadCSVConnection.Dispose()
                End Try

                ' Enabled only after Fill returns, so a failed read leaves saving disabled.
                Button_Zapisz.Enabled = True

                Try
                    ' Each temporary file is deleted in its own Try, so a failure on one still
                    ' lets the other be removed. Errors go to JK_obsluga_bledow instead of
                    ' aborting the import.
                    IO.File.Delete(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "plik1.txt")
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_JK_Funkcje.JK_obsluga_bledow()
                End Try
                Try
                    IO.File.Delete(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "Schema.ini")
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_JK_Funkcje.JK_obsluga_bledow()
                End Try

                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Informacja, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Informacja, "Informacja", "||Wczytano rekordów: " & JK_CDNXL._DataTable_FA.Rows.Count & "", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            Catch ex As Exception

                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                ' Any failure in copying, schema writing or reading is shown as a message with
                ' ex.Message, after the progress indicator is hidden.
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Informacja_Z_Procedura, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Błąd, "", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End Try
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

        End If
    End Sub
    ''' <summary>
    ''' Does the same import as Wczytaj_Plik_BP_FA for the Button1 file. It uses its own dialog, the
    ''' temporary name plik2.txt and JK_CDNXL._DataTable_V7, and declares 74 columns instead of 100.
    ''' Both procedures write the same Schema.ini name in the same folder, so each run replaces that
    ''' file.
    ''' </summary>
    Private Sub Wczytaj_Plik_BP_V7()
        JK_CDNXL._DataTable_V7 = New DataTable
        Button_Zapisz.Enabled = False

        OpenFileDialog2.Filter = "Plik TXT|*.txt"
        OpenFileDialog2.FileName = "*.txt"

        OpenFileDialog2.ShowDialog()
        Me.Refresh()

        If OpenFileDialog2.FileName <> "*.txt" Then
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)


            Try

                JK_CDNXL.FileName2 = OpenFileDialog2.FileName
                ' Sets up the fixed name that the [plik2.txt] section of Schema.ini refers to.
                FileCopy(JK_CDNXL.FileName2, JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "plik2.txt")
                Dim sw As New StreamWriter(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "Schema.ini")
                sw.WriteLine("[plik2.txt]")
                sw.WriteLine("Format=Delimited(|)")
                sw.WriteLine("TextDelimiter=None")
                sw.WriteLine("ColNameHeader=False")
                If JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy kodowanie UTF-8 <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then
                    sw.WriteLine("CharacterSet=65001")
                End If
                'bylo dla tych co bez proby 150 zmienilem na 74

                sw.WriteLine("Col1=CustomerNumber Text Width 500")
                sw.WriteLine("Col2=CustomerNumber Text Width 500")
                sw.WriteLine("Col3=CustomerNumber Text Width 500")
                sw.WriteLine("Col4=CustomerNumber Text Width 500")
                sw.WriteLine("Col5=CustomerNumber Text Width 500")
                sw.WriteLine("Col6=CustomerNumber Text Width 500")
                sw.WriteLine("Col7=CustomerNumber Text Width 500")
                sw.WriteLine("Col8=CustomerNumber Text Width 500")
                sw.WriteLine("Col9=CustomerNumber Text Width 500")
                sw.WriteLine("Col10=CustomerNumber Text Width 500")
                sw.WriteLine("Col11=CustomerNumber Text Width 500")
                sw.WriteLine("Col12=CustomerNumber Text Width 500")
                sw.WriteLine("Col13=CustomerNumber Text Width 500")
                sw.WriteLine("Col14=CustomerNumber Text Width 500")
                sw.WriteLine("Col15=CustomerNumber Text Width 500")
                sw.WriteLine("Col16=CustomerNumber Text Width 500")
                sw.WriteLine("Col17=CustomerNumber Text Width 500")
                sw.WriteLine("Col18=CustomerNumber Text Width 500")
                sw.WriteLine("Col19=CustomerNumber Text Width 500")
                sw.WriteLine("Col20=CustomerNumber Text Width 500")
                sw.WriteLine("Col21=CustomerNumber Text Width 500")
                sw.WriteLine("Col22=CustomerNumber Text Width 500")
                sw.WriteLine("Col23=CustomerNumber Text Width 500")
                sw.WriteLine("Col24=CustomerNumber Text Width 500")
                sw.WriteLine("Col25=CustomerNumber Text Width 500")
                sw.WriteLine("Col26=CustomerNumber Text Width 500")
                sw.WriteLine("Col27=CustomerNumber Text Width 500")
                sw.WriteLine("Col28=CustomerNumber Text Width 500")
                sw.WriteLine("Col29=CustomerNumber Text Width 500")
                sw.WriteLine("Col30=CustomerNumber Text Width 500")
                sw.WriteLine("Col31=CustomerNumber Text Width 500")
                sw.WriteLine("Col32=CustomerNumber Text Width 500")
                sw.WriteLine("Col33=CustomerNumber Text Width 500")
                sw.WriteLine("Col34=CustomerNumber Text Width 500")
                sw.WriteLine("Col35=CustomerNumber Text Width 500")
                sw.WriteLine("Col36=CustomerNumber Text Width 500")
                sw.WriteLine("Col37=CustomerNumber Text Width 500")
                sw.WriteLine("Col38=CustomerNumber Text Width 500")
                sw.WriteLine("Col39=CustomerNumber Text Width 500")
                sw.WriteLine("Col40=CustomerNumber Text Width 500")
                sw.WriteLine("Col41=CustomerNumber Text Width 500")
                sw.WriteLine("Col42=CustomerNumber Text Width 500")
                sw.WriteLine("Col43=CustomerNumber Text Width 500")
                sw.WriteLine("Col44=CustomerNumber Text Width 500")
                sw.WriteLine("Col45=CustomerNumber Text Width 500")
                sw.WriteLine("Col46=CustomerNumber Text Width 500")
                sw.WriteLine("Col47=CustomerNumber Text Width 500")
                sw.WriteLine("Col48=CustomerNumber Text Width 500")
                sw.WriteLine("Col49=CustomerNumber Text Width 500")
                sw.WriteLine("Col50=CustomerNumber Text Width 500")
                sw.WriteLine("Col51=CustomerNumber Text Width 500")
                sw.WriteLine("Col52=CustomerNumber Text Width 500")
                sw.WriteLine("Col53=CustomerNumber Text Width 500")
                sw.WriteLine("Col54=CustomerNumber Text Width 500")
                sw.WriteLine("Col55=CustomerNumber Text Width 500")
                sw.WriteLine("Col56=CustomerNumber Text Width 500")
                sw.WriteLine("Col57=CustomerNumber Text Width 500")
                sw.WriteLine("Col58=CustomerNumber Text Width 500")
                sw.WriteLine("Col59=CustomerNumber Text Width 500")
                sw.WriteLine("Col60=CustomerNumber Text Width 500")
                sw.WriteLine("Col61=CustomerNumber Text Width 500")
                sw.WriteLine("Col62=CustomerNumber Text Width 500")
                sw.WriteLine("Col63=CustomerNumber Text Width 500")
                sw.WriteLine("Col64=CustomerNumber Text Width 500")
                sw.WriteLine("Col65=CustomerNumber Text Width 500")
                sw.WriteLine("Col66=CustomerNumber Text Width 500")
                sw.WriteLine("Col67=CustomerNumber Text Width 500")
                sw.WriteLine("Col68=CustomerNumber Text Width 500")
                sw.WriteLine("Col69=CustomerNumber Text Width 500")
                sw.WriteLine("Col70=CustomerNumber Text Width 500")
                sw.WriteLine("Col71=CustomerNumber Text Width 500")
                sw.WriteLine("Col72=CustomerNumber Text Width 500")
                sw.WriteLine("Col73=CustomerNumber Text Width 500")
                sw.WriteLine("Col74=CustomerNumber Text Width 500")
                ' The schema is flushed and closed before the connection opens, because the driver
                ' reads Schema.ini from disk when it opens the file.
                sw.Flush()
                sw.Close()



                Dim strproveder As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & ";Extended Properties=""Text;HDR=NO;IMEX=1;"""


                ' Uses the same demo limit of five rows as the FA import.
                Dim sql_string As String = "SELECT " & IIf(demo, " TOP  5 ", "") & " * FROM [" & "plik2.txt" & "]"

                Dim mylocalReadCSVConnection As New OleDbConnection(strproveder)
                mylocalReadCSVConnection.Open()
                Dim mylocalReadCSVCommand As New OleDbCommand(sql_string, mylocalReadCSVConnection)
                Dim mylocalDataAdapter As New OleDbDataAdapter(mylocalReadCSVCommand)
                Try
                    mylocalDataAdapter.Fill(JK_CDNXL._DataTable_V7)
                Finally
                    mylocalDataAdapter.Dispose()
                    mylocalReadCSVCommand.Dispose()
                    mylocalReadCSVConnection.Close()
                    mylocalReadCSVConnection.Dispose()
                End Try

                Button_Zapisz.Enabled = True

                Try
                    ' The same cleanup as the FA import: the copy and the schema are deleted
                    ' independently, and failures are passed to JK_obsluga_bledow.
                    IO.File.Delete(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "plik2.txt")
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_JK_Funkcje.JK_obsluga_bledow()
                End Try
                Try
                    IO.File.Delete(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "Schema.ini")
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_JK_Funkcje.JK_obsluga_bledow()
                End Try

                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                ' Unlike the FA message, this one also reports the number of columns the driver
                ' produced.
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Informacja, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Informacja, "Informacja", "||Wczytano rekordów: " & JK_CDNXL._DataTable_V7.Rows.Count & " (kolumn:" & JK_CDNXL._DataTable_V7.Columns.Count & ")", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            Catch ex As Exception

                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Informacja_Z_Procedura, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Błąd, "", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End Try
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

        End If
    End Sub
    ''' <summary>
    ''' Sends the full text to the status log, then shows it in TSL_Status without a leading "#C" or
    ''' "#P", so "#CZapis" is logged as given and displayed as "Zapis". Mid does not fail on empty
    ''' or one-character input.
    ''' </summary>
    Public Sub dodajopis(ByVal opis As String)
        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(opis, False, "", False, False)
        If Mid(opis, 1, 2) = "#C" Or Mid(opis, 1, 2) = "#P" Then
            opis = Mid(opis, 3)
        End If
        TSL_Status.Text = opis
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs)
        Button_Zapisz.Enabled = False
    End Sub
    ''' <summary>
    ''' Button1 imports the V7 file, while Button_Wczytaj imports the FA file.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Wczytaj_Plik_BP_V7()
    End Sub
End Class

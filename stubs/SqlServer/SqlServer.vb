' Stand-in for Microsoft SQL Server, which can't be had here. It listens on 127.0.0.1, speaks
' enough TDS for Mono's SqlClient, and hands every statement on to SQLite (Mono.Data.Sqlite): the
' ERP database is <folder>/CDN.db, attached as schema CDN, whatever login and catalog are asked for.
' Start: mono SqlServer.exe <folder> [port]   (port 1433 when none is given)

Public Module Program
    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.WriteLine("Użycie: mono SqlServer.exe <folder> [port]")
            Return
        End If
        Dim Serwer As New Serwer_TDS(args(0), If(args.Length > 1, CInt(args(1)), 1433))
        Console.WriteLine("Serwer SQL (" & Serwer.Plik & ") nasłuchuje na 127.0.0.1:" & Serwer.Port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class Serwer_TDS
    Public ReadOnly Plik As String
    Public ReadOnly Port As Integer
    Private ReadOnly Sluchacz As TcpListener

    ''' <summary>Creates the missing tables from CDN.sql and starts listening (port 0: any free port).</summary>
    Public Sub New(ByVal Folder As String, ByVal Port As Integer)
        Directory.CreateDirectory(Folder)
        Plik = Path.Combine(Path.GetFullPath(Folder), "CDN.db")
        Using Baza As SqliteConnection = Otworz(), Schemat As New StreamReader(GetType(Serwer_TDS).Assembly.GetManifestResourceStream("CDN.sql"))
            Using Polecenie As New SqliteCommand(Schemat.ReadToEnd(), Baza)
                Polecenie.ExecuteNonQuery()
            End Using
        End Using
        Sluchacz = New TcpListener(IPAddress.Loopback, Port)
        Sluchacz.Start()
        Me.Port = CType(Sluchacz.LocalEndpoint, IPEndPoint).Port
        Call New Threading.Thread(AddressOf Przyjmuj) With {.IsBackground = True}.Start()
    End Sub

    Private Sub Przyjmuj()
        Do
            Dim Klient As TcpClient = Sluchacz.AcceptTcpClient()
            Call New Threading.Thread(Sub() Obsluz(Klient)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Private Function Otworz() As SqliteConnection
        ' Every call makes a fresh in-memory SQLite database with CDN attached, and Obsluz calls
        ' it once per client. So a table created without the CDN prefix lasts only until that
        ' client disconnects, whereas SQL Server keeps it in the database.
        Dim Baza As New SqliteConnection("Data Source=:memory:")
        Baza.Open()
        Using Polecenie As New SqliteCommand("PRAGMA busy_timeout = 10000; ATTACH DATABASE @plik AS CDN", Baza)
            Polecenie.Parameters.AddWithValue("@plik", Plik)
            Polecenie.ExecuteNonQuery()
        End Using
        Return Baza
    End Function

    Private Sub Obsluz(ByVal Klient As TcpClient)
        Try
            Using Polaczenie As TcpClient = Klient, Strumien As NetworkStream = Klient.GetStream(), Baza As SqliteConnection = Otworz()
                Do
                    Dim Typ As Byte
                    Dim Dane As Byte() = Czytaj(Strumien, Typ)
                    If Dane Is Nothing Then Exit Do
                    Dim Odpowiedz As New Tokeny
                    ' Only four packet types get an answer, and only the batch runs SQL. Anything
                    ' else, such as the RPC request SqlClient sends for a command with parameters,
                    ' gets an error where SQL Server would run it.
                    Select Case Typ
                        Case &H12 : Odpowiedz.Prelogin()
                        Case &H10 : Odpowiedz.Login()
                        Case &H1 : Wsad(Baza, Dane, Odpowiedz)
                        Case &H6 : Odpowiedz.Done(&H20, 0, 0)
                        Case Else
                            Odpowiedz.Blad("Nieobsługiwany pakiet TDS: " & Typ)
                            Odpowiedz.Done(2, 0, 0)
                    End Select
                    Wyslij(Strumien, Odpowiedz.ToArray())
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>One message (it may span packets); Nothing when the client has gone.</summary>
    Private Function Czytaj(ByVal Strumien As Stream, ByRef Typ As Byte) As Byte()
        Dim Wynik As New MemoryStream
        Dim Naglowek(7) As Byte
        Do
            If Not Wczytaj(Strumien, Naglowek) Then Return Nothing
            Typ = Naglowek(0)
            Dim Dane(Naglowek(2) * 256 + Naglowek(3) - 9) As Byte
            If Not Wczytaj(Strumien, Dane) Then Return Nothing
            Wynik.Write(Dane, 0, Dane.Length)
            If (Naglowek(1) And 1) = 1 Then Return Wynik.ToArray()
        Loop
    End Function

    Private Function Wczytaj(ByVal Strumien As Stream, ByVal Bufor As Byte()) As Boolean
        Dim Jest As Integer = 0
        While Jest < Bufor.Length
            Dim Ile As Integer = Strumien.Read(Bufor, Jest, Bufor.Length - Jest)
            If Ile = 0 Then Return False
            Jest += Ile
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 4) in packets of at most 4096 bytes.</summary>
    Private Sub Wyslij(ByVal Strumien As Stream, ByVal Dane As Byte())
        Dim Pozycja As Integer = 0
        Dim Numer As Integer = 1
        Dim Ostatni As Boolean
        Do
            Dim Ile As Integer = Math.Min(4088, Dane.Length - Pozycja)
            Ostatni = Pozycja + Ile >= Dane.Length
            Dim Pakiet(Ile + 7) As Byte
            Pakiet(0) = 4
            Pakiet(1) = If(Ostatni, 1, 0)
            Pakiet(2) = (Ile + 8) >> 8
            Pakiet(3) = (Ile + 8) And 255
            Pakiet(6) = Numer And 255
            Array.Copy(Dane, Pozycja, Pakiet, 8, Ile)
            Strumien.Write(Pakiet, 0, Pakiet.Length)
            Pozycja += Ile
            Numer += 1
        Loop Until Ostatni
    End Sub

    ''' <summary>
    ''' Runs a SQL batch on SQLite: result sets come back as rows, a statement without rows as its
    ''' row count, an SQLite error as a TDS error.
    ''' </summary>
    Private Sub Wsad(ByVal Baza As SqliteConnection, ByVal Dane As Byte(), ByVal Odpowiedz As Tokeny)
        Dim Naglowki As Integer = BitConverter.ToInt32(Dane, 0)
        Dim SQL As String = Encoding.Unicode.GetString(Dane, Naglowki, Dane.Length - Naglowki)
        Dim Wyniki As New List(Of Object())
        Dim Ile_Zmienionych As Integer
        Try
            ' The SQL reaches SQLite unchanged apart from a leading TOP, so other T-SQL syntax,
            ' functions and types fail or act as SQLite defines them, unlike SQL Server.
            Using Polecenie As New SqliteCommand(Zamien_TOP(SQL), Baza), Czytnik As SqliteDataReader = Polecenie.ExecuteReader()
                Do
                    If Czytnik.FieldCount > 0 Then
                        Dim Nazwy(Czytnik.FieldCount - 1) As String
                        For i As Integer = 0 To Nazwy.Length - 1
                            Nazwy(i) = Czytnik.GetName(i)
                        Next
                        Dim Wiersze As New List(Of Object())
                        While Czytnik.Read()
                            Dim Wiersz(Nazwy.Length - 1) As Object
                            Czytnik.GetValues(Wiersz)
                            Wiersze.Add(Wiersz)
                        End While
                        Wyniki.Add({Nazwy, Wiersze})
                    End If
                Loop While Czytnik.NextResult()
                Ile_Zmienionych = Czytnik.RecordsAffected
            End Using
        Catch ex As SqliteException
            ' On an error the result sets read so far are dropped and only the error goes back,
            ' whereas SQL Server returns the rows of statements that ran before it.
            Odpowiedz.Blad(ex.Message)
            Odpowiedz.Done(2, 0, 0)
            Return
        End Try
        If Wyniki.Count = 0 Then Odpowiedz.Done(&H10, &HC3, Math.Max(Ile_Zmienionych, 0))
        For i As Integer = 0 To Wyniki.Count - 1
            Odpowiedz.Wiersze(Wyniki(i)(0), Wyniki(i)(1), i < Wyniki.Count - 1)
        Next
    End Sub

    ''' <summary>T-SQL's TOP (n) / TOP n after SELECT becomes SQLite's LIMIT n.</summary>
    Public Shared Function Zamien_TOP(ByVal SQL As String) As String
        Dim Top As Match = Regex.Match(SQL, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If Not Top.Success Then Return SQL
        Return "SELECT " & SQL.Substring(Top.Length).TrimEnd(" "c, ";"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab) & " LIMIT " & Top.Groups(1).Value
    End Function
End Class

''' <summary>The TDS tokens of one reply.</summary>
Friend Class Tokeny
    Private ReadOnly Bufor As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Bufor)
    Private Const Nazwa_Serwera As String = "SQLite"

    Public Function ToArray() As Byte()
        Return Bufor.ToArray()
    End Function

    Private Sub B_Varchar(ByVal Tekst As String)
        W.Write(CByte(Tekst.Length))
        W.Write(Encoding.Unicode.GetBytes(Tekst))
    End Sub

    ''' <summary>VERSION and ENCRYPTION (not supported): the client stays unencrypted.</summary>
    Public Sub Prelogin()
        W.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
    End Sub

    ''' <summary>Any login is accepted: LOGINACK, packet size 4096, DONE.</summary>
    Public Sub Login()
        W.Write(CByte(&HAD))
        W.Write(CUShort(10 + Nazwa_Serwera.Length * 2))
        W.Write(New Byte() {1, &H74, 0, 0, 4})
        B_Varchar(Nazwa_Serwera)
        W.Write(New Byte() {11, 0, 0, 0})
        W.Write(CByte(&HE3))
        W.Write(CUShort(19))
        W.Write(CByte(4))
        B_Varchar("4096")
        B_Varchar("4096")
        Done(0, 0, 0)
    End Sub

    Public Sub Done(ByVal Status As Integer, ByVal Polecenie As Integer, ByVal Ile As Long)
        W.Write(CByte(&HFD))
        W.Write(CUShort(Status))
        W.Write(CUShort(Polecenie))
        W.Write(Ile)
    End Sub

    Public Sub Blad(ByVal Tekst As String)
        W.Write(CByte(&HAA))
        W.Write(CUShort(19 + Tekst.Length * 2 + Nazwa_Serwera.Length * 2))
        W.Write(50000)
        W.Write(New Byte() {1, 16})
        W.Write(CUShort(Tekst.Length))
        W.Write(Encoding.Unicode.GetBytes(Tekst))
        B_Varchar(Nazwa_Serwera)
        B_Varchar("")
        W.Write(0)
    End Sub

    ''' <summary>
    ''' A result set: integer columns as bigint, real as float (integers mixed with reals too), the
    ''' rest as nvarchar; NULL as NULL.
    ''' </summary>
    Public Sub Wiersze(ByVal Nazwy As String(), ByVal Lista As List(Of Object()), ByVal Dalej As Boolean)
        Dim Typy(Nazwy.Length - 1) As Integer ' 0 nvarchar, 1 bigint, 2 float
        For i As Integer = 0 To Nazwy.Length - 1
            Dim Typ As Integer = -1
            For Each Wiersz As Object() In Lista
                Dim Wartosc As Object = Wiersz(i)
                If IsDBNull(Wartosc) Then Continue For
                ' Column types come from the values in this result, not from the table. An empty
                ' result or an all-NULL column is sent as nvarchar, and text mixed with numbers
                ' makes the whole column nvarchar, unlike SQL Server, which types each column from
                ' its definition.
                Dim Ten As Integer = If(TypeOf Wartosc Is Long OrElse TypeOf Wartosc Is Integer, 1, If(TypeOf Wartosc Is Double, 2, 0))
                If Typ = -1 Then
                    Typ = Ten
                ElseIf Typ <> Ten Then
                    Typ = If(Typ > 0 AndAlso Ten > 0, 2, 0)
                End If
            Next
            Typy(i) = Math.Max(Typ, 0)
        Next
        W.Write(CByte(&H81))
        W.Write(CUShort(Nazwy.Length))
        For i As Integer = 0 To Nazwy.Length - 1
            W.Write(0)
            W.Write(CUShort(9))
            Select Case Typy(i)
                Case 0 : W.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                Case 1 : W.Write(New Byte() {&H26, 8})
                Case 2 : W.Write(New Byte() {&H6D, 8})
            End Select
            B_Varchar(Nazwy(i))
        Next
        For Each Wiersz As Object() In Lista
            W.Write(CByte(&HD1))
            For i As Integer = 0 To Nazwy.Length - 1
                Dim Wartosc As Object = Wiersz(i)
                If IsDBNull(Wartosc) Then
                    If Typy(i) = 0 Then W.Write(CUShort(&HFFFF)) Else W.Write(CByte(0))
                ElseIf Typy(i) = 0 Then
                    Dim Bajty As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(Wartosc, Globalization.CultureInfo.InvariantCulture))
                    W.Write(CUShort(Bajty.Length))
                    W.Write(Bajty)
                ElseIf Typy(i) = 1 Then
                    W.Write(CByte(8))
                    W.Write(Convert.ToInt64(Wartosc))
                Else
                    W.Write(CByte(8))
                    W.Write(Convert.ToDouble(Wartosc))
                End If
            Next
        Next
        Done(If(Dalej, &H11, &H10), &HC1, Lista.Count)
    End Sub
End Class

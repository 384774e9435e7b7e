' Stand-in for System.Data.OleDb with the Microsoft.ACE.OLEDB.12.0 text driver, which Mono lacks
' (its OleDb is not implemented). Compiled into the program's own project off Windows only; it holds
' just what Form1 calls and reads a delimited text file as the driver does, by its Schema.ini.

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Folder As String

        Public Sub New(ByVal ConnectionString As String)
            Folder = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        ''' <summary>
        ''' Open does nothing here, unlike OleDbConnection, which connects and throws when it can't;
        ''' a wrong folder only shows when Fill reads the file.
        ''' </summary>
        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly SQL As String
        Friend ReadOnly Connection As OleDbConnection

        Public Sub New(ByVal SQL As String, ByVal Connection As OleDbConnection)
            Me.SQL = SQL
            Me.Connection = Connection
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Command As OleDbCommand

        Public Sub New(ByVal Command As OleDbCommand)
            Me.Command = Command
        End Sub

        ''' <summary>
        ''' SELECT [TOP n] * FROM [file]: the file's lines as rows of text, split as its Schema.ini
        ''' section says. Returns the number of rows added.
        ''' </summary>
        Public Function Fill(ByVal Table As DataTable) As Integer
            Dim Nazwa As String = Regex.Match(Command.SQL, "FROM\s*\[([^\]]+)\]", RegexOptions.IgnoreCase).Groups(1).Value
            Dim Top As Match = Regex.Match(Command.SQL, "\bTOP\s+(\d+)", RegexOptions.IgnoreCase)
            Dim Ile As Integer = If(Top.Success, CInt(Top.Groups(1).Value), Integer.MaxValue)

            Dim Separator As String = ","
            Dim Kodowanie As Text.Encoding = Text.Encoding.Default
            Dim Kolumny As New List(Of String)
            Dim Schemat As String = Path.Combine(Command.Connection.Folder, "Schema.ini")
            If File.Exists(Schemat) Then
                Dim Sekcja As Boolean = False
                For Each Linia As String In File.ReadAllLines(Schemat)
                    Linia = Linia.Trim
                    If Linia.StartsWith("[") Then
                        Sekcja = String.Equals(Linia, "[" & Nazwa & "]", StringComparison.OrdinalIgnoreCase)
                    ElseIf Sekcja Then
                        Dim Format As Match = Regex.Match(Linia, "^Format\s*=\s*Delimited\((.)\)", RegexOptions.IgnoreCase)
                        Dim Kolumna As Match = Regex.Match(Linia, "^Col(\d+)\s*=\s*(\S+)", RegexOptions.IgnoreCase)
                        If Format.Success Then Separator = Format.Groups(1).Value
                        If Regex.IsMatch(Linia, "^CharacterSet\s*=\s*65001$", RegexOptions.IgnoreCase) Then Kodowanie = Text.Encoding.UTF8
                        If Kolumna.Success Then
                            While Kolumny.Count < CInt(Kolumna.Groups(1).Value)
                                Kolumny.Add("F" & (Kolumny.Count + 1))
                            End While
                            Kolumny(CInt(Kolumna.Groups(1).Value) - 1) = Kolumna.Groups(2).Value
                        End If
                    End If
                Next
            End If

            Dodaj_Kolumny(Table, Kolumny)
            Dim Dodane As Integer = 0
            ' Every line becomes a row and ColNameHeader is not read, unlike the text driver,
            ' which takes the first line as column names when that setting is True.
            For Each Linia As String In File.ReadAllLines(Path.Combine(Command.Connection.Folder, Nazwa), Kodowanie)
                If Dodane >= Ile Then Exit For
                If Linia = "" Then Continue For
                ' Quotes are not handled and every value stays text, unlike the driver, which
                ' honours the text delimiter and types columns from Schema.ini or the data.
                Dim Pola() As String = Linia.Split({Separator}, StringSplitOptions.None)
                While Kolumny.Count < Pola.Length
                    Kolumny.Add("F" & (Kolumny.Count + 1))
                End While
                Dodaj_Kolumny(Table, Kolumny)
                Dim Wiersz As DataRow = Table.NewRow()
                For i As Integer = 0 To Pola.Length - 1
                    If Pola(i) <> "" Then Wiersz(i) = Pola(i)
                Next
                Table.Rows.Add(Wiersz)
                Dodane += 1
            Next
            Return Dodane
        End Function

        ''' <summary>Adds the columns the table lacks; a name already there gets a number, e.g. Col1.</summary>
        Private Sub Dodaj_Kolumny(ByVal Table As DataTable, ByVal Kolumny As List(Of String))
            For i As Integer = Table.Columns.Count To Kolumny.Count - 1
                Dim Kolumna As String = Kolumny(i)
                Dim Numer As Integer = 0
                While Table.Columns.Contains(Kolumna)
                    Numer += 1
                    Kolumna = Kolumny(i) & Numer
                End While
                Table.Columns.Add(Kolumna, GetType(String))
            Next
        End Sub

        Public Sub Dispose()
        End Sub
    End Class
End Namespace

' Stands in for Microsoft SQL Server (and, in CSV mode, for the Microsoft Text Driver over an export
' folder) for testing here: a TDS 7.4 server on 127.0.0.1 that keeps its data in SQLite.
'   --port N        listen on 127.0.0.1:N
'   --schema FILE   run a T-SQL script (batches split on GO lines) into a fresh database at start
'   --db FILE       the SQLite file (default: a file in the temp folder)
'   --csv FOLDER    CSV mode: every connection reads the folder's *.csv files into its own tables
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program

    Private mDbPath As String
    Private mCsvFolder As String

    Function Main(args As String()) As Integer
        Dim port As Integer = 1433
        Dim schema As String = Nothing
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = CInt(args(i + 1))
                Case "--schema" : schema = args(i + 1)
                Case "--db" : mDbPath = Path.GetFullPath(args(i + 1))
                Case "--csv" : mCsvFolder = Path.GetFullPath(args(i + 1))
                Case Else
                    Console.Error.WriteLine("unknown option " & args(i))
                    Return 2
            End Select
        Next

        If mCsvFolder Is Nothing Then
            If mDbPath Is Nothing Then mDbPath = Path.Combine(Path.GetTempPath(), "sqlserver-" & Environment.ProcessId & ".db")
            If schema IsNot Nothing Then
                For Each suffix As String In {"", "-wal", "-shm"}
                    File.Delete(mDbPath & suffix)
                Next
                If Not RunScript(schema) Then Return 1
            End If
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on " & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
            worker.Start(client)
        Loop
    End Function

    ''' <summary>
    ''' Runs a T-SQL script batch by batch; a batch ends at a line that is just GO.
    ''' </summary>
    Private Function RunScript(fileName As String) As Boolean
        Using runner As New TSqlRunner(OpenDatabase(), False)
            For Each batch As String In Regex.Split(File.ReadAllText(fileName), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    runner.Run(batch, Nothing, New List(Of StatementResult))
                Catch ex As Exception
                    Console.Error.WriteLine(fileName & ": " & ex.Message & Environment.NewLine & batch)
                    Return False
                End Try
            Next
        End Using
        Return True
    End Function

    ''' <summary>
    ''' One thread per client connection, each with its own SQLite connection.
    ''' </summary>
    Private Sub Serve(state As Object)
        Dim client As TcpClient = CType(state, TcpClient)
        Try
            Using runner As New TSqlRunner(OpenDatabase(), mCsvFolder IsNot Nothing)
                Dim session As New TdsSession(client, runner)
                session.Run()
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In CSV mode a new in-memory database with the folder's files; otherwise the shared database file.
    ''' </summary>
    Private Function OpenDatabase() As SqliteConnection
        If mCsvFolder IsNot Nothing Then Return CsvFolder.Load(mCsvFolder)
        Dim builder As New SqliteConnectionStringBuilder With {.DataSource = mDbPath, .DefaultTimeout = 60, .Pooling = False}
        Dim con As New SqliteConnection(builder.ToString())
        con.Open()
        Using cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=30000;"
            cmd.ExecuteNonQuery()
        End Using
        Return con
    End Function

End Module

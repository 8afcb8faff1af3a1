' Stands in for SQL Server: listens on 127.0.0.1 (port from the command line, default 14333), speaks
' the part of TDS that System.Data.SqlClient uses and runs each statement on PostgreSQL through
' Npgsql, one PostgreSQL database (lower-cased name) per SQL Server database.
' PostgreSQL is found through PGHOST, PGPORT, PGUSER, PGPASSWORD (defaults 127.0.0.1, 54329, postgres).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Npgsql

Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 14333)
        ' Column spellings of the schema scripts, used when the SQL text does not name a column.
        Dim dir = Path.Combine(AppContext.BaseDirectory, "sql")
        If Directory.Exists(dir) Then
            For Each f In Directory.GetFiles(dir, "*.sql")
                TSql.AddNames(TSql.SchemaNames, File.ReadAllText(f))
            Next
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & ", PostgreSQL " & PgConnectionString("postgres"))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New TdsSession(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Function PgConnectionString(database As String) As String
        Dim b As New NpgsqlConnectionStringBuilder()
        b.Host = If(Environment.GetEnvironmentVariable("PGHOST"), "127.0.0.1")
        b.Port = CInt(If(Environment.GetEnvironmentVariable("PGPORT"), "54329"))
        b.Username = If(Environment.GetEnvironmentVariable("PGUSER"), "postgres")
        b.Password = Environment.GetEnvironmentVariable("PGPASSWORD")
        b.Database = database
        Return b.ConnectionString
    End Function

End Module

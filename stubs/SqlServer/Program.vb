' Stands in for Microsoft SQL Server: a small server that speaks the subset of the TDS protocol
' that System.Data.SqlClient (Mono's and .NET's) uses, rewrites the little T-SQL that PostgreSQL
' cannot take, and hands the statements to PostgreSQL through Npgsql.
'
' Settings: settings.json beside the program (Port, PostgreSql connection string, LogSql);
' command line: [port] [postgresql-connection-string] override them.

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.Json
Imports System.Threading

Module Program
    Public LogSql As Boolean

    Sub Main(args As String())
        Dim port = 14330
        Dim pg = "Host=127.0.0.1;Port=54320;Username=postgres;Database=eleave"
        Dim file = Path.Combine(AppContext.BaseDirectory, "settings.json")
        If IO.File.Exists(file) Then
            Using doc = JsonDocument.Parse(IO.File.ReadAllText(file))
                Dim el As JsonElement
                If doc.RootElement.TryGetProperty("Port", el) Then port = el.GetInt32()
                If doc.RootElement.TryGetProperty("PostgreSql", el) Then pg = el.GetString()
                If doc.RootElement.TryGetProperty("LogSql", el) Then LogSql = el.GetBoolean()
            End Using
        End If
        If args.Length > 0 Then port = Integer.Parse(args(0))
        If args.Length > 1 Then pg = args(1)

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & ", PostgreSQL: " & pg)
        While True
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client, pg)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        End While
    End Sub
End Module

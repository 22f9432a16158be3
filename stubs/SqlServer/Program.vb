' Stand-in for Microsoft SQL Server, which can't be had on these machines: a TDS server on
' 127.0.0.1 that speaks what Mono's System.Data.SqlClient sends (prelogin without encryption,
' login, SQL batches, sp_executesql RPC calls, transaction requests) and keeps its data in SQLite
' through Mono.Data.Sqlite, one file a database, translating the T-SQL it receives (TSql.vb).
' Usage: SqlServer.exe <port> <data folder> <login> <password> <database> [<database> ...]
' The login is created with that password if the data folder has no login of that name; each
' database is created empty if missing. Logins live in master.db of the data folder, a database
' that sessions naming none use like any other.
Module Program
    Public strDataFolder As String

    Sub Main(ByVal args() As String)
        strDataFolder = args(1)
        Directory.CreateDirectory(strDataFolder)
        SqliteFunction.RegisterFunction(GetType(FnIsNumeric))
        SqliteFunction.RegisterFunction(GetType(FnIsDate))
        SqliteFunction.RegisterFunction(GetType(FnToDate))
        SqliteFunction.RegisterFunction(GetType(FnUdf))
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(strDataFolder, "master.db"))
            cn.Open()
            Dim cmd As New SqliteCommand("create table if not exists logins (name text primary key, password text);" &
                                         "insert or ignore into logins values (@n, @p)", cn)
            cmd.Parameters.AddWithValue("@n", args(2))
            cmd.Parameters.AddWithValue("@p", args(3))
            cmd.ExecuteNonQuery()
        End Using
        For Each strDb As String In {"master"}.Concat(args.Skip(4))
            Using cn As New SqliteConnection("Data Source=" & Path.Combine(strDataFolder, strDb & ".db"))
                cn.Open()
                Dim cmd As New SqliteCommand("create table if not exists _udf (name text primary key, params text, body text);" &
                                             "create table if not exists _types (name text primary key, cols text)", cn)
                cmd.ExecuteNonQuery()
            End Using
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim th As New Threading.Thread(Sub() Call New TdsSession(client).Run())
            th.IsBackground = True
            th.Start()
        Loop
    End Sub
End Module

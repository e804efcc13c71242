' A stand-in for SQL Server: listens on 127.0.0.1 for TDS 7.4 and hands every statement to SQLite.
' Usage: dotnet SqlServer.dll <port> <datafile> <schema.sql>
' The data file is attached to each session's SQLite connection as "dbo"; when it is missing, schema.sql creates it.
Module Program
    Public DataFile As String

    Sub Main(args As String())
        If args.Length < 3 Then Console.Error.WriteLine("usage: SqlServer <port> <datafile> <schema.sql>") : Environment.Exit(2)
        DataFile = Path.GetFullPath(args(1))
        If Not File.Exists(DataFile) Then
            Using db = OpenDb(), cmd = db.CreateCommand()
                cmd.CommandText = File.ReadAllText(args(2))
                cmd.ExecuteNonQuery()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0) & ", data " & DataFile)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Function OpenDb() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=:memory:;Pooling=False")
        db.Open()
        Using cmd = db.CreateCommand()
            cmd.CommandText = "ATTACH DATABASE @file AS dbo"
            cmd.Parameters.AddWithValue("@file", DataFile)
            cmd.ExecuteNonQuery()
        End Using
        Return db
    End Function
End Module

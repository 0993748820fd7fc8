' Stand-in for SQL Server, which can't be had on these machines; it is not SQL Server. It listens on
' 127.0.0.1 at the port it is given, speaks the part of TDS that SqlClient uses for the Conductor
' data library, and hands each statement, translated from T-SQL, to a MariaDB server through
' MySqlConnector, which does the real work. Each login opens a MariaDB connection with the login's
' own user and password. At start it creates the tables of the schema file where they are missing.
'
' Usage: SqlServer <port> <MariaDB connection string> <schema file>

Module Program

    Function Main(Args As String()) As Integer
        If Args.Length <> 3 Then
            Console.Error.WriteLine("Usage: SqlServer <port> <MariaDB connection string> <schema file>")
            Return 2
        End If
        Using Db As New MySqlConnection(Args(1))
            Db.Open()
            For Each Statement In TSqlTranslator.Translate(File.ReadAllText(Args(2)))
                Using Command As New MySqlCommand(Statement, Db)
                    Command.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim Listener As New TcpListener(IPAddress.Loopback, Integer.Parse(Args(0)))
        Listener.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1," & Args(0))
        Do
            Dim Session As New TdsSession(Listener.AcceptTcpClient(), Args(1))
            Dim Worker As New Thread(AddressOf Session.Run) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Function

End Module

' The library's one short example: a caller's part, and no more. It makes the product's settings,
' points SecSet at the database server given in CONDUCTOR_SECSET (run.sh sets it for the SQL Server
' stand-in), then reads the connection string and the server's clock, writes an event log entry and
' sends a message to the robot on this machine.

Module Program

    Sub Main()
        Helper.CreateSettingRegistry()
        SetRegSetting(Helper.PublisherName, Helper.ProductName, Helper.Version, "SecSet", Environment.GetEnvironmentVariable("CONDUCTOR_SECSET"), True)
        Console.WriteLine("Connection string: " & Helper.GetConnectionString("Example"))
        Console.WriteLine("Server date and time: " & Helper.GetServerDateTime("Example"))
        Helper.WriteLog("Example", "1.0", Environment.UserName, "The example ran")
        Console.WriteLine("Event log: written")
        Console.WriteLine("Robot's reply: " & Helper.SendMessage("127.0.0.1", "127.0.0.1", "Run", "Invoices", "Example"))
    End Sub

End Module

''' <summary>
''' Messages to a robot: a MessageLogs row, the message over TCP to port 1112, and the reply that
''' the robot client stand-in writes back through ReceiveDateCompleted.
''' </summary>
Public Class MessagingTests

    ''' <summary>
    ''' The row is read through a context of its own, so its values come from the database and not
    ''' from the context that wrote them.
    ''' </summary>
    Private Shared Function Logged(AutoID As Long) As MessageLog
        Using Db = Database()
            Return Db.MessageLogs.Single(Function(m) m.AutoID = AutoID)
        End Using
    End Function

    Private Shared Function ReplyTime(AutoID As Long) As Date?
        Using Db = Database()
            Return Db.ExecuteQuery(Of Date?)("SELECT ResDt FROM MessageLogs WHERE AutoID = {0}", AutoID).Single()
        End Using
    End Function

    Private Shared Function LastAutoID() As Long
        Using Db = Database()
            ' The highest AutoID is taken as the row the send just wrote. This holds only while no
            ' other test writes messages at the same time.
            Return Db.MessageLogs.Max(Function(m) m.AutoID)
        End Using
    End Function

    <Fact>
    Public Sub SendMessage_ReturnsTheRobotsReply_AndTheRowHoldsIt()
        UseStandIn()
        Dim Reply = Helper.SendMessage("127.0.0.1", "127.0.0.1", "Run", "Invoices", "Tests", "now")
        Assert.Equal("Done Run: Invoices", Reply)
        Dim Row = Logged(LastAutoID())
        ' The command is expected to be stored upper-cased, although it was passed as "Run".
        Assert.Equal("RUN", Row.ReqCommand)
        Assert.Equal(Company, Row.CompanyCode)
        Assert.Equal(Reply, Row.ResMessage)
        Assert.True(ReplyTime(Row.AutoID).HasValue)
    End Sub

    <Fact>
    Public Sub WS_SendMessage_ReturnsTheRobotsReply_ThroughTheConnectionStringHandedIn()
        UseStandIn()
        Dim ConnectionString = Helper.GetConnectionString("Service")
        Dim Reply = Helper.WS_SendMessage(ConnectionString, "127.0.0.1", "127.0.0.1", "Stop", "Payroll", "Service", "", "OTHERCO")
        Assert.Equal("Done Stop: Payroll", Reply)
        Dim Row = Logged(LastAutoID())
        ' The logged company is the one passed to WS_SendMessage, not the CompanyCode setting that
        ' UseStandIn stored.
        Assert.Equal("OTHERCO", Row.CompanyCode)
        Assert.Equal(Reply, Row.ResMessage)
        Assert.True(ReplyTime(Row.AutoID).HasValue)
    End Sub

    <Fact>
    Public Sub SendMessage_ToAnAddressWhereNoRobotListens_Fails()
        UseStandIn()
        ' No robot listens at this second loopback address, so the connection fails.
        ' Assert.Throws(Of Exception) demands exactly the base Exception type, which carries the
        ' prefixed message.
        Dim Failure = Assert.Throws(Of Exception)(Function() Helper.SendMessage("127.0.0.1", "127.0.0.2", "Run", "Invoices", "Tests"))
        Assert.StartsWith("Send Message Error: ", Failure.Message)
    End Sub

End Class

' Stand-in for the robot client program, which can't be had; it is not that program. It listens on
' 127.0.0.1 port 1112 for the messages that Helper.SendMessage sends ("AutoID|COMMAND|message|argument")
' and answers each through Helper.ReceiveDateCompleted, with a reply made from the command and the
' message. It finds the database through the product's registry settings, as the library does.

Module Program

    Sub Main()
        Dim Listener As New TcpListener(IPAddress.Loopback, 1112)
        Listener.Start()
        Console.WriteLine("RobotClient stand-in listening on 127.0.0.1:1112")
        Do
            Using Client = Listener.AcceptTcpClient(), Reader As New StreamReader(Client.GetStream(), Encoding.UTF8)
                Dim Message = Reader.ReadToEnd()
                Try
                    Dim Parts = Message.Split(New Char() {"|"c}, 4)
                    Helper.ReceiveDateCompleted(CLng(Parts(0)), "Done " & Parts(1) & ": " & Parts(2), "RobotClient")
                Catch ex As Exception
                    Console.Error.WriteLine("RobotClient stand-in: " & Message & ": " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

End Module

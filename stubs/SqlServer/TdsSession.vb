' Part of the SQL Server stand-in (see Program.vb).

''' <summary>
''' One client connection: PRELOGIN and LOGIN7, then SQL batches, sp_executesql calls and
''' transaction requests, each carried out on the session's own MariaDB connection.
''' </summary>
Friend Class TdsSession
    Private Const LoginPacketSize As Integer = 4096
    Private Const SelectCommand As Integer = &HC1

    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_MariaDb As String
    Private m_Db As MySqlConnection
    Private m_PacketSize As Integer = LoginPacketSize
    Private m_PacketId As Byte
    Private m_Transaction As Long

    Public Sub New(Client As TcpClient, MariaDb As String)
        m_Client = Client
        m_Stream = Client.GetStream()
        m_MariaDb = MariaDb
    End Sub

    Public Sub Run()
        Try
            Do
                Dim Type As Byte
                Dim Data = ReadMessage(Type)
                If Data Is Nothing Then Exit Do
                Select Case Type
                    Case &H12 : Send(PreLogin())
                    Case &H10 : If Not Login(Data) Then Exit Do
                    Case &H1 : Send(Execute(Encoding.Unicode.GetString(Data, Headers(Data), Data.Length - Headers(Data)), New List(Of MySqlParameter), False))
                    Case &H3 : Send(Rpc(Data))
                    Case &HE : Send(TransactionRequest(Data))
                    Case &H6
                        Dim Out As New TdsWriter()
                        Out.Done(&HFD, &H20, 0, 0)
                        Send(Out.ToArray())
                    Case Else : Throw New NotSupportedException("TDS message type 0x" & Type.ToString("X2") & " is not supported by the stand-in.")
                End Select
            Loop
        Catch ex As IOException
            ' The client went away.
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer stand-in: " & ex.ToString())
        Finally
            If m_Db IsNot Nothing Then m_Db.Dispose()
            m_Client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The data of one message, put together from its packets; Nothing when the client has closed.
    ''' </summary>
    Private Function ReadMessage(ByRef Type As Byte) As Byte()
        Dim Data As New List(Of Byte)
        Dim Header(7) As Byte
        Do
            If m_Stream.ReadAtLeast(Header, 8, False) < 8 Then Return Nothing
            Type = Header(0)
            Dim Body(((CInt(Header(2)) << 8) Or Header(3)) - 9) As Byte
            m_Stream.ReadExactly(Body)
            Data.AddRange(Body)
            If (Header(1) And 1) = 1 Then Return Data.ToArray()
        Loop
    End Function

    ''' <summary>
    ''' Sends a reply as tabular-result packets no larger than the packet size agreed at login.
    ''' </summary>
    Private Sub Send(Data As Byte())
        Dim Offset = 0
        Do
            Dim Length = Math.Min(m_PacketSize - 8, Data.Length - Offset)
            Dim Last = Offset + Length = Data.Length
            m_PacketId = CByte((m_PacketId + 1) Mod 256)
            Dim Header = New Byte() {&H4, CByte(If(Last, 1, 0)), CByte((Length + 8) >> 8), CByte((Length + 8) And &HFF), 0, 0, m_PacketId, 0}
            m_Stream.Write(Header, 0, 8)
            m_Stream.Write(Data, Offset, Length)
            Offset += Length
            If Last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The length of ALL_HEADERS, which opens every batch, RPC and transaction request.
    ''' </summary>
    Private Shared Function Headers(Data As Byte()) As Integer
        Return BitConverter.ToInt32(Data, 0)
    End Function

    ''' <summary>
    ''' PRELOGIN reply: the version, no encryption, the instance accepted and no MARS.
    ''' </summary>
    Private Shared Function PreLogin() As Byte()
        Return New Byte() {
            0, 0, 21, 0, 6,
            1, 0, 27, 0, 1,
            2, 0, 28, 0, 1,
            4, 0, 29, 0, 1,
            &HFF,
            11, 0, &H8, &H34, 0, 0,
            2,
            0,
            0}
    End Function

    ''' <summary>
    ''' LOGIN7: the login's user and password open a MariaDB connection. The reply is LOGINACK with
    ''' TDS 7.4 and version 11.0 (LINQ to SQL takes its 2008 mode from it), the database and the
    ''' packet size; or a login failure.
    ''' </summary>
    Private Function Login(Data As Byte()) As Boolean
        Dim Field = Function(At As Integer) Encoding.Unicode.GetString(Data, BitConverter.ToUInt16(Data, At), 2 * BitConverter.ToUInt16(Data, At + 2))
        ' The password travels with each byte's halves swapped and XOR A5.
        Dim Scrambled = New TdsReader(Data, BitConverter.ToUInt16(Data, 44)).ReadBytes(2 * BitConverter.ToUInt16(Data, 46))
        Dim Password = Encoding.Unicode.GetString(Scrambled.Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And &HFF)).ToArray())
        Dim User = Field(40)
        Dim Database = Field(68)
        Dim Out As New TdsWriter()
        Try
            Dim Settings As New MySqlConnectionStringBuilder(m_MariaDb) With {.UserID = User, .Password = Password, .AllowUserVariables = True}
            m_Db = New MySqlConnection(Settings.ConnectionString)
            m_Db.Open()
            ' SQL Server pads a char(n) value with spaces to its full length when it reads it back.
            Using Command As New MySqlCommand("SET SESSION sql_mode = CONCAT(@@sql_mode, ',PAD_CHAR_TO_FULL_LENGTH')", m_Db)
                Command.ExecuteNonQuery()
            End Using
        Catch ex As MySqlException
            Out.ErrorToken(18456, 14, "Login failed for user '" & User & "'. " & ex.Message)
            Out.Done(&HFD, TdsWriter.DoneError, 0, 0)
            Send(Out.ToArray())
            Return False
        End Try
        Dim Requested = BitConverter.ToInt32(Data, 8)
        Out.EnvChange(1, Database, "master")
        Out.EnvChange(7, New Byte() {&H9, &H4, &HD0, &H0, &H34}, New Byte() {})
        Dim Ack As New TdsWriter()
        Ack.Write(CByte(1))
        Ack.Write(New Byte() {&H74, 0, 0, &H4})
        Ack.BVarChar("SqlServer stand-in")
        Ack.Write(New Byte() {11, 0, &H8, &H34})
        Dim AckData = Ack.ToArray()
        Out.Write(CByte(&HAD))
        Out.Write(CUShort(AckData.Length))
        Out.Write(AckData)
        Out.EnvChange(4, Requested.ToString(), LoginPacketSize.ToString())
        Out.Done(&HFD, 0, 0, 0)
        Send(Out.ToArray())
        m_PacketSize = Requested
        Return True
    End Function

    ''' <summary>
    ''' An RPC call of sp_executesql: the statement, the parameter declarations, then the values.
    ''' </summary>
    Private Function Rpc(Data As Byte()) As Byte()
        Dim Message As New TdsReader(Data, Headers(Data))
        Dim NameLength = Message.ReadUShort()
        Dim Procedure = If(NameLength = &HFFFF, "#" & Message.ReadUShort(), Message.ReadText(NameLength))
        Message.ReadUShort()
        Dim Values As New List(Of MySqlParameter)
        Do Until Message.AtEnd
            Dim Name = Message.ReadText(Message.ReadByte())
            Message.ReadByte()
            Values.Add(New MySqlParameter(Name, If(Message.Value(), DBNull.Value)))
        Loop
        If Procedure <> "#10" AndAlso Not Procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim Out As New TdsWriter()
            Out.ErrorToken(2812, 16, "Could not find stored procedure '" & Procedure & "'.")
            Out.Done(&HFE, TdsWriter.DoneError, 0, 0)
            Return Out.ToArray()
        End If
        Return Execute(CStr(Values(0).Value), Values.Skip(2).ToList(), True)
    End Function

    ''' <summary>
    ''' Runs each statement of a batch on MariaDB: a result set as COLMETADATA, ROWs and a DONE with
    ''' its row count; other statements as a DONE with the rows they touched; a failure as an ERROR
    ''' with MariaDB's message.
    ''' </summary>
    Private Function Execute(Sql As String, Values As List(Of MySqlParameter), IsRpc As Boolean) As Byte()
        Dim Out As New TdsWriter()
        Dim LastToken = CByte(If(IsRpc, &HFE, &HFD))
        Try
            Dim Statements = TSqlTranslator.Translate(Sql)
            For i = 0 To Statements.Count - 1
                Dim Token = If(i = Statements.Count - 1, LastToken, CByte(If(IsRpc, &HFF, &HFD)))
                Dim More = If(i = Statements.Count - 1, 0, TdsWriter.DoneMore)
                Using Command As New MySqlCommand(Statements(i), m_Db)
                    For Each Value In Values
                        Command.Parameters.Add(New MySqlParameter(Value.ParameterName, Value.Value))
                    Next
                    Using Result = Command.ExecuteReader()
                        If Result.FieldCount = 0 Then
                            Out.Done(Token, More Or TdsWriter.DoneCount, 0, Math.Max(0, Result.RecordsAffected))
                        Else
                            Dim Columns = Enumerable.Range(0, Result.FieldCount).Select(Function(c) New TdsColumn(Result, c)).ToList()
                            Out.Write(CByte(&H81))
                            Out.Write(CUShort(Columns.Count))
                            Columns.ForEach(Sub(c) c.WriteMetadata(Out))
                            Dim Rows = 0L
                            Do While Result.Read()
                                Out.Write(CByte(&HD1))
                                For c = 0 To Columns.Count - 1
                                    Columns(c).WriteValue(Out, Result.GetValue(c))
                                Next
                                Rows += 1
                            Loop
                            Out.Done(Token, More Or TdsWriter.DoneCount, SelectCommand, Rows)
                        End If
                    End Using
                End Using
            Next
            If Statements.Count = 0 Then Out.Done(LastToken, 0, 0, 0)
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is NotSupportedException
            Out.ErrorToken(50000, 16, ex.Message)
            Out.Done(LastToken, TdsWriter.DoneError, 0, 0)
        End Try
        Return Out.ToArray()
    End Function

    ''' <summary>
    ''' Begin (5), commit (7) and rollback (8) of a transaction, carried out as a MariaDB transaction,
    ''' and answered with the ENVCHANGE that gives or takes back the transaction's descriptor.
    ''' </summary>
    Private Function TransactionRequest(Data As Byte()) As Byte()
        Dim Request = BitConverter.ToUInt16(Data, Headers(Data))
        Dim Out As New TdsWriter()
        Try
            Dim Sql = If(Request = 5, "START TRANSACTION", If(Request = 7, "COMMIT", If(Request = 8, "ROLLBACK", Nothing)))
            If Sql Is Nothing Then Throw New NotSupportedException("Transaction request " & Request & " is not supported by the stand-in.")
            Using Command As New MySqlCommand(Sql, m_Db)
                Command.ExecuteNonQuery()
            End Using
            If Request = 5 Then
                m_Transaction += 1
                Out.EnvChange(8, BitConverter.GetBytes(m_Transaction), New Byte() {})
            Else
                Out.EnvChange(CByte(If(Request = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(m_Transaction))
            End If
            Out.Done(&HFD, 0, 0, 0)
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is NotSupportedException
            Out.ErrorToken(50000, 16, ex.Message)
            Out.Done(&HFD, TdsWriter.DoneError, 0, 0)
        End Try
        Return Out.ToArray()
    End Function

End Class

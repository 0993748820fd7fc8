' Part of the SQL Server stand-in (see Program.vb): the TDS data types it reads and writes.

''' <summary>
''' Reads a TDS message: numbers little-endian, strings UTF-16, and typed values of RPC parameters.
''' </summary>
Friend Class TdsReader
    Private ReadOnly m_Data As Byte()
    Public Position As Integer

    Public Sub New(Data As Byte(), Start As Integer)
        m_Data = Data
        Position = Start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Position >= m_Data.Length
        End Get
    End Property

    Public Function ReadBytes(Count As Integer) As Byte()
        Dim Result = New ArraySegment(Of Byte)(m_Data, Position, Count).ToArray()
        Position += Count
        Return Result
    End Function

    Public Function ReadByte() As Byte
        Position += 1
        Return m_Data(Position - 1)
    End Function

    Public Function ReadUShort() As Integer
        Position += 2
        Return BitConverter.ToUInt16(m_Data, Position - 2)
    End Function

    Public Function ReadInt() As Integer
        Position += 4
        Return BitConverter.ToInt32(m_Data, Position - 4)
    End Function

    Public Function ReadText(Characters As Integer) As String
        Return Encoding.Unicode.GetString(ReadBytes(Characters * 2))
    End Function

    ''' <summary>
    ''' A value sent in parts: its total length, then chunks, each with its length, until an empty one.
    ''' </summary>
    Private Function Plp() As Byte()
        Dim Total = BitConverter.ToUInt64(ReadBytes(8), 0)
        If Total = ULong.MaxValue Then Return Nothing
        Dim Result As New List(Of Byte)
        Do
            Dim Chunk = ReadInt()
            If Chunk = 0 Then Return Result.ToArray()
            Result.AddRange(ReadBytes(Chunk))
        Loop
    End Function

    Private Shared Function Days(Data As Byte(), Start As Integer) As Integer
        Return Data(Start) Or (CInt(Data(Start + 1)) << 8) Or (CInt(Data(Start + 2)) << 16)
    End Function

    ''' <summary>
    ''' Datetime: days since 1900 and 1/300 seconds; smalldatetime: days since 1900 and minutes.
    ''' </summary>
    Private Shared Function DateTimeN(Data As Byte()) As Date
        If Data.Length = 4 Then
            Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(Data, 0)).AddMinutes(BitConverter.ToUInt16(Data, 2))
        End If
        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(Data, 0)).AddTicks(CLng(BitConverter.ToInt32(Data, 4)) * 100000 \ 3)
    End Function

    Private Shared Function IntN(Data As Byte()) As Object
        Select Case Data.Length
            Case 1 : Return Data(0)
            Case 2 : Return BitConverter.ToInt16(Data, 0)
            Case 4 : Return BitConverter.ToInt32(Data, 0)
            Case Else : Return BitConverter.ToInt64(Data, 0)
        End Select
    End Function

    ''' <summary>
    ''' The TYPE_INFO and value of one RPC parameter, as a .NET value; Nothing for NULL.
    ''' </summary>
    Public Function Value() As Object
        Dim Type = ReadByte()
        Select Case Type
            Case &H26, &H68, &H6D, &H6F, &H24 ' intn, bitn, floatn, datetimen, guid: a length byte before the value
                ReadByte()
                Dim Data = ReadBytes(ReadByte())
                If Data.Length = 0 Then Return Nothing
                Select Case Type
                    Case &H26 : Return IntN(Data)
                    Case &H68 : Return Data(0) <> 0
                    Case &H6D : Return If(Data.Length = 4, CDbl(BitConverter.ToSingle(Data, 0)), BitConverter.ToDouble(Data, 0))
                    Case &H6F : Return DateTimeN(Data)
                    Case Else : Return New Guid(Data)
                End Select
            Case &H6A, &H6C ' decimaln, numericn: precision and scale, then sign and magnitude
                ReadByte()
                ReadByte()
                Dim Scale = ReadByte()
                Dim Data = ReadBytes(ReadByte())
                If Data.Length = 0 Then Return Nothing
                Dim Parts = Enumerable.Range(0, 3).Select(Function(p) If(1 + p * 4 < Data.Length, BitConverter.ToInt32(Data, 1 + p * 4), 0)).ToArray()
                Return New Decimal(Parts(0), Parts(1), Parts(2), Data(0) = 0, Scale)
            Case &H28 ' daten: days since 0001-01-01
                Dim Data = ReadBytes(ReadByte())
                If Data.Length = 0 Then Return Nothing
                Return New Date(0).AddDays(Days(Data, 0))
            Case &H2A ' datetime2n: time in units of the scale, then the date
                Dim Scale = ReadByte()
                Dim Data = ReadBytes(ReadByte())
                If Data.Length = 0 Then Return Nothing
                Dim Units = 0L
                For p = Data.Length - 4 To 0 Step -1
                    Units = (Units << 8) Or Data(p)
                Next
                Return New Date(0).AddDays(Days(Data, Data.Length - 3)).AddTicks(Units * CLng(10 ^ (7 - Scale)))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' (n)varchar, (n)char, varbinary, binary: 2-byte lengths
                Dim MaxLength = ReadUShort()
                If Type <> &HA5 AndAlso Type <> &HAD Then ReadBytes(5)
                Dim Data As Byte()
                If MaxLength = &HFFFF Then
                    Data = Plp()
                Else
                    Dim Length = ReadUShort()
                    Data = If(Length = &HFFFF, Nothing, ReadBytes(Length))
                End If
                Return Decode(Type, Data)
            Case &H22, &H23, &H63 ' image, text, ntext: 4-byte lengths
                ReadInt()
                If Type <> &H22 Then ReadBytes(5)
                Dim Length = ReadInt()
                Return Decode(Type, If(Length = -1, Nothing, ReadBytes(Length)))
            Case Else
                Throw New NotSupportedException("TDS parameter type 0x" & Type.ToString("X2") & " is not supported by the stand-in.")
        End Select
    End Function

    Private Shared Function Decode(Type As Byte, Data As Byte()) As Object
        If Data Is Nothing Then Return Nothing
        Select Case Type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(Data)
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(Data)
            Case Else : Return Data
        End Select
    End Function
End Class

''' <summary>
''' Writes TDS tokens; BinaryWriter writes numbers little-endian, as TDS wants them.
''' </summary>
Friend Class TdsWriter
    Inherits BinaryWriter

    Public Const DoneMore As Integer = &H1
    Public Const DoneError As Integer = &H2
    Public Const DoneCount As Integer = &H10

    Public Sub New()
        MyBase.New(New MemoryStream())
    End Sub

    Public Function ToArray() As Byte()
        Flush()
        Return CType(BaseStream, MemoryStream).ToArray()
    End Function

    Public Sub BVarChar(Value As String)
        Write(CByte(Value.Length))
        Write(Encoding.Unicode.GetBytes(Value))
    End Sub

    Public Sub UsVarChar(Value As String)
        Write(CUShort(Value.Length))
        Write(Encoding.Unicode.GetBytes(Value))
    End Sub

    ''' <summary>
    ''' DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF), with the statement's row count.
    ''' </summary>
    Public Sub Done(Token As Byte, Status As Integer, Command As Integer, Count As Long)
        Write(Token)
        Write(CUShort(Status))
        Write(CUShort(Command))
        Write(Count)
    End Sub

    ''' <summary>
    ''' An ENVCHANGE token of the given type, with its new and old value as bytes.
    ''' </summary>
    Public Sub EnvChange(Type As Byte, NewValue As Byte(), OldValue As Byte())
        Write(CByte(&HE3))
        Write(CUShort(3 + NewValue.Length + OldValue.Length))
        Write(Type)
        Write(CByte(NewValue.Length))
        Write(NewValue)
        Write(CByte(OldValue.Length))
        Write(OldValue)
    End Sub

    ''' <summary>
    ''' An ENVCHANGE whose values are strings, each a character count and UTF-16.
    ''' </summary>
    Public Sub EnvChange(Type As Byte, NewValue As String, OldValue As String)
        Write(CByte(&HE3))
        Write(CUShort(3 + 2 * (NewValue.Length + OldValue.Length)))
        Write(Type)
        BVarChar(NewValue)
        BVarChar(OldValue)
    End Sub

    ''' <summary>
    ''' An ERROR token; severity 16 and above makes SqlClient throw a SqlException.
    ''' </summary>
    Public Sub ErrorToken(Number As Integer, Severity As Byte, Message As String)
        Dim Body As New TdsWriter()
        Body.Write(Number)
        Body.Write(CByte(1))
        Body.Write(Severity)
        Body.UsVarChar(Message)
        Body.BVarChar("SqlServer stand-in")
        Body.BVarChar("")
        Body.Write(1)
        Dim Data = Body.ToArray()
        Write(CByte(&HAA))
        Write(CUShort(Data.Length))
        Write(Data)
    End Sub
End Class

''' <summary>
''' A result column, typed in TDS from the type that MariaDB gave it, so that SqlDataReader's typed
''' getters read it.
''' </summary>
Friend Class TdsColumn
    Private ReadOnly m_Name As String
    Private ReadOnly m_Type As Byte
    Private ReadOnly m_Size As Byte
    Private ReadOnly m_Scale As Byte

    Public Sub New(Reader As MySqlDataReader, Ordinal As Integer)
        m_Name = Reader.GetName(Ordinal)
        Dim FieldType = Reader.GetFieldType(Ordinal)
        Select Case FieldType
            Case GetType(Boolean) : m_Type = &H68 : m_Size = 1
            Case GetType(Byte) : m_Type = &H26 : m_Size = 1
            Case GetType(SByte), GetType(Short) : m_Type = &H26 : m_Size = 2
            Case GetType(UShort), GetType(Integer) : m_Type = &H26 : m_Size = 4
            Case GetType(UInteger), GetType(Long), GetType(ULong) : m_Type = &H26 : m_Size = 8
            Case GetType(Single), GetType(Double) : m_Type = &H6D : m_Size = 8
            Case GetType(Decimal)
                m_Type = &H6A
                m_Size = 17
                m_Scale = CByte(If(Reader.GetColumnSchema()(Ordinal).NumericScale, 0))
            Case GetType(Date)
                If Reader.GetDataTypeName(Ordinal) = "DATE" Then m_Type = &H28 Else m_Type = &H6F : m_Size = 8
            Case GetType(Byte()) : m_Type = &HA5
            Case Else : m_Type = &HE7
        End Select
    End Sub

    ''' <summary>
    ''' The column's part of COLMETADATA: user type, flags (nullable), TYPE_INFO and name.
    ''' </summary>
    Public Sub WriteMetadata(Out As TdsWriter)
        Out.Write(0)
        Out.Write(CUShort(1))
        Out.Write(m_Type)
        Select Case m_Type
            Case &H68, &H26, &H6D, &H6F : Out.Write(m_Size)
            Case &H6A : Out.Write(m_Size) : Out.Write(CByte(38)) : Out.Write(m_Scale)
            Case &HA5 : Out.Write(UShort.MaxValue)
            Case &HE7 : Out.Write(UShort.MaxValue) : Out.Write(New Byte() {&H9, &H4, &HD0, &H0, &H34})
        End Select
        Out.BVarChar(m_Name)
    End Sub

    Public Sub WriteValue(Out As TdsWriter, Value As Object)
        If TypeOf Value Is DBNull Then
            If m_Type = &HA5 OrElse m_Type = &HE7 Then Out.Write(ULong.MaxValue) Else Out.Write(CByte(0))
            Return
        End If
        Select Case m_Type
            Case &H68
                Out.Write(CByte(1))
                Out.Write(CBool(Value))
            Case &H26
                Out.Write(m_Size)
                Out.Write(BitConverter.GetBytes(System.Convert.ToInt64(Value)), 0, m_Size)
            Case &H6D
                Out.Write(CByte(8))
                Out.Write(System.Convert.ToDouble(Value))
            Case &H6A
                Dim Number = SqlDecimal.ConvertToPrecScale(New SqlDecimal(CDec(Value)), 38, m_Scale)
                Out.Write(CByte(17))
                Out.Write(CByte(If(Number.IsPositive, 1, 0)))
                For Each Part In Number.Data
                    Out.Write(Part)
                Next
            Case &H28
                Out.Write(CByte(3))
                Out.Write(BitConverter.GetBytes(CDate(Value).Ticks \ TimeSpan.TicksPerDay), 0, 3)
            Case &H6F
                ' Days since 1900 and 1/300 seconds since midnight; a time that rounds up to midnight
                ' starts the next day.
                Dim Moment = CDate(Value)
                Dim Days = (Moment.Date - New Date(1900, 1, 1)).Days
                Dim Ticks = CInt(Math.Round(Moment.TimeOfDay.Ticks * 3 / 100000.0))
                If Ticks >= 300 * 86400 Then Days += 1 : Ticks = 0
                Out.Write(CByte(8))
                Out.Write(Days)
                Out.Write(Ticks)
            Case Else
                ' PLP: the total length, one chunk with its length, and an empty chunk to end.
                Dim Data = If(m_Type = &HA5, CType(Value, Byte()), Encoding.Unicode.GetBytes(System.Convert.ToString(Value)))
                Out.Write(CULng(Data.Length))
                If Data.Length > 0 Then
                    Out.Write(Data.Length)
                    Out.Write(Data)
                End If
                Out.Write(0)
        End Select
    End Sub
End Class

' Keeps per-machine settings under one fixed registry key, builds a SQL Server connection string
' from the stored credential triple, and runs database work through DataClassesDataContext: server
' time, event logging, licence expiry, company profile lookup, feature permission checks and
' request/response messaging. The Public region shares module state: m_SecSet and m_CompanyCode
' are loaded from the registry on first use and reused by later calls. Every database method there
' calls GetConnectionString first, so a missing or malformed SecSet fails at that point. The Web
' Service region repeats the same work but takes the connection string, encrypted credentials and
' company code as arguments instead of reading registry state. A message is written to
' MessageLogs, sent over Winsock to port 1112, and answered when the receiving side calls
' ReceiveDateCompleted to fill in ResMessage.
Imports System
Imports PosUtilities.PosUtilities

Public Module Helper

#Region "Public"


    ''' <summary>
    ''' Publisher, product and version together name the registry location that every
    ''' Get/SetRegSetting call here uses, so changing any of them points the module at a different,
    ''' empty key.
    ''' </summary>
    Public Const PublisherName As String = "IT Consult DD"
    Public Const ProductName As String = "UiPath Conductor"
    ''' <summary>
    ''' Also used as the catalog name in both connection-string builders.
    ''' </summary>
    Public Const Database As String = "UiPath Conductor"
    Public Const Version As String = "3.3"
    ''' <summary>
    ''' Cached "server|user|password" text; an empty string means it has not been read from the
    ''' registry yet.
    ''' </summary>
    Private m_SecSet As String = ""
    Private m_CompanyCode As String = ""
    ''' <summary>
    ''' Decrypted once when the module initialises, then written back as the SecSet default by
    ''' CreateSettingRegistry and by GetConnectionString when the setting is missing.
    ''' </summary>
    Private m_DefSecSet As String = RmDeCrypt("005144307112181f1b19701d11")
    ''' <summary>
    ''' Reads the registry only while the cache is empty, so a blank stored code is looked up again
    ''' on every read until a non-empty one exists.
    ''' </summary>
    Public ReadOnly Property CompanyCode As String
        Get
            If m_CompanyCode.Length = 0 Then m_CompanyCode = GetRegSetting(PublisherName, ProductName, Version, "CompanyCode", True)
            Return m_CompanyCode
        End Get
    End Property


    ''' <summary>
    ''' Writes the defaults only when the key does not exist yet, so values already present are
    ''' never overwritten. The trailing flag is True only for CompanyCode and SecSet, which matches
    ''' the True passed when those two are read back.
    ''' </summary>
    Public Sub CreateSettingRegistry()
        If Not RegSettingExists(PublisherName, ProductName, Version) Then
            CreateRegSetting(PublisherName, ProductName, Version)
            SetRegSetting(PublisherName, ProductName, Version, "LogPath", "C:\Conductor Client\Log\", False)
            SetRegSetting(PublisherName, ProductName, Version, "RobotPath", "C:\Program Files (x86)\UiPath\Studio\", False)
            SetRegSetting(PublisherName, ProductName, Version, "ProcessPackagePath", "C:\Conductor Client\Packages\", False)
            SetRegSetting(PublisherName, ProductName, Version, "DesktopShortCut", "True", False)
            SetRegSetting(PublisherName, ProductName, Version, "URL", "http://www.robot-vendor.example/conductor", False)
            SetRegSetting(PublisherName, ProductName, Version, "NavBar", "Left", False)
            SetRegSetting(PublisherName, ProductName, Version, "Skin", "WXI", False)
            SetRegSetting(PublisherName, ProductName, Version, "CompanyCode", "", True)
            SetRegSetting(PublisherName, ProductName, Version, "SecSet", m_DefSecSet, True)
        End If
        ' Runs on every call, not just on first creation, so the company-code cache is refreshed
        ' from whatever the key now holds.
        m_CompanyCode = GetRegSetting(PublisherName, ProductName, Version, "CompanyCode", True)
        Dim Val = GetRegSetting(PublisherName, ProductName, Version, "Skin", False)
        ' Puts back the default skin if the Skin value exists but has been cleared.
        If Val = "" Then SetRegSetting(PublisherName, ProductName, Version, "Skin", "WXI", False)

    End Sub

    ''' <summary>
    ''' Opens the modal settings editor for the same key, with SecSet hidden and CompanyCode shown
    ''' as a secured column. The dialog is disposed when it closes.
    ''' </summary>
    Public Sub ShowSettingFromRegistry()
        Using rs As New PosUtilities.RegSetting(PublisherName, ProductName, Version, True)
            rs.ColumnsHide = "SecSet"
            rs.ColumnsSecure = "CompanyCode"
            rs.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Example: SecSet "db1|u|p", ApplicationName "Client" and company code "C01" give
    ''' Server=db1;User=u;Password=p;Database=&lt;Database&gt;;Application Name=Client: C01.
    ''' </summary>
    Public Function GetConnectionString(ApplicationName As String) As String
        Dim ConnectString As String = "Server={0};User={1};Password={2};Database={3};Application Name={4}"
        Try
            ' Only the first call reads the registry, so later registry changes are not seen until
            ' the process restarts.
            If m_SecSet.Length = 0 Then
                m_SecSet = GetRegSetting(PublisherName, ProductName, Version, "SecSet", True)
                ' A missing SecSet is replaced by the default and read again, so this path then
                ' continues with the default credentials.
                If m_SecSet Is Nothing Then
                    SetRegSetting(PublisherName, ProductName, Version, "SecSet", m_DefSecSet, True)
                    m_SecSet = GetRegSetting(PublisherName, ProductName, Version, "SecSet", True)
                End If
            End If
            If m_CompanyCode.Length = 0 Then m_CompanyCode = GetRegSetting(PublisherName, ProductName, Version, "CompanyCode", True)
            ' The split must yield exactly three parts, so a value with a "|" inside any part is
            ' rejected.
            Dim Arr As String() = m_SecSet.Split("|")
            Dim DBServer As String = ""
            Dim Username As String = ""
            Dim Password As String = ""
            If Arr.Length = 3 Then
                DBServer = Arr(0)
                Username = Arr(1)
                Password = Arr(2)
            Else
                Throw New Exception("Invalid SecSet: " & m_SecSet)
            End If
            ConnectString = String.Format(ConnectString, DBServer, Username, Password, Database, ApplicationName & ": " & m_CompanyCode)
        Catch ex As Exception
            ' Every failure, including the three-part check above, reaches the caller as a plain
            ' Exception whose message starts with "Get Connection Error: ".
            Throw New Exception("Get Connection Error: " & ex.Message)
        End Try
        Return ConnectString
    End Function
    ''' <summary>
    ''' Reads any value from the same key. DecryptValue is passed straight through, and failures are
    ''' rewrapped with a fixed prefix.
    ''' </summary>
    Public Function GetRegistrySetting(ValueName As String, Optional DecryptValue As Boolean = False) As String
        GetRegistrySetting = ""
        Try
            GetRegistrySetting = GetRegSetting(PublisherName, ProductName, Version, ValueName, DecryptValue)
        Catch ex As Exception
            Throw New Exception("Get Registry Setting Error: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the time from the database server rather than the local clock, so expiry checks do not
    ''' depend on the client's clock. FirstOrDefault yields DateTime.MinValue if the query returns
    ''' no row.
    ''' </summary>
    Public Function GetServerDateTime(ApplicationName As String) As DateTime
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Using db As New DataClassesDataContext(conStr)
                Return db.ExecuteQuery(Of DateTime)("SELECT GETDATE()").FirstOrDefault
            End Using
        Catch ex As Exception
            Throw New Exception("Get Server DateTime Error: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one EventLog row. CreateDateTime uses local Now and ComputerName this machine, while
    ''' the company code comes from the CompanyCode property, which may read the registry.
    ''' </summary>
    Public Sub WriteLog(AppName As String, AppVersion As String, Username As String, LogDescription As String)

        Dim e As New EventLog

        Try
            Dim conStr As String = GetConnectionString(AppName)
            Dim db As New DataClassesDataContext(conStr)
            Try
                With e
                    .ApplicationName = AppName
                    .ApplicationVersion = AppVersion
                    .ComputerName = My.Computer.Name
                    .CreateDateTime = Now
                    .LogDescription = LogDescription
                    .Username = Username
                    .CompanyCode = Helper.CompanyCode
                End With
                db.EventLogs.InsertOnSubmit(e)
                db.SubmitChanges()
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("Can not write Event Log:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns whole days left before ExpiryDate, measured against server time. It returns -1 when
    ''' there is no profile, when the licence has expired or on any error, and shows a warning box
    ''' in each of those cases, so only UI callers should use it.
    ''' </summary>
    Public Function GetExpriedDay(ApplicationName As String) As Integer
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Dim db As New DataClassesDataContext(conStr)
            Try
                Dim comCode = If(Helper.CompanyCode = "", m_CompanyCode, Helper.CompanyCode)
                Dim q = (From t As tCompanyProfile In db.tCompanyProfiles
                         Where t.CompanyCode = comCode).FirstOrDefault
                If q Is Nothing Then
                    MessageBox.Show("Can't find License Key.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return -1
                Else
                    Dim ExpDate = q.ExpiryDate
                    Dim CurDate = GetServerDateTime(ApplicationName)
                    ' The test is strictly greater, so at the exact expiry moment the result is 0,
                    ' not -1.
                    If CurDate > ExpDate Then
                        MessageBox.Show("Program is Expried.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return -1
                    Else
                        ' DateDiff with DateInterval.Day counts midnight crossings: server time
                        ' 23:00 and expiry 01:00 the next day give 1, though only two hours
                        ' remain.
                        Return DateDiff(DateInterval.Day, CurDate, ExpDate)
                    End If
                End If
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            MessageBox.Show("Get Expried Date Error: " & ex.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing both when no row matches and when an error occurs, after showing the error
    ''' in a message box, so callers cannot tell the two apart.
    ''' </summary>
    Public Function GetCompanyProfile(ApplicationName As String) As tCompanyProfile
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Dim db As New DataClassesDataContext(conStr)
            Try
                Dim comCode = If(Helper.CompanyCode = "", m_CompanyCode, Helper.CompanyCode)
                Dim q = (From t As tCompanyProfile In db.tCompanyProfiles
                         Where t.CompanyCode = comCode).FirstOrDefault

                If q Is Nothing Then
                    Return Nothing
                Else
                    Return q
                End If
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            MessageBox.Show("Get Profile Error:  " & vbNewLine & ex.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the user by username and company code, then returns True only if that user's group has
    ''' an AllowUseFeatures entry named FeatureName. Any exception shows a message box and returns
    ''' False, so a failure denies the feature.
    ''' </summary>
    Public Function AllowTo(Username As String, FeatureName As String, ApplicationName As String) As Boolean
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Dim db As New DataClassesDataContext(conStr)
            Try
                Dim comCode = If(Helper.CompanyCode = "", m_CompanyCode, Helper.CompanyCode)
                Dim q = (From t As User In db.Users
                         Where t.Username = Username And t.CompanyCode = comCode).FirstOrDefault
                Dim ft = (From t As AllowUseFeature In q.UserGroup.AllowUseFeatures
                         Where t.FeatureName = FeatureName).FirstOrDefault
                If ft Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            MessageBox.Show("Get Profile Error:  " & vbNewLine & ex.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Inserts a MessageLog row to get its AutoID, sends the request over Winsock to port 1112,
    ''' then polls the same row for a reply. It returns ResMessage or "Timeout Expired"; the reply
    ''' arrives through the database, not the socket.
    ''' </summary>
    Public Function SendMessage(FromIPaddress As String, ToIPaddress As String, ReqCommand As String, ReqMessage As String,
                                ApplicationName As String, Optional ReqArgument As String = "", Optional CompanyCode As String = "") As String
        SendMessage = Nothing
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Dim db As New DataClassesDataContext(conStr)
            Try
                Dim MsgLog As New MessageLog
                With MsgLog
                    .ReqDt = Now
                    .ReqFrom = FromIPaddress
                    .ReqTo = ToIPaddress
                    ' The stored command is upper-cased, but the text sent below keeps the
                    ' caller's casing.
                    .ReqCommand = ReqCommand.ToUpper
                    .ReqMessage = ReqMessage
                    ' An empty argument falls back to the cached field directly, not the
                    ' CompanyCode property, so nothing is reread from the registry here.
                    If CompanyCode = "" Then
                        .CompanyCode = m_CompanyCode
                    Else
                        .CompanyCode = CompanyCode
                    End If
                End With
                db.MessageLogs.InsertOnSubmit(MsgLog)
                db.SubmitChanges()
                Dim WaitLoop As Short = 10
                ' AutoID is filled in from the database-generated key by SubmitChanges, so it must
                ' be read after that call.
                Dim FromAutoID As Long = MsgLog.AutoID
                ' Wire format is "AutoID|Command|Message|Argument", e.g. AutoID 42, "run", "job"
                ' and an empty argument give "42|run|job|".
                ReqMessage = FromAutoID.ToString & "|" & ReqCommand & "|" & ReqMessage & "|" & ReqArgument
                Using w As New PosUtilities.Winsock
                    w.SendData(ToIPaddress, 1112, ReqMessage)
                End Using
                ' Gives up to 10 polls about a second apart, blocking the calling thread for
                ' roughly ten seconds at most.
                SendMessage = GetMessageLog(FromAutoID, db, WaitLoop)
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("Send Message Error: " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Treats a Nothing ResMessage as no reply yet and sleeps 1000 ms before trying again. Any
    ''' non-Nothing value, even an empty string, ends the wait. A WaitLoop of zero or less returns
    ''' "Timeout Expired" without querying.
    ''' </summary>
    Private Function GetMessageLog(FromAutoID As Long, dbc As DataClassesDataContext, WaitLoop As Long) As String
        Dim ReturMsg As String = "Timeout Expired"
        Try
            For i As Long = 1 To WaitLoop
                Dim q = (From t In dbc.MessageLogs
                        Where t.AutoID = FromAutoID
                        Select t.ResMessage).FirstOrDefault
                If (q Is Nothing) Then
                    Threading.Thread.Sleep(1000)
                Else
                    ReturMsg = q
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Get message log Error: " & ex.Message)
        End Try
        Return ReturMsg
    End Function

    ''' <summary>
    ''' Responder side of the exchange. It sets ResDt and ResMessage on the row with the given
    ''' AutoID, which is what ends a pending GetMessageLog poll.
    ''' </summary>
    Public Sub ReceiveDateCompleted(FromAutoID As Long, ResponseMessage As String, ApplicationName As String)
        Try
            Dim conStr As String = GetConnectionString(ApplicationName)
            Using db As New DataClassesDataContext(conStr)
                ' The {0}..{2} placeholders are passed to ExecuteCommand as parameters, not
                ' spliced into the SQL text.
                Dim sql As String = "UPDATE MessageLogs SET ResDt={0}, ResMessage={1} WHERE AutoID={2}"
                db.ExecuteCommand(sql, Now, ResponseMessage, FromAutoID)
                db.SubmitChanges()
            End Using
        Catch ex As Exception
            Throw New Exception("Receive date completed Error: " & ex.Message)
        End Try
    End Sub


#End Region
#Region "Web Service"


    ''' <summary>
    ''' Same format as GetConnectionString, but the SecSet argument arrives encrypted and is
    ''' decrypted here, and the company code comes from the caller. No module state or registry
    ''' value is used.
    ''' </summary>
    Public Function WS_GetConnectionString(ApplicationName As String, SecSet As String, ComCode As String) As String
        Dim ConnectString As String = "Server={0};User={1};Password={2};Database={3};Application Name={4}"
        Try
            Dim Arr As String() = RmDeCrypt(SecSet).Split("|")
            Dim DBServer As String = ""
            Dim Username As String = ""
            Dim Password As String = ""
            If Arr.Length = 3 Then
                DBServer = Arr(0)
                Username = Arr(1)
                Password = Arr(2)
            Else
                Throw New Exception("Invalid SecSet: " & SecSet)
            End If
            ConnectString = String.Format(ConnectString, DBServer, Username, Password, Database, ApplicationName & ": " & ComCode)
        Catch ex As Exception
            Throw New Exception("Get Connection Error: " & ex.Message)
        End Try
        Return ConnectString
    End Function
    ''' <summary>
    ''' Unlike GetCompanyProfile, errors are rethrown with a prefix instead of being shown, so only
    ''' a missing row returns Nothing.
    ''' </summary>
    Public Function WS_GetCompanyProfile(ConnectionString As String, ApplicationName As String, CompanyCode As String) As tCompanyProfile
        Try
            Dim db As New DataClassesDataContext(ConnectionString)
            Try
                Dim q = (From t As tCompanyProfile In db.tCompanyProfiles
                         Where t.CompanyCode = CompanyCode).FirstOrDefault
                If q Is Nothing Then
                    Return Nothing
                Else
                    Return q
                End If
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("Get Profile Error: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day count and strict expiry test as GetExpriedDay but without any UI. A missing
    ''' profile, an expired licence and every exception all return -1.
    ''' </summary>
    Public Function WS_GetExpriedDay(ConnectionString As String, ApplicationName As String, CompanyCode As String) As Integer
        Try
            Dim db As New DataClassesDataContext(ConnectionString)
            Try
                Dim q = (From t As tCompanyProfile In db.tCompanyProfiles
                         Where t.CompanyCode = CompanyCode).FirstOrDefault
                If q Is Nothing Then
                    Return -1
                Else
                    Dim ExpDate = q.ExpiryDate
                    Dim CurDate = WS_GetServerDateTime(ConnectionString, ApplicationName)
                    If CurDate > ExpDate Then
                        Return -1
                    Else
                        Return DateDiff(DateInterval.Day, CurDate, ExpDate)
                    End If
                End If
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Same server-clock query as GetServerDateTime, using the connection string the caller
    ''' supplies.
    ''' </summary>
    Public Function WS_GetServerDateTime(ConnectionString As String, ApplicationName As String) As DateTime
        Try
            Using db As New DataClassesDataContext(ConnectionString)
                Return db.ExecuteQuery(Of DateTime)("SELECT GETDATE()").FirstOrDefault
            End Using

        Catch ex As Exception
            Throw New Exception("Get Server DateTime Error: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same insert, send and poll sequence as SendMessage, sharing GetMessageLog. CompanyCode is
    ''' stored exactly as given, even when empty, with no fallback to module state.
    ''' </summary>
    Public Function WS_SendMessage(ConnectionString As String, FromIPaddress As String, ToIPaddress As String, ReqCommand As String, ReqMessage As String,
                                ApplicationName As String, ReqArgument As String, CompanyCode As String) As String
        WS_SendMessage = Nothing
        Try
            Dim db As New DataClassesDataContext(ConnectionString)
            Try
                Dim MsgLog As New MessageLog
                With MsgLog
                    .ReqDt = Now
                    .ReqFrom = FromIPaddress
                    .ReqTo = ToIPaddress
                    .ReqCommand = ReqCommand.ToUpper
                    .ReqMessage = ReqMessage
                    .CompanyCode = CompanyCode
                End With
                db.MessageLogs.InsertOnSubmit(MsgLog)
                db.SubmitChanges()
                Dim WaitLoop As Short = 10
                Dim FromAutoID As Long = MsgLog.AutoID
                ReqMessage = FromAutoID.ToString & "|" & ReqCommand & "|" & ReqMessage & "|" & ReqArgument
                Using w As New PosUtilities.Winsock
                    w.SendData(ToIPaddress, 1112, ReqMessage)
                End Using
                WS_SendMessage = GetMessageLog(FromAutoID, db, WaitLoop)
            Finally
                If Not (db Is Nothing) Then
                    db.Dispose()
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("Send Message Error: " & ex.Message)
        End Try
    End Function
#End Region


End Module

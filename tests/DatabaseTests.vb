''' <summary>
''' Helper's database jobs, through the SQL Server stand-in. No test makes a company profile that
''' has not expired: the expiry check stays in force.
''' </summary>
Public Class DatabaseTests

    Private Shared Function ExpiredProfile(CompanyCode As String) As tCompanyProfile
        Using Db = Database()
            Dim Profile As New tCompanyProfile With {.CompanyCode = CompanyCode, .CompanyName = CompanyCode & " Ltd", .ExpiryDate = New Date(2020, 1, 31)}
            Db.tCompanyProfiles.InsertOnSubmit(Profile)
            Db.SubmitChanges()
            Return Profile
        End Using
    End Function

    <Fact>
    Public Sub GetServerDateTime_AndWS_GetServerDateTime_ReturnTheDatabaseServersClock()
        UseStandIn()
        ' The two-second margin on each side absorbs clock resolution and the round trips, so the
        ' database server's clock has to agree with this machine's clock to within that margin.
        Dim Before = Now.AddSeconds(-2)
        Dim ServerTime = Helper.GetServerDateTime("Tests")
        Dim ServiceTime = Helper.WS_GetServerDateTime(Helper.GetConnectionString("Tests"), "Tests")
        Dim After = Now.AddSeconds(2)
        Assert.InRange(ServerTime, Before, After)
        ' The service call runs after the first call, so its time may not be earlier than
        ' ServerTime. The upper bound is still the local clock plus the margin.
        Assert.InRange(ServiceTime, ServerTime, After)
    End Sub

    <Fact>
    Public Sub WriteLog_StoresOneEventLogRow_WithTheComputerNameAndCompanyCode()
        UseStandIn()
        ' The ticks make the description unique to this run. Single therefore finds only this
        ' call's row, even when earlier runs have left rows in EventLogs.
        Dim Description = "Tested at " & Now.Ticks
        Helper.WriteLog("Tests", "1.2", "tester", Description)
        Using Db = Database()
            Dim Row = Db.EventLogs.Where(Function(e) e.LogDescription = Description).Single()
            Assert.Equal("Tests", Row.ApplicationName)
            Assert.Equal("1.2", Row.ApplicationVersion)
            Assert.Equal("tester", Row.Username)
            Assert.Equal(Environment.MachineName, Row.ComputerName)
            ' WriteLog is not given a company code. The expected value is the CompanyCode setting
            ' that UseStandIn stored encrypted.
            Assert.Equal(Company, Row.CompanyCode)
            Assert.True(Row.CreateDateTime.HasValue)
        End Using
    End Sub

    <Fact>
    Public Sub GetCompanyProfile_AndWS_GetCompanyProfile_ReturnTheCompanysRow_AndNothingForAnother()
        UseStandIn("PROFILED")
        ExpiredProfile("PROFILED")
        ' GetCompanyProfile takes the company from the settings, which UseStandIn set to PROFILED,
        ' the code whose profile ExpiredProfile has just inserted.
        Assert.Equal("PROFILED Ltd", Helper.GetCompanyProfile("Tests").CompanyName)
        Dim ConnectionString = Helper.GetConnectionString("Tests")
        Assert.Equal(New Date(2020, 1, 31), Helper.WS_GetCompanyProfile(ConnectionString, "Tests", "PROFILED").ExpiryDate)
        ' The service variant looks up the code it is handed, so a code without a profile gives
        ' Nothing even while the setting still names one that has a profile.
        Assert.Null(Helper.WS_GetCompanyProfile(ConnectionString, "Tests", "NOPROFILE"))
        ' UseStandIn rewrites the setting and makes Helper forget its cached company code; without
        ' that, GetCompanyProfile would still read PROFILED.
        UseStandIn("NOPROFILE")
        Assert.Null(Helper.GetCompanyProfile("Tests"))
    End Sub

    <Fact>
    Public Sub GetExpriedDay_AndWS_GetExpriedDay_RefuseACompanyWithoutProfile_AndAnExpiredProfile()
        UseStandIn("NOLICENCE")
        Dim Days = 0
        ' With no profile, GetExpriedDay is expected to open exactly one form and return -1.
        ' ClosingForms closes that form so the call can return instead of waiting for a user.
        Assert.Single(ClosingForms(Sub() Days = Helper.GetExpriedDay("Tests")))
        Assert.Equal(-1, Days)
        Dim ConnectionString = Helper.GetConnectionString("Tests")
        Assert.Equal(-1, Helper.WS_GetExpriedDay(ConnectionString, "Tests", "NOLICENCE"))

        ' The same refusal, one form and -1, is expected for a profile that exists but has
        ' expired.
        UseStandIn("EXPIRED")
        ExpiredProfile("EXPIRED")
        Assert.Single(ClosingForms(Sub() Days = Helper.GetExpriedDay("Tests")))
        Assert.Equal(-1, Days)
        Assert.Equal(-1, Helper.WS_GetExpriedDay(ConnectionString, "Tests", "EXPIRED"))
    End Sub

    <Fact>
    Public Sub AllowTo_FollowsTheUsersGroupToItsFeatures()
        UseStandIn()
        Using Db = Database()
            Dim Group As New UserGroup With {.GroupName = "Clerks", .CompanyCode = Company}
            Group.Users.Add(New User With {.Username = "clerk", .Password = "pw", .FirstName = "Clara", .CompanyCode = Company})
            Group.AllowUseFeatures.Add(New AllowUseFeature With {
                .tFeature = New tFeature With {.FeatureName = "PrintReport", .tFeatureGroup = New tFeatureGroup With {.FeatureGroupCode = "REPORTS"}}})
            Db.GetTable(Of UserGroup)().InsertOnSubmit(Group)
            Db.SubmitChanges()
        End Using
        ' AllowTo goes from the user to the user's group, then to the features granted to that
        ' group. A feature the group lacks gives False without a form, while an unknown user opens
        ' one form.
        Assert.True(Helper.AllowTo("clerk", "PrintReport", "Tests"))
        Assert.False(Helper.AllowTo("clerk", "DeleteUser", "Tests"))
        Dim Allowed = True
        Assert.Single(ClosingForms(Sub() Allowed = Helper.AllowTo("nobody", "PrintReport", "Tests")))
        Assert.False(Allowed)
    End Sub

End Class

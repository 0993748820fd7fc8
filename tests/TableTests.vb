''' <summary>
''' The table classes read and write their tables through DataClassesDataContext, and their
''' associations load both ways.
''' </summary>
Public Class TableTests

    <Fact>
    Public Sub CenterPackage_WithSchedulesAndAQueueEntry_ReadsBackWithItsChildren()
        UseStandIn()
        Dim PackageAutoID As Long
        Using Db = Database()
            ' The four bytes check that a binary column comes back byte for byte. PackageSize is
            ' set to match their count.
            Dim Package As New CenterPackage With {.PackageName = "Invoices", .DeployDateTime = New Date(2026, 3, 1, 10, 15, 30),
                .PackageFile = New System.Data.Linq.Binary(New Byte() {80, 75, 3, 4}), .PackageSize = 4, .CompanyCode = Company}
            Package.ProcessDailySchedules.Add(New ProcessDailySchedule With {.ComputerName = "PC1", .DayStart = "Monday",
                .StartTime = New Date(2026, 3, 2, 8, 30, 0), .Active = True, .CompanyCode = Company})
            Package.ProcessMontlySchedules.Add(New ProcessMontlySchedule With {.ComputerName = "PC2", .DayStart = 15,
                .StartTime = New Date(2026, 3, 15, 9, 0, 0), .Parameter = "month-end", .CompanyCode = Company})
            Package.ProcessQueues.Add(New ProcessQueue With {.CreateDateTime = New Date(2026, 3, 1, 11, 0, 0), .UseMaxTime = 60, .CompanyCode = Company})
            ' Only the package is handed to InsertOnSubmit. The schedules and the queue entry in
            ' its association sets are inserted with it and receive the PackageAutoID that the
            ' insert generates.
            Db.GetTable(Of CenterPackage)().InsertOnSubmit(Package)
            Db.SubmitChanges()
            ' The key is kept past the first context. The checks below use a second context, so
            ' they see what the database stored and not objects cached in memory.
            PackageAutoID = Package.PackageAutoID
        End Using
        Using Db = Database()
            Dim Package = Db.GetTable(Of CenterPackage)().Single(Function(p) p.PackageAutoID = PackageAutoID)
            ' Binary is turned into an array so that xUnit compares the contents.
            Assert.Equal(New Byte() {80, 75, 3, 4}, Package.PackageFile.ToArray())
            Assert.Equal(New Date(2026, 3, 1, 10, 15, 30), Package.DeployDateTime)
            Dim Daily = Package.ProcessDailySchedules.Single()
            Assert.Equal("Monday", Daily.DayStart)
            Assert.True(Daily.Active)
            Dim Monthly = Package.ProcessMontlySchedules.Single()
            ' DayStart on the monthly schedule is a Byte, so the expected value has to be one too.
            Assert.Equal(CByte(15), Monthly.DayStart)
            ' Active was never set on the monthly schedule, so False is what the insert stored for
            ' it.
            Assert.False(Monthly.Active)
            Assert.Equal("month-end", Monthly.Parameter)
            Dim Queued = Db.GetTable(Of ProcessQueue)().Single(Function(q) q.PackageAutoID = PackageAutoID)
            ' ProcessStartDateTime was never given, so it reads back as Nothing.
            Assert.Null(Queued.ProcessStartDateTime)
            ' Within one context, the association returns the package object already loaded above
            ' rather than a second copy, so the two are the same instance.
            Assert.Same(Package, Queued.CenterPackage)
        End Using
    End Sub

    <Fact>
    Public Sub UserGroup_WithAUserAndAFeature_ReadsBackThroughTheAssociations()
        UseStandIn()
        Using Db = Database()
            Dim Group As New UserGroup With {.GroupName = "Operators", .CompanyCode = Company}
            Group.Users.Add(New User With {.Username = "olga", .Password = "pw", .FirstName = "Olga", .Active = True, .CompanyCode = Company})
            Dim Feature As New tFeature With {.FeatureName = "StartRobot", .Description = "Start a robot",
                .tFeatureGroup = New tFeatureGroup With {.FeatureGroupCode = "ROBOTS", .Description = "Robots"}}
            Group.AllowUseFeatures.Add(New AllowUseFeature With {.tFeature = Feature})
            Db.GetTable(Of UserGroup)().InsertOnSubmit(Group)
            Db.SubmitChanges()
        End Using
        Using Db = Database()
            Dim Olga = Db.Users.Single(Function(u) u.Username = "olga")
            ' The user's group is loaded lazily through the association when it is first touched.
            Assert.Equal("Operators", Olga.UserGroup.GroupName)
            ' Photo was never set and must come back as Nothing.
            Assert.Null(Olga.Photo)
            Dim Allowed = Olga.UserGroup.AllowUseFeatures.Single()
            Assert.Equal("StartRobot", Allowed.tFeature.FeatureName)
            Assert.Equal("ROBOTS   ", Allowed.tFeature.tFeatureGroup.FeatureGroupCode)
            ' Going from the feature back to its grants must reach the same AllowUseFeature
            ' instance, proving the link loads in both directions.
            Assert.Same(Allowed, Allowed.tFeature.AllowUseFeatures.Single())
            Assert.Same(Olga, Allowed.UserGroup.Users.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteQuery_FillsAStoredProcedureRowShape_ByColumnName()
        UseStandIn()
        Using Db = Database()
            Db.GetTable(Of ProcessLog)().InsertOnSubmit(New ProcessLog With {.ProcessName = "Payroll", .ProcessVersion = "2.0",
                .ComputerName = "PC9", .ProcessLevel = 1, .ProcessDateTime = New Date(2026, 4, 6, 7, 0, 0), .ProcessStatus = "Done", .CompanyCode = Company})
            Db.SubmitChanges()
            ' ExecuteQuery fills the result type's properties by column name, so the aliases
            ' ProcessDate and ProcessTime decide which properties receive the values. {0} is sent
            ' as a parameter.
            Dim Rows = Db.ExecuteQuery(Of Proc_Rpt_WeeklyProcessTimeResult)(
                "SELECT ComputerName, CONVERT(NVARCHAR(10), ProcessDateTime) AS ProcessDate, ProcessLevel AS ProcessTime FROM ProcessLogs WHERE ComputerName = {0}", "PC9").ToList()
            Dim Row = Rows.Single()
            Assert.Equal("PC9", Row.ComputerName)
            ' Only the date at the start is checked, so the test does not depend on anything the
            ' conversion puts after it.
            Assert.StartsWith("2026-04-06", Row.ProcessDate)
            ' ProcessTime holds ProcessLevel under the alias, which is 1 here.
            Assert.Equal(1, Row.ProcessTime)
        End Using
    End Sub

    <Fact>
    Public Sub NavigatorBarButtonPermission_ReadsBackThroughTheNestedGroups()
        UseStandIn()
        Using Db = Database()
            ' MAIN is never inserted on its own. It reaches the database as the parent of PLAN,
            ' which hangs off the button granted to the group.
            Dim Main As New tNavigatorGroup With {.NavigatorGroupCode = "MAIN"}
            Dim Button As New tNavigatorBarButton With {.ButtonName = "Schedules",
                .tNavigatorGroup = New tNavigatorGroup With {.NavigatorGroupCode = "PLAN", .tNavigatorGroup = Main}}
            Dim Group As New UserGroup With {.GroupName = "Planners", .CompanyCode = Company}
            Group.AllowUseNavigatorBarButtons.Add(New AllowUseNavigatorBarButton With {.tNavigatorBarButton = Button})
            Db.GetTable(Of UserGroup)().InsertOnSubmit(Group)
            Db.SubmitChanges()
        End Using
        Using Db = Database()
            Dim Button = Db.GetTable(Of tNavigatorBarButton)().Single(Function(b) b.ButtonName = "Schedules")
            ' Two steps up from the button lead to MAIN, padded with spaces like the other
            ' fixed-length char codes.
            Assert.Equal("MAIN     ", Button.tNavigatorGroup.tNavigatorGroup.NavigatorGroupCode)
            ' From MAIN, the reverse association must list PLAN as its only child, and as the same
            ' instance.
            Assert.Same(Button.tNavigatorGroup, Button.tNavigatorGroup.tNavigatorGroup.tNavigatorGroups.Single())
            Assert.Equal("Planners", Button.AllowUseNavigatorBarButtons.Single().UserGroup.GroupName)
        End Using
    End Sub

    <Fact>
    Public Sub ProcessSelection_UpdatedThroughTheContext_ReadsBackTheNewValues()
        UseStandIn()
        Dim AutoID As Long
        Using Db = Database()
            ' The negative C1 checks that a signed short survives the round trip. CAVG checks that
            ' the decimal's fraction survives it.
            Dim Selection As New ProcessSelection With {.ProcessCode = "A", .ProcessName = "Claims", .C1 = -2, .CAVG = 1.25D, .CompanyCode = Company}
            Db.GetTable(Of ProcessSelection)().InsertOnSubmit(Selection)
            Db.SubmitChanges()
            Selection.BAVG = 3.5D
            Selection.Result = "Chosen"
            ' The second SubmitChanges finds the changes on the entity the context is tracking and
            ' sends them as an update of the row inserted just before.
            Db.SubmitChanges()
            AutoID = Selection.AutoID
        End Using
        Using Db = Database()
            Dim Selection = Db.GetTable(Of ProcessSelection)().Single(Function(s) s.AutoID = AutoID)
            ' ProcessCode is fixed-length char, so the single letter comes back with a trailing
            ' space.
            Assert.Equal("A ", Selection.ProcessCode)
            ' CShort makes the expected value the same type as C1, so the values are compared as
            ' shorts.
            Assert.Equal(CShort(-2), Selection.C1)
            Assert.Equal(1.25D, Selection.CAVG.Value)
            Assert.Equal(3.5D, Selection.BAVG.Value)
            Assert.Equal("Chosen", Selection.Result)
        End Using
    End Sub

End Class

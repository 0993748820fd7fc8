' The tests share the current user's registry and Helper's settings, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests need around the library: the product's settings as a program start finds them,
''' the SQL Server stand-in's SecSet, and the closing of the forms that a job opens.
''' </summary>
Friend Module Support

    Public Const Company As String = "TESTCO"

    ''' <summary>
    ''' SecSet of the SQL Server stand-in that the README's test command starts.
    ''' </summary>
    Public ReadOnly Property StandInSecSet As String
        Get
            Return Environment.GetEnvironmentVariable("CONDUCTOR_SECSET")
        End Get
    End Property

    Public Sub SetSetting(ValueName As String, Value As String, Encrypt As Boolean)
        SetRegSetting(Helper.PublisherName, Helper.ProductName, Helper.Version, ValueName, Value, Encrypt)
    End Sub

    ''' <summary>
    ''' Helper keeps SecSet and CompanyCode once it has read them, for the life of the program; a
    ''' test that changes them starts the program afresh by letting Helper forget them.
    ''' </summary>
    Public Sub Restart()
        For Each Name In {"m_SecSet", "m_CompanyCode"}
            GetType(Helper).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, "")
        Next
    End Sub

    ''' <summary>
    ''' No settings of the product at all, as on a new machine.
    ''' </summary>
    Public Sub NoSettings()
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & Helper.PublisherName, False)
        Restart()
    End Sub

    ''' <summary>
    ''' The product's settings with SecSet pointing at the SQL Server stand-in, for a company.
    ''' </summary>
    Public Sub UseStandIn(Optional CompanyCode As String = Company)
        NoSettings()
        Helper.CreateSettingRegistry()
        SetSetting("SecSet", StandInSecSet, True)
        SetSetting("CompanyCode", CompanyCode, True)
        Restart()
    End Sub

    Public Function Database() As DataClassesDataContext
        Return New DataClassesDataContext(Helper.GetConnectionString("Tests"))
    End Function

    ''' <summary>
    ''' Runs Work on this thread; each form that it opens, a message box or a dialog, is handed to
    ''' Look and closed. Returns the captions of the forms, in order.
    ''' </summary>
    Public Function ClosingForms(Work As Action, Optional Look As Action(Of Form) = Nothing) As List(Of String)
        Dim Captions As New List(Of String)
        Dim Closer As EventHandler =
            Sub(sender, e)
                For Each Opened In Application.OpenForms.Cast(Of Form)().ToList()
                    Captions.Add(Opened.Text)
                    If Look IsNot Nothing Then Look(Opened)
                    Opened.Close()
                Next
            End Sub
        AddHandler Application.Idle, Closer
        Try
            Work()
        Finally
            RemoveHandler Application.Idle, Closer
        End Try
        Return Captions
    End Function

End Module

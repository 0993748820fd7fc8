''' <summary>
''' The registry settings, the settings dialog and the connection strings built from SecSet.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub CreateSettingRegistry_WritesTheDefaultsOnce_AndRefillsAnEmptySkin()
        ' With no product key in the registry, CreateSettingRegistry finds every value missing and
        ' writes all of its defaults.
        NoSettings()
        Helper.CreateSettingRegistry()
        Assert.Equal("C:\Conductor Client\Log\", Helper.GetRegistrySetting("LogPath"))
        Assert.Equal("Left", Helper.GetRegistrySetting("NavBar"))
        ' CompanyCode starts empty. Passing True decrypts it before the comparison.
        Assert.Equal("", Helper.GetRegistrySetting("CompanyCode", True))
        ' Only the presence of a default SecSet is checked here, not its content.
        Assert.NotNull(Helper.GetRegistrySetting("SecSet", True))

        ' The second call must keep a value that is already there (NavBar stays Top), yet replace
        ' a Skin that is present but empty with its default.
        SetSetting("NavBar", "Top", False)
        SetSetting("Skin", "", False)
        Helper.CreateSettingRegistry()
        Assert.Equal("Top", Helper.GetRegistrySetting("NavBar"))
        Assert.Equal("WXI", Helper.GetRegistrySetting("Skin"))
    End Sub

    <Fact>
    Public Sub GetRegistrySetting_AndCompanyCode_ReadAnEncryptedValue()
        NoSettings()
        Helper.CreateSettingRegistry()
        SetSetting("CompanyCode", "ACME", True)
        ' Read without decryption, the stored text is the ciphertext, so it differs from the plain
        ' value.
        Assert.NotEqual("ACME", Helper.GetRegistrySetting("CompanyCode"))
        Assert.Equal("ACME", Helper.GetRegistrySetting("CompanyCode", True))
        Assert.Equal("ACME", Helper.CompanyCode)
    End Sub

    <Fact>
    Public Sub GetConnectionString_BuildsTheStringFromSecSetAndCompanyCode_AndRefusesASecSetWithoutThreeParts()
        NoSettings()
        Helper.CreateSettingRegistry()
        SetSetting("SecSet", "db.example,1433|reader|secret", True)
        SetSetting("CompanyCode", "ACME", True)
        ' Helper keeps SecSet and CompanyCode once it has read them; Restart clears them so the
        ' values just written are the ones used.
        Restart()
        ' SecSet's three parts, separated by "|", become the server, the user and the password.
        ' The application name joins the caller's name and the company code.
        Assert.Equal("Server=db.example,1433;User=reader;Password=secret;Database=UiPath Conductor;Application Name=Tests: ACME",
                     Helper.GetConnectionString("Tests"))

        ' A SecSet with only two parts is refused. The message quotes the decrypted SecSet.
        SetSetting("SecSet", "db.example|reader", True)
        Restart()
        Dim Refused = Assert.Throws(Of Exception)(Function() Helper.GetConnectionString("Tests"))
        Assert.Equal("Get Connection Error: Invalid SecSet: db.example|reader", Refused.Message)
    End Sub

    <Fact>
    Public Sub WS_GetConnectionString_BuildsTheStringFromTheSecSetHandedIn_AndRefusesOneWithoutThreeParts()
        NoSettings()
        SetSetting("SecSet", "db.example,1433|reader|secret", True)
        ' The service variant is handed SecSet still encrypted, exactly as stored, together with a
        ' company code, so it does not depend on the CompanyCode setting.
        Dim Encrypted = Helper.GetRegistrySetting("SecSet")
        Assert.Equal("Server=db.example,1433;User=reader;Password=secret;Database=UiPath Conductor;Application Name=Service: ACME",
                     Helper.WS_GetConnectionString("Service", Encrypted, "ACME"))

        SetSetting("SecSet", "db.example", True)
        Encrypted = Helper.GetRegistrySetting("SecSet")
        Dim Refused = Assert.Throws(Of Exception)(Function() Helper.WS_GetConnectionString("Service", Encrypted, "ACME"))
        ' Unlike GetConnectionString, the refusal here quotes the encrypted text that was handed
        ' in.
        Assert.Equal("Get Connection Error: Invalid SecSet: " & Encrypted, Refused.Message)
    End Sub

    <Fact>
    Public Sub ShowSettingFromRegistry_ListsTheSettingsWithoutSecSet_AndCompanyCodeDecrypted()
        NoSettings()
        Helper.CreateSettingRegistry()
        SetSetting("CompanyCode", "ACME", True)
        Dim Listed As New Dictionary(Of String, String)
        ' ClosingForms passes each opened form to this lambda before closing it, so the dialog's
        ' grid can be read while the dialog is still open.
        Dim Captions = ClosingForms(AddressOf Helper.ShowSettingFromRegistry,
            Sub(Dialog)
                For Each Row As DataGridViewRow In Dialog.Controls.OfType(Of DataGridView)().Single().Rows
                    ' The first cell holds the setting's name and the second its value. A repeated
                    ' name would keep its last value.
                    Listed(CStr(Row.Cells(0).Value)) = CStr(Row.Cells(1).Value)
                Next
            End Sub)
        Assert.Single(Captions)
        Assert.Equal("ACME", Listed("CompanyCode"))
        ' Skin was never set by this test, so the listed value is the default written by
        ' CreateSettingRegistry.
        Assert.Equal("WXI", Listed("Skin"))
        ' SecSet must not be shown in the dialog at all.
        Assert.False(Listed.ContainsKey("SecSet"))
    End Sub

End Class

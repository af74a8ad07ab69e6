''' <summary>
''' Checks the licence path against the licensing component. LicenseManager.ValidateLicense must
''' refuse with the component's own message. The Enter License Key dialog must show the configured
''' key, report a refused key, and leave the config file as it was.
''' </summary>
Public Class LicenseTests

    <Fact>
    Public Sub StartRefusesAnUnlicensedCopyWithTheComponentsMessage()
        Dim component As New IsLicenseDotNet.IsLicenseMgrClass
        ' With the product named, the component builds its message text. An empty key gives the
        ' "No license key" text, which must match the refusal word for word.
        component.DefineProduct(3, "Prevent Screen Saver", 1, 0, "", "")

        Dim refusal = Assert.Throws(Of LicenseManager.LicenseException)(Function() New LicenseManager().ValidateLicense())

        Assert.Equal(component.ValidateLicenseEx("", Environment.MachineName), refusal.Message)
    End Sub

    <Fact>
    Public Sub EnterLicenseKeyShowsTheRefusalAndKeepsTheConfigKey()
        Dim configPath As String = GetType(EnterLicenseKey).Assembly.Location & ".config"
        ' The whole file is kept so the test can later show that a refused key was not written
        ' into it.
        Dim configBefore As String = IO.File.ReadAllText(configPath)
        Dim dialog As New EnterLicenseKey

        dialog.Show()
        Assert.Equal(Configuration.ConfigurationManager.AppSettings("LicenseKey"), dialog.txtLicenseKey.Text)

        dialog.txtLicenseKey.Text = "ABCD-1234"
        dialog.btnUpdateLicense.PerformClick()
        Assert.Contains("ABCD-1234", dialog.lblLicenseMsg.Text)
        Assert.Equal(configBefore, IO.File.ReadAllText(configPath))

        dialog.txtLicenseKey.Text = ""
        dialog.btnUpdateLicense.PerformClick()
        ' An empty key still gives a message, and none of the earlier key's text stays in it.
        Assert.NotEqual("", dialog.lblLicenseMsg.Text)
        Assert.DoesNotContain("ABCD-1234", dialog.lblLicenseMsg.Text)
        dialog.Dispose()
    End Sub

End Class

'The Installer run as a setup runs it, by the InstallUtil stand-in (stubs/InstallUtil) with /Name=Value parameters
Public Class InstallerTests

    ''' <summary>
    ''' Install looks for this config file in the target directory, and ShippedConfig puts a copy of
    ''' the built one there.
    ''' </summary>
    Private Const ConfigName As String = "PeltaNex.PreventScreenSaver.exe.config"
    ''' <summary>
    ''' Each test gets a new instance, so each test gets its own directory, named uniquely by a GUID
    ''' in its 32-digit "N" form.
    ''' </summary>
    Private ReadOnly _targetDir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "target" & Guid.NewGuid().ToString("N"))).FullName

    Private Function Install(ByVal licenseKey As String, ByRef errors As String) As Integer
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim arguments As String = String.Format("""{0}"" /LicenseKey={1} ""/TargetDir={2}"" ""{3}""", IO.Path.Combine(here, "InstallUtil.exe"), licenseKey, _targetDir, IO.Path.Combine(here, "PeltaNex.PreventScreenSaver.exe"))
        Dim installUtil As Process = Process.Start(New ProcessStartInfo("mono", arguments) With {.UseShellExecute = False, .RedirectStandardError = True})
        errors = installUtil.StandardError.ReadToEnd()
        installUtil.WaitForExit()
        Return installUtil.ExitCode
    End Function

    Private Function ShippedConfig() As String
        Dim config As String = IO.Path.Combine(_targetDir, ConfigName)
        ' Overwriting makes the call repeatable. It also restores the shipped file over an earlier
        ' install's changes.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigName), config, True)
        Return config
    End Function

    <Fact>
    Public Sub InstallWritesTheLicenseKeyIntoTheTargetConfig()
        Dim config As String = ShippedConfig()

        Assert.Equal(0, Install("ABCD-1234", Nothing))

        Dim installed As New Xml.XmlDocument
        installed.Load(config)
        ' The XPath takes the value attribute of the add element whose key is LicenseKey.
        Assert.Equal("ABCD-1234", installed.SelectSingleNode("//add[@key='LicenseKey']/@value").Value)
    End Sub

    <Fact>
    Public Sub AnEmptyKeyLeavesTheConfigAndAMissingConfigFailsTheInstall()
        Dim config As String = ShippedConfig()
        Dim shipped As String = IO.File.ReadAllText(config)
        Dim errors As String = Nothing

        ' An empty key must still give exit code 0 and leave the file unchanged byte for byte.
        Assert.Equal(0, Install("", errors))
        Assert.Equal(shipped, IO.File.ReadAllText(config))

        IO.File.Delete(config)
        ' The same call without the config must give a nonzero exit code, with the error text on
        ' standard error.
        Assert.NotEqual(0, Install("ABCD-1234", errors))
        Assert.Contains("File Not Found", errors)
    End Sub

End Class

Imports System.Net
Imports System.Net.Sockets

'Check for Updates and Download Update against the update service stand-in (stubs/UpdateService), reached through http_proxy
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Shown when the catalogue's version is newer than the running assembly's.
    ''' </summary>
    Private Const Newer As String = "A new version of Prevent Screen Saver is available. Click the button below to download latest version."
    Private Const Latest As String = "You are running the latest version of Prevent Screen Saver."
    ''' <summary>
    ''' The shared field is initialised once, so http_proxy is set before the first web request in
    ''' the process.
    ''' </summary>
    Private Shared ReadOnly Port As Integer = ProxyPort()
    ''' <summary>
    ''' Each test gets its own catalogue file, which the service reads again on every request.
    ''' </summary>
    Private ReadOnly _catalogue As String = IO.Path.GetTempFileName()
    Private ReadOnly _service As Process
    ''' <summary>
    ''' Each test gets its own form, and Dispose disposes it.
    ''' </summary>
    Private ReadOnly _form As frmOptions = StartPastLicenceCheck()

    'The web client reads http_proxy at its first request, so all these tests share one port
    Private Shared Function ProxyPort() As Integer
        ' Port 0 lets the system pick a free port. The probe is stopped so the service can bind
        ' that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim free As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & free)
        Return free
    End Function

    Public Sub New()
        Dim serviceExe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateService.exe")
        _service = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", serviceExe, Port, _catalogue)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Waiting for the first output line means no request is sent before the service is
        ' listening.
        _service.StandardOutput.ReadLine() 'it says when it listens
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test may already have killed the service, so Kill runs only while it is still running.
        If Not _service.HasExited Then _service.Kill()
        _service.WaitForExit()
        _form.Dispose()
    End Sub

    Private Function Check(ByVal catalogueLine As String) As String
        ' One line in the catalogue: name, version, then installer path.
        IO.File.WriteAllText(_catalogue, catalogueLine & vbLf)
        MenuItem(_form, "Check for &Updates").PerformClick()
        ' The menu item shows the Update tab, and the button asks the service. The label then
        ' holds the answer.
        _form.btnCheckForUpdates.PerformClick()
        Return _form.lblUpdateNotification.Text
    End Function

    <Fact>
    Public Sub CheckTellsWhetherTheCatalogueHasANewerVersion()
        ' 1.0.1, 1.1.0 and 2.0.0 are all above the running 1.0.0.0. Close only hides the form, and
        ' it must clear the label and restore the button text before the next round.
        For Each newerVersion As String In New String() {"1.0.1", "1.1.0", "2.0.0"}
            Assert.Equal(Newer, Check("PeltaNex.PreventScreenSaver " & newerVersion & " /tmp/setup"))
            Assert.Equal("Download Update", _form.btnCheckForUpdates.Text)
            _form.Close()
            Assert.Equal("", _form.lblUpdateNotification.Text)
            Assert.Equal("Check for Updates", _form.btnCheckForUpdates.Text)
        Next
        For Each notNewer As String In New String() {"1.0.0.0", "0.9.9"}
            Assert.Equal(Latest, Check("PeltaNex.PreventScreenSaver " & notNewer & " /tmp/setup"))
            Assert.Equal("Check for Updates", _form.btnCheckForUpdates.Text)
        Next
        _form.btnCancel.PerformClick()
        Assert.Equal("", _form.lblUpdateNotification.Text)
    End Sub

    <Fact>
    Public Sub CheckShowsAFaultOrAnUnreachableService()
        ' The service's fault string must reach the label unchanged.
        Assert.Equal("No package named PeltaNex.PreventScreenSaver is in the catalogue.", Check("Another.Program 9.0 /tmp/setup"))

        ' With the service gone, any message other than the two answers will do.
        _service.Kill()
        _service.WaitForExit()
        Dim unreachable As String = Check("PeltaNex.PreventScreenSaver 2.0 /tmp/setup")
        Assert.NotEqual("", unreachable)
        Assert.NotEqual(Newer, unreachable)
        Assert.NotEqual(Latest, unreachable)
    End Sub

    <Fact>
    Public Sub DownloadUpdateStartsTheInstallerOrSaysItCouldNot()
        Dim installer As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(installer, "#!/bin/sh" & vbLf & "touch """ & installer & ".ran""" & vbLf)
        Process.Start("chmod", "+x " & installer).WaitForExit()

        Check("PeltaNex.PreventScreenSaver 2.0 " & installer)
        ' After a newer version is found, the same button is Download Update. It starts the
        ' installer at the catalogue's path, and the test waits up to 5 s for the ".ran" file.
        _form.btnCheckForUpdates.PerformClick()
        For wait As Integer = 1 To 50
            If IO.File.Exists(installer & ".ran") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(IO.File.Exists(installer & ".ran"))

        _form.Close()
        ' An installer path that doesn't exist must produce the download error text in the label.
        Check("PeltaNex.PreventScreenSaver 2.0 /nonexistent/setup")
        _form.btnCheckForUpdates.PerformClick()
        Assert.Equal("An error occurred downloading and saving the new version." & vbCrLf & vbCrLf & "Please try again later!", _form.lblUpdateNotification.Text)
    End Sub

End Class

Public Class TrayTests

    Private Shared Function IconColour(ByVal form As frmOptions) As Drawing.Color
        ' Only one pixel is sampled, and the tests compare its red and green channels rather than
        ' exact colours: green above red means running, red above green means stopped.
        Return form.NotifyIcon1.Icon.ToBitmap().GetPixel(8, 8)
    End Function

    <Fact>
    Public Sub PreventScreenSaverStartsTheTimersAndMovesThePointer()
        Dim form As frmOptions = StartPastLicenceCheck()

        MenuItem(form, "&Prevent screen saver").PerformClick()

        ' PerformClick runs the ShowMenu handler synchronously, so the new state can be checked
        ' straight away.
        Assert.True(IconColour(form).G > IconColour(form).R)
        Assert.True(MenuItem(form, "&Prevent screen saver").Checked)
        Assert.False(MenuItem(form, "&Prevent screen saver").Enabled)
        Assert.True(MenuItem(form, "&Allow screen saver").Enabled)
        Assert.Equal("Running (screen saver will not activate)", form.NotifyIcon1.Text)
        Assert.True(form.tmrMouseSim.Enabled)
        Assert.True(form.tmrStop.Enabled)
        Assert.Equal("Preventing screen saver activation", LogEntries().Last())

        Dim before As Drawing.Point = Cursor.Position
        ' Calling the tick handler directly avoids waiting for the interval. The pointer must end
        ' somewhere other than where it started.
        CallPrivate(form, "tmrMouseSim_Tick", form.tmrMouseSim, EventArgs.Empty)
        Assert.NotEqual(before, Cursor.Position)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub AllowScreenSaverStopsTheTimersAndAnimatesTheOffIcons()
        Dim form As frmOptions = StartPastLicenceCheck()
        MenuItem(form, "&Prevent screen saver").PerformClick()

        MenuItem(form, "&Allow screen saver").PerformClick()

        Assert.False(form.tmrMouseSim.Enabled)
        Assert.False(form.tmrStop.Enabled)
        Assert.True(form.tmrIconAnim.Enabled)
        Assert.Equal("Stopped (screen saver will activate)", form.NotifyIcon1.Text)
        Assert.StartsWith("Stopped preventing screen saver activation", LogEntries().Last())
        ' A single animation tick must set the tray icon to one of the five off icons that
        ' StartPastLicenceCheck loaded.
        CallPrivate(form, "tmrIconAnim_Tick", form.tmrIconAnim, EventArgs.Empty)
        Assert.Contains(form.NotifyIcon1.Icon, CType(PrivateField(form, "_trayIcons").GetValue(form), Drawing.Icon()))
        Assert.True(IconColour(form).R > IconColour(form).G)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub MaxRunTimeExpiryStopsAndQuitsWhenAsked()
        Dim form As frmOptions = StartPastLicenceCheck()
        ' The field takes the text "False", not a Boolean.
        PrivateField(form, "_quitOnStop").SetValue(form, "False")
        MenuItem(form, "&Prevent screen saver").PerformClick()

        ' Calling the handler directly simulates expiry. With quit off, the form must stop the
        ' mouse timer, check Allow and stay alive.
        CallPrivate(form, "tmrStop_Tick", form.tmrStop, EventArgs.Empty)

        Assert.False(form.tmrMouseSim.Enabled)
        Assert.True(MenuItem(form, "&Allow screen saver").Checked)
        Assert.False(form.IsDisposed)
        form.Dispose()

        Assert.True(RunEnds(Function()
                                Dim quitting As frmOptions = StartPastLicenceCheck()
                                PrivateField(quitting, "_quitOnStop").SetValue(quitting, "True")
                                ' The click runs inside the loop, and the 300 ms interval makes
                                ' expiry happen well inside RunEnds' 5 s. The loop then ends only
                                ' if quit on stop works.
                                Later(Sub()
                                          MenuItem(quitting, "&Prevent screen saver").PerformClick()
                                          quitting.tmrStop.Interval = 300
                                      End Sub)
                                Return quitting
                            End Function))
    End Sub

    <Fact>
    Public Sub AboutViewOptionsAndCheckForUpdatesShowTheirTab()
        Dim form As frmOptions = StartPastLicenceCheck()

        For Each tab As KeyValuePair(Of String, TabPage) In New Dictionary(Of String, TabPage) From {{"A&bout", form.tabpgAbout}, {"View &Options", form.tabpgOptions}, {"Check for &Updates", form.tabpgUpdate}}
            ' The form is hidden before each click, so each item must both show the form and
            ' select its own tab.
            form.Visible = False
            MenuItem(form, tab.Key).PerformClick()
            Assert.True(form.Visible)
            Assert.Same(tab.Value, form.tabMain.SelectedTab)
        Next
        Assert.Equal(GetType(frmOptions).Assembly.GetName().Version.ToString(), form.lblVersion.Text)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpPageInTheBrowser()
        Dim browser As String = IO.Path.Combine(IO.Path.GetTempPath(), "browser" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(browser)
        ' The script appends each argument it gets to the "opened" file, so every page the program
        ' opens leaves one line.
        IO.File.WriteAllText(IO.Path.Combine(browser, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & browser & "/opened""" & vbLf)
        Process.Start("chmod", "+x " & browser & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", browser & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim form As frmOptions = StartPastLicenceCheck()

        MenuItem(form, "&Help").PerformClick()
        ' The menu item and the link each open the page once, so two identical lines are expected.
        CallPrivate(form, "lnkHelp_LinkClicked", form.lnkHelp, New LinkLabelLinkClickedEventArgs(form.lnkHelp.Links(0)))

        Dim opened As String = IO.Path.Combine(browser, "opened")
        ' The opening is asynchronous, so the test waits up to 50 × 100 ms = 5 s for both lines.
        For wait As Integer = 1 To 50
            If IO.File.Exists(opened) AndAlso IO.File.ReadAllLines(opened).Length = 2 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim helpUrl As String = "http://help.vendor.example/AppHelp/showHelp.aspx?PreventScreenSaver"
        Assert.Equal(New String() {helpUrl, helpUrl}, IO.File.ReadAllLines(opened))
        form.Dispose()
    End Sub

    <Fact>
    Public Sub SplashScreenShowsTheLicenceMessageForNineSeconds()
        Dim form As frmOptions = StartPastLicenceCheck()
        Dim shown As String = Nothing
        ' This Forms Timer belongs to the test thread. It ticks only if ShowSplashScreen pumps
        ' messages while it waits; otherwise shown stays Nothing.
        Later(Sub()
                  For Each open As Form In Application.OpenForms
                      If TypeOf open Is SplashScreen AndAlso open.Visible Then shown = CType(open, SplashScreen).CustomMessage
                  Next
              End Sub)
        Dim clock As Stopwatch = Stopwatch.StartNew()

        CallPrivate(form, "ShowSplashScreen", "Licensed for this computer")

        ' The call must block for at least the 9 s display time.
        Assert.True(clock.ElapsedMilliseconds >= 9000)
        Assert.Equal("Licensed for this computer", shown)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(open) TypeOf open Is SplashScreen)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub SplashClosedBeforeItsTimeLetsTheStartGoOn()
        ' A bare form is never shown, so Load never runs. The display time is cut to 1000 ms, and
        ' Later closes the splash at about 300 ms, so the call must return with no splash left
        ' open.
        Dim form As New frmOptions
        PrivateField(form, "_splashDisplayTime").SetValue(form, 1000)
        Later(Sub() Application.OpenForms.OfType(Of SplashScreen)().Single().Close())

        CallPrivate(form, "ShowSplashScreen", "Licensed")

        Assert.Empty(Application.OpenForms.OfType(Of SplashScreen)())
        form.Dispose()
    End Sub

    <Fact>
    Public Sub EnterLicenseKeyOpensFromTheAboutTab()
        Dim form As frmOptions = StartPastLicenceCheck()
        Dim opened As String = Nothing
        MenuItem(form, "A&bout").PerformClick()
        ' The button opens the dialog modally and blocks, so the answer has to be set up before
        ' the click.
        AnswerDialog(DialogResult.Cancel, Sub(dialog) opened = dialog.Text)

        form.btnUpdateLicense.PerformClick()

        Assert.Equal("Enter License Key", opened)
        form.Dispose()
    End Sub

End Class

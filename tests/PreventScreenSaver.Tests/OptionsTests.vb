Imports Microsoft.Win32

Public Class OptionsTests

    ''' <summary>
    ''' The key is created under HKCU by the policy test, and the parent tree is deleted in its
    ''' Finally.
    ''' </summary>
    Private Const PolicyKey As String = "Software\Policies\ZALMELIAApplications\PreventScreenSaver"

    ''' <summary>
    ''' The run time is text in hours. Clicking OK is the path that validates and saves.
    ''' </summary>
    Private Shared Sub SaveOptions(ByVal form As frmOptions, ByVal maxRunTime As String, ByVal preventAtStart As Boolean, ByVal quitOnStop As Boolean)
        form.txtMaxRunTime.Text = maxRunTime
        form.chkLoadAtStart.Checked = preventAtStart
        form.chkQuitOnStop.Checked = quitOnStop
        form.btnOk.PerformClick()
    End Sub

    <Fact>
    Public Sub OkSavesTheOptionsAndANewStartReadsThem()
        Dim form As frmOptions = StartPastLicenceCheck()
        form.Show()

        SaveOptions(form, "3", False, True)

        ' The saved file holds every value as text, so the Booleans compare as "False" and "True".
        Dim saved As New FileAccess("PreventScreenSaver.xml")
        Assert.Equal("3", saved.ReadFromFile("MaxRunTime"))
        Assert.Equal("False", saved.ReadFromFile("StartAtLoad"))
        Assert.Equal("True", saved.ReadFromFile("QuitOnStop"))
        ' 3 hours gives 3 × 3,600,000 = 10,800,000 ms.
        Assert.Equal(3 * 60 * 60 * 1000, form.tmrStop.Interval)
        Assert.False(form.Visible)
        form.Dispose()

        ' This second form reads the settings back through GetSettings, so the checks show what a
        ' new start sees.
        Dim again As frmOptions = StartPastLicenceCheck()
        Assert.Equal("3", again.txtMaxRunTime.Text)
        Assert.False(again.chkLoadAtStart.Checked)
        Assert.True(again.chkQuitOnStop.Checked)
        again.Dispose()
    End Sub

    <Fact>
    Public Sub OkRefusesMaxRunTimesOutsideOneToEightHoursAndCancelRestores()
        Dim form As frmOptions = StartPastLicenceCheck()
        form.Show()
        ' Saving 2 hours, prevent at start and no quit first gives the refusals and Cancel a known
        ' baseline. OK hides the form, so it is shown again.
        SaveOptions(form, "2", True, False)
        form.Show()

        ' "0" is too small, "9" too large and "two" is not a number. Each must give the same
        ' message and put the text box back to the saved "2". AnswerDialog starts before the click
        ' because the click blocks in the modal box.
        For Each refused As String In New String() {"0", "9", "two"}
            Dim message As String = Nothing
            AnswerDialog(DialogResult.OK, Sub(box) message = PrivateField(box, "msgbox_text").GetValue(box))
            form.txtMaxRunTime.Text = refused
            form.btnOk.PerformClick()
            Assert.Equal("Please specify value greater than 0 and less than 8 hours", message)
            Assert.Equal("2", form.txtMaxRunTime.Text)
        Next
        ' After all three refusals the interval is still 2 × 3,600,000 = 7,200,000 ms.
        Assert.Equal(2 * 60 * 60 * 1000, form.tmrStop.Interval)

        form.txtMaxRunTime.Text = "5"
        form.chkLoadAtStart.Checked = False
        form.chkQuitOnStop.Checked = True
        ' Cancel must put all three controls back to the last saved values.
        form.btnCancel.PerformClick()
        Assert.Equal("2", form.txtMaxRunTime.Text)
        Assert.True(form.chkLoadAtStart.Checked)
        Assert.False(form.chkQuitOnStop.Checked)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub PolicyValuesOverrideTheSettingsAndDisableWhatTheyName()
        Dim policy As RegistryKey = Registry.CurrentUser.CreateSubKey(PolicyKey)
        Try
            ' Each flag is set to 1. MaxRunTimeDuration 5 must become 5 × 3,600,000 = 18,000,000
            ' ms, and PreventAtLaunch 0 must clear prevent at start.
            For Each name As String In New String() {"DisableUpdateTab", "DisableOptionsTab", "DisableLicenseEntry", "GatherUserSignature", "DisableSplashScreen", "QuitOnStop"}
                policy.SetValue(name, 1)
            Next
            policy.SetValue("GatherUserSignatureText", "I agree")
            policy.SetValue("MaxRunTimeDuration", 5)
            policy.SetValue("PreventAtLaunch", 0)

            Dim form As frmOptions = StartPastLicenceCheck()

            Assert.False(form.tabpgUpdate.Enabled)
            Assert.False(form.tabpgOptions.Enabled)
            Assert.False(form.btnUpdateLicense.Enabled)
            Assert.Equal("5", form.txtMaxRunTime.Text)
            Assert.Equal(5 * 60 * 60 * 1000, form.tmrStop.Interval)
            Assert.False(form.chkLoadAtStart.Checked)
            Assert.True(form.chkQuitOnStop.Checked)
            Assert.True(PrivateField(form, "_splashScreenDisabled").GetValue(form))
            form.Dispose()

            Dim agreement As String = Nothing
            ' The log is counted before, so the test can show that declining the agreement adds no
            ' entry.
            Dim entries As Integer = LogEntries().Length
            ' Clicking Prevent brings up the GatherUserSignatureText prompt. Answering No must end
            ' the loop within RunEnds' 5 s.
            Assert.True(RunEnds(Function()
                                    Dim asking As frmOptions = StartPastLicenceCheck()
                                    Later(Sub()
                                              AnswerDialog(DialogResult.No, Sub(box) agreement = PrivateField(box, "msgbox_text").GetValue(box))
                                              MenuItem(asking, "&Prevent screen saver").PerformClick()
                                          End Sub)
                                    Return asking
                                End Function))
            Assert.Equal("I agree", agreement)
            Assert.Equal(entries, LogEntries().Length)
        Finally
            ' Deleting the parent tree removes the policy values, so they don't affect other tests
            ' or later runs.
            Registry.CurrentUser.DeleteSubKeyTree("Software\Policies\ZALMELIAApplications")
        End Try
    End Sub

End Class

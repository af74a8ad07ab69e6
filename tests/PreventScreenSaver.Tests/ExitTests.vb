''' <summary>
''' Checks how the program ends or stays alive. The Exit tray item must end the message loop.
''' Closing the window by hand must only hide the form. An unlicensed start must show the refusal
''' and offer the Enter License Key dialog before the loop ends. The tests that need a running loop
''' go through RunEnds, which is false when the loop is still running after 5 s, and they act on the
''' loop through Later and AnswerDialog.
''' </summary>
Public Class ExitTests

    <Fact>
    Public Sub ExitMenuItemEndsTheProgram()
        ' Later delays the click by 300 ms, so it happens inside the running loop on the loop's
        ' own thread rather than before Application.Run starts.
        Assert.True(RunEnds(Function()
                                Dim form As frmOptions = StartPastLicenceCheck()
                                Later(Sub() MenuItem(form, "&Exit").PerformClick())
                                Return form
                            End Function))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowByHandOnlyHidesIt()
        Dim form As frmOptions = StartPastLicenceCheck()

        form.Show()
        ' Close on a shown form is expected to hide it without disposing it, so the test disposes
        ' the form itself.
        form.Close()

        Assert.False(form.Visible)
        Assert.False(form.IsDisposed)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub RefusedStartOffersEnterLicenseKeyThenEnds()
        Dim message As String = Nothing
        Dim offered As String = Nothing

        ' A plain New frmOptions keeps its Form1_Load handler, so the licence check runs at Load.
        ' The first modal box is answered OK, and inside that callback a second AnswerDialog
        ' starts waiting for the next modal dialog and cancels it.
        Assert.True(RunEnds(Function()
                                AnswerDialog(DialogResult.OK, Sub(box)
                                                                  message = PrivateField(box, "msgbox_text").GetValue(box)
                                                                  ' The callback records the title of the dialog
                                                                  ' offered after the refusal, which must be Enter
                                                                  ' License Key.
                                                                  AnswerDialog(DialogResult.Cancel, Sub(dialog) offered = dialog.Text)
                                                              End Sub)
                                Return New frmOptions
                            End Function))
        Assert.EndsWith("- Click OK to enter new license key, then restart Prevent Screen Saver", message)
        Assert.Equal("Enter License Key", offered)
    End Sub

End Class

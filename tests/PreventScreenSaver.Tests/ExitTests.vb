Public Class ExitTests

    <Fact>
    Public Sub ExitMenuItemEndsTheProgram()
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
        form.Close()

        Assert.False(form.Visible)
        Assert.False(form.IsDisposed)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub RefusedStartOffersEnterLicenseKeyThenEnds()
        Dim offered As String = Nothing

        Assert.True(RunEnds(Function()
                                AnswerDialog(DialogResult.OK, Sub(box) AnswerDialog(DialogResult.Cancel, Sub(dialog) offered = dialog.Text))
                                Return New frmOptions
                            End Function))
        Assert.Equal("Enter License Key", offered)
    End Sub

End Class

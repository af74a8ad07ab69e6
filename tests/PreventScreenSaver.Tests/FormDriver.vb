Imports System.Reflection

'Begins the program's jobs behind the licence check: what Form1_Load does after the check, without the check
Friend Module FormDriver
    ''' <summary>
    ''' These are the flags every reflection helper here uses. A public or shared member is not
    ''' found with them: GetMethod or GetField then gives Nothing, and the following Invoke or
    ''' GetValue throws NullReferenceException.
    ''' </summary>
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>
    ''' The args go straight to Invoke, so their count and types must match the private method's
    ''' parameters. An exception thrown inside that method arrives wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Friend Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Members).Invoke(target, args)
    End Function

    Friend Function PrivateField(ByVal target As Object, ByVal name As String) As FieldInfo
        Return target.GetType().GetField(name, Members)
    End Function

    ''' <summary>
    ''' Binds the private method to this form instance. RemoveHandler can take a second, newly made
    ''' delegate because delegates with the same target and method compare equal.
    ''' </summary>
    Private Function Handler(ByVal form As frmOptions, ByVal name As String) As EventHandler
        Return [Delegate].CreateDelegate(GetType(EventHandler), form, GetType(frmOptions).GetMethod(name, Members))
    End Function

    ''' <summary>
    ''' Removing the Load handler means a later Show runs no licence check. The remaining steps
    ''' build the state that the tests read: the settings, the resource manager, the tray menu, the
    ''' stopped icon and tooltip, the exit timer, and the five off icons.
    ''' </summary>
    Friend Function StartPastLicenceCheck() As frmOptions
        Dim form As New frmOptions

        RemoveHandler form.Load, Handler(form, "Form1_Load")
        CallPrivate(form, "GetSettings")
        PrivateField(form, "_resMgr").SetValue(form, New Resources.ResourceManager("PeltaNex.PreventScreenSaver.Graphics", GetType(frmOptions).Assembly))
        ' These texts, ampersands included, are the ones the tests look up with MenuItem. A "-"
        ' item gets no handler, and every other item is routed to ShowMenu.
        For Each text As String In New String() {"A&bout", "-", "&Prevent screen saver", "&Allow screen saver", "-", "View &Options", "Check for &Updates", "&Help", "-", "&Exit"}
            form.ContextMenu1.MenuItems.Add(If(text = "-", New MenuItem(text), New MenuItem(text, Handler(form, "ShowMenu"))))
        Next
        CallPrivate(form, "ChangeIcon", "stop")
        form.NotifyIcon1.Text = "Stopped (screen saver will activate)"
        form.NotifyIcon1.ContextMenu = form.ContextMenu1
        CallPrivate(form, "SetExitTimer")
        ' The array is filled in place, so _trayIcons must already have at least five slots. Slots
        ' 0 to 4 receive bmpOff1 to bmpOff5.
        Dim trayIcons() As Drawing.Icon = PrivateField(form, "_trayIcons").GetValue(form)
        For i As Integer = 0 To 4
            trayIcons(i) = CallPrivate(form, "GetIcon", "bmpOff" & (i + 1))
        Next
        ' Version.ToString gives all four parts, for example 1.0.0.0.
        form.lblVersion.Text = GetType(frmOptions).Assembly.GetName().Version.ToString()
        Return form
    End Function

    Friend Function LogEntries() As String()
        ' With no Application log the result is an empty array, so a count taken before and after
        ' compares as zero.
        If Not EventLog.Exists("Application") Then Return New String() {}
        ' Entries come oldest first, so Last() is the newest message.
        Return New EventLog("Application").Entries.Cast(Of EventLogEntry)().Select(Function(entry) entry.Message).ToArray()
    End Function

    Friend Function MenuItem(ByVal form As frmOptions, ByVal text As String) As MenuItem
        For Each item As MenuItem In form.ContextMenu1.MenuItems
            ' The match is exact, ampersand included, and the first match wins; when no item
            ' matches the result is Nothing, so a later PerformClick throws.
            If item.Text = text Then Return item
        Next
        Return Nothing
    End Function

    'Runs the program's message loop on a thread of its own, as Main does; False when it has not ended within 5 s
    Friend Function RunEnds(ByVal setUp As Func(Of Form)) As Boolean
        ' setUp runs on the new thread. The form, and any Timer that Later or AnswerDialog creates
        ' inside setUp, therefore belong to the thread that runs the loop.
        Dim loopThread As New Threading.Thread(Sub() Application.Run(setUp()))
        ' Because the thread is a background thread, a loop that never ends does not keep the test
        ' process alive after Join gives up.
        loopThread.IsBackground = True
        loopThread.SetApartmentState(Threading.ApartmentState.STA)
        loopThread.Start()
        Return loopThread.Join(5000)
    End Function

    'Does the action once the message loop has run a moment
    Friend Sub Later(ByVal action As Action)
        ' A Forms Timer ticks only through a message loop on the thread that created it. Later
        ' must therefore be called on a thread that is running, or is about to run, a loop or a
        ' modal dialog.
        Dim once As New Timer With {.Interval = 300}
        AddHandler once.Tick, Sub()
                                  ' The timer is stopped before the action runs, because the
                                  ' action may itself block in a modal loop; the timer would tick
                                  ' again there.
                                  once.Stop()
                                  action()
                              End Sub
        once.Start()
    End Sub

    'Answers the next modal dialog (a message box or the program's own) with the result given, once it shows
    Friend Sub AnswerDialog(ByVal result As DialogResult, Optional ByVal seen As Action(Of Form) = Nothing)
        ' Polls every 200 ms and takes the first modal form in OpenForms. seen runs before the
        ' result is set, so a nested AnswerDialog started in seen is already polling when the next
        ' dialog opens. Setting DialogResult closes the modal form.
        Dim poll As New Timer With {.Interval = 200}
        AddHandler poll.Tick, Sub()
                                  For Each open As Form In Application.OpenForms
                                      If open.Modal Then
                                          poll.Stop()
                                          If seen IsNot Nothing Then seen(open)
                                          open.DialogResult = result
                                          Return
                                      End If
                                  Next
                              End Sub
        poll.Start()
    End Sub
End Module

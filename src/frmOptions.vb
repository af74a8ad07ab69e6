Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.IO
Imports System.Security
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports System.Web.Services.Protocols

''' <summary>
''' Runs a tray-only app that keeps the screen saver from starting by simulating mouse moves on a
''' timer, and uses this form as its hidden options, update and about window. Load checks for a
''' second instance and reads settings: registry policy values come first, and an XML settings file
''' fills anything still unset. Load then validates the license, builds the tray menu and hides the
''' form. StopStart is the single switch between running and stopped; it flips the menu checks, the
''' mouse-move and stop timers, the idle icon animation and the tray text. tmrStop ends a run after
''' the configured hours and may quit the app, and closing the form only hides it unless the app is
''' exiting or Windows is ending the session.
''' </summary>
Public Class frmOptions

#Region " Class Constants "
    'Settings filename for user settings xml file
    Private Const SETTINGS_FILENAME As String = "PreventScreenSaver.xml"

    'Menu and tab page constants
    Private Const TABPAGE_OPTIONS As Int16 = 0
    Private Const TABPAGE_UPDATE As Int16 = 1
    Private Const TABPAGE_ABOUT As Int16 = 2
    Private Const MESSAGE_STARTED As String = "Running (screen saver will not activate)"
    Private Const MESSAGE_STOPPED As String = "Stopped (screen saver will activate)"
    ''' <summary>
    ''' Its range matches the check in btnOk_Click, where whole hours from 1 to 8 are accepted, and
    ''' it also serves as the tooltip on txtMaxRunTime.
    ''' </summary>
    Private Const MESSAGE_MAXTIME_ERR As String = "Please specify value greater than 0 and less than 8 hours"

    'Application-specific license message
    Private Const MESSAGE_TRIALEXPIRED As String = "Thank you for evaluating Prevent Screen Saver!" & vbCrLf & vbCrLf & _
                        "Your evaluation version has expired. Please contact " & vbCrLf & _
                        "sales@vendor.example to acquire a full version " & vbCrLf & _
                        "or renew your evaluation."

    'Default values
    Private Const DEFAULT_STARTATLOAD As String = "True"
    Private Const DEFAULT_QUITONSTOP As String = "True"
    Private Const DEFAULT_MAXTIME As String = "2"
    ''' <summary>
    ''' btnOk_Click accepts a value only when LOWERLIMIT_MAXTIME &lt; hours &lt;=
    ''' UPPERLIMIT_MAXTIME, so 0 and 9 are rejected while 1 and 8 pass.
    ''' </summary>
    Private Const UPPERLIMIT_MAXTIME As Int16 = 8
    Private Const LOWERLIMIT_MAXTIME As Int16 = 0
    ''' <summary>
    ''' There are 3,600,000 ms per hour, and SetExitTimer multiplies the entered hours by this. For
    ''' example, 2 hours gives a tmrStop interval of 7,200,000 ms, and the 8-hour limit gives
    ''' 28,800,000.
    ''' </summary>
    Private Const CONVERT_HOURSTOMILLISEC As Integer = 1000 * 60 * 60

    'Support URLs
    Private Const HELP_URL As String = "http://help.vendor.example/AppHelp/showHelp.aspx?PreventScreenSaver"

    'Context menu item indexes
    Private Const MENUITEM_ABOUT As Int16 = 0
    Private Const MENUITEM_OPTIONS As Int16 = 1
    ''' <summary>
    ''' StopStart looks up the start and stop items by these two indexes. They must match the order
    ''' Load adds items: About 0, separator 1, start 2, stop 3.
    ''' </summary>
    Private Const MENUITEM_START As Int16 = 2
    Private Const MENUITEM_STOP As Int16 = 3
    Private Const MENUITEM_UPDATE As Int16 = 4
    Private Const MENUITEM_HELP As Int16 = 5

    'Context menu item texts
    Private Const MENUITEM_START_TEXT As String = "&Prevent screen saver"
    ''' <summary>
    ''' ShowMenu compares the clicked item's Text against these constants, so each text must stay
    ''' unique and the menu items must be built from these same constants.
    ''' </summary>
    Private Const MENUITEM_STOP_TEXT As String = "&Allow screen saver"
    Private Const MENUITEM_EXIT_TEXT As String = "&Exit"
    Private Const MENUITEM_ABOUT_TEXT As String = "A&bout"
    Private Const MENUITEM_OPTIONS_TEXT As String = "View &Options"
    Private Const MENUITEM_UPDATE_TEXT As String = "Check for &Updates"
    Private Const MENUITEM_HELP_TEXT As String = "&Help"

#End Region

#Region " Class Members "
    'Icon resources
    Private _trayIcons(4) As Icon
    Private _resMgr As ResourceManager

    'User settings
    Private _maxRunTime As String
    Private _runAtStartup As String
    Private _random As New Random
    Private _licenseKey As Object
    ''' <summary>
    ''' Set only by the GatherUserSignature policy value; when True, every start first asks the user
    ''' to accept _showUserAgreementText.
    ''' </summary>
    Private _showUserAgreement As Boolean
    Private _showUserAgreementText As String
    Private _quitOnStop As String 'True | False; default = True

    'Mouse move simulator
    Private _mouseMoveSim As MouseMoveSimulator

    'Splash screen properties
    Private WithEvents _splashTimer As System.Windows.Forms.Timer
    Private WithEvents _splashScreen As SplashScreen
    Private _splashScreenDisabled As Boolean
    ''' <summary>
    ''' ShowSplashScreen waits until _splashDisplayElapsed, advanced by 100 per splash timer tick,
    ''' reaches this value, so the splash stays about 9 seconds (90 ticks).
    ''' </summary>
    Private _splashDisplayTime As Integer = 9000
    Private _splashDisplayElapsed As Integer = 0

    'Web update service properties
    Private _package As com.talnovan.AppUpdate.SoftwarePackage

#End Region

#Region " Form Startup "

<STAThread()> Public Shared Sub Main()
        ' This form is the application's main form. Load hides it so the app lives in the tray,
        ' and Application.Exit ends the message loop.
        Application.Run(New frmOptions)
    End Sub

    ''' <summary>
    ''' Windows sends WM_QUERYENDSESSION (&amp;H11) at logoff or shutdown. The flag lets
    ''' frmOptions_Closing allow the close instead of cancelling it and hiding the form.
    ''' </summary>
    Private Shared WM_QUERYENDSESSION As Integer = &H11
    Private Shared systemShutdown As Boolean = False

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_QUERYENDSESSION Then
            systemShutdown = True
        End If

        ' The message is always passed on to the base form's default handling.
        MyBase.WndProc(m)
    End Sub
  
    ''' <summary>
    ''' The order of steps matters. Settings load before the license check so DisableSplashScreen is
    ''' known, the menu must exist before StopStart indexes into it, and the exit timer is set
    ''' before an automatic start begins tmrStop.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim contextMenuItem As MenuItem
        Dim license As String
        Dim licMgr As LicenseManager


        'check for running instance of PSS
        Try
            ' The returned list includes this process, so a count above one means another copy is
            ' already running. For example, a second launch finds 2 and exits before its tray icon
            ' is made visible.
            Dim runningProcess() As Process = Process.GetProcessesByName("PeltaNex.PreventScreenSaver")
            If runningProcess.Length() > 1 Then
                Me.Close()
                Application.Exit()
                Exit Sub
            End If
        Catch ex As Win32Exception
            ' Any Win32Exception here is swallowed and the instance check is skipped; the cases
            ' only label two known codes.
            Select Case ex.NativeErrorCode
                Case 1314 ' Insufficient permissions
                Case 5 ' user does not have "debug programs" permission
            End Select
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        'Get user settings
        Try
            ' Fills the text box and check boxes that the rest of Load reads, notably
            ' chkLoadAtStart and txtMaxRunTime.
            GetSettings()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        'Check license
        Try
            licMgr = New LicenseManager()
            ' The returned string becomes the splash screen message. A failed validation raises
            ' LicenseException instead and skips everything below.
            license = licMgr.ValidateLicense()
            If Me._splashScreenDisabled = False Then
                ShowSplashScreen(license)
            End If

        Catch lex As LicenseManager.LicenseException
            ' The app exits whether or not a new key is entered, so a new key takes effect only
            ' after a restart.
            If MessageBox.Show(lex.Message & Chr(10) & Chr(10) & _
                " - Click OK to enter new license key, then restart Prevent Screen Saver", _
                "Prevent Screen Saver", MessageBoxButtons.OKCancel) = DialogResult.OK Then
                'show license form
                ShowLicenseForm()
            End If

            'close form and exit
            Me.Close()
            Application.Exit()

            Exit Sub
        End Try

        'Load resource manager
        _resMgr = New System.Resources.ResourceManager( _
                        "PeltaNex.PreventScreenSaver.Graphics", _
                        Me.GetType().Assembly)

        'Build context menu
        'About
        contextMenuItem = New MenuItem(MENUITEM_ABOUT_TEXT, AddressOf ShowMenu)
        ' Items are added in the order that the MENUITEM_START and MENUITEM_STOP indexes assume.
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Separator
        contextMenuItem = New MenuItem("-")
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Start
        contextMenuItem = New MenuItem(MENUITEM_START_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Stop
        contextMenuItem = New MenuItem(MENUITEM_STOP_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Separator
        contextMenuItem = New MenuItem("-")
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Options
        contextMenuItem = New MenuItem(MENUITEM_OPTIONS_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Updates
        contextMenuItem = New MenuItem(MENUITEM_UPDATE_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Help
        contextMenuItem = New MenuItem(MENUITEM_HELP_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Separator
        contextMenuItem = New MenuItem("-")
        ContextMenu1.MenuItems.Add(contextMenuItem)
        'Exit
        contextMenuItem = New MenuItem(MENUITEM_EXIT_TEXT, AddressOf ShowMenu)
        ContextMenu1.MenuItems.Add(contextMenuItem)

        'Change icon
        ChangeIcon(action:="stop")
        ' The tray starts in the stopped state; if chkLoadAtStart is set, StopStart below switches
        ' it to running.
        NotifyIcon1.Visible = True
        NotifyIcon1.Text = MESSAGE_STOPPED
        NotifyIcon1.ContextMenu = ContextMenu1

        'Disable mouse simulator, stop, and icon anim timers
        tmrMouseSim.Enabled = False
        ' All three timers start off, so nothing runs until StopStart picks a state.
        tmrStop.Enabled = False
        tmrIconAnim.Enabled = False

        'Set the exit timer
        Try
            ' Must run before StopStart starts tmrStop, so the first run uses the configured hours
            ' rather than whatever interval tmrStop already had.
            SetExitTimer()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        'Stop screen saver activation on load if applicable
        If chkLoadAtStart.Checked = True Then
            Try
                ' If the user declines the agreement here, StopStart exits the app during Load.
                StopStart(action:="start")
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End If


        'Set the tooltip for the maxtime field
        ToolTip1.SetToolTip(txtMaxRunTime, MESSAGE_MAXTIME_ERR)
        ToolTip1.Active = True

        'Initialize icon array for use when icon is animated
        _trayIcons(0) = GetIcon("bmpOff1")
        _trayIcons(1) = GetIcon("bmpOff2")
        _trayIcons(2) = GetIcon("bmpOff3")
        _trayIcons(3) = GetIcon("bmpOff4")
        _trayIcons(4) = GetIcon("bmpOff5")

        'Update current version display
        lblVersion.Text = (System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())

        'Hide form on load
        Me.Close()

        'Reduce app working set
        ReduceAppMemoryFootprint()

    End Sub
#End Region

#Region " Start, Stop, Show "

    'Starts or stops the mouse move simulation
    Private Sub StopStart(ByVal Action As String)
        ' Action is expected to be "start" or "stop"; any other string passes through ChangeIcon
        ' and the Select without changing anything.
        Dim startMenuItem As MenuItem = Me.ContextMenu1.MenuItems.Item(MENUITEM_START)
        Dim stopMenuItem As MenuItem = Me.ContextMenu1.MenuItems.Item(MENUITEM_STOP)
        Dim userResponse As Microsoft.VisualBasic.MsgBoxResult

        'Change icon based on Action
        ChangeIcon(Action)

        Select Case Action
            Case "start"
                'Check if we need to show the user agreement dialog first
                If _showUserAgreement = True Then
                    ' Declining ends the whole app, not just this start. Accepting writes an
                    ' event-log entry recording the acceptance before the run begins.
                    userResponse = MsgBox(_showUserAgreementText, MsgBoxStyle.YesNo, "User Agreement")
                    If userResponse = MsgBoxResult.No Then
                        Me.Close()
                        Application.Exit()
                        Exit Sub
                    Else
                        EventLog.WriteEntry("Prevent Screen Saver", _
                                                "User accepted voluntary temporary suspension of security practices for a legitimate business reason", _
                                                EventLogEntryType.Information)
                    End If
                End If

                ' The start and stop items mirror each other, so only the action that changes the
                ' state can be clicked.
                startMenuItem.Checked = True
                stopMenuItem.Checked = False
                'No point in keeping these enabled also
                startMenuItem.Enabled = False
                stopMenuItem.Enabled = True
                'Start mouse move simulator, max run timer
                tmrMouseSim.Enabled = True
                tmrMouseSim.Start()
                tmrStop.Enabled = True
                tmrStop.Start()
                'Disable icon anim (only use if stopped)
                tmrIconAnim.Enabled = False
                tmrIconAnim.Stop()
                'Set notifyICon text
                NotifyIcon1.Text = MESSAGE_STARTED
                'Log event
                EventLog.WriteEntry("Prevent Screen Saver", _
                                        "Preventing screen saver activation", _
                                        EventLogEntryType.Information)

            Case "stop"
                stopMenuItem.Checked = True
                startMenuItem.Checked = False
                'No point in keeping these enabled also
                stopMenuItem.Enabled = False
                startMenuItem.Enabled = True
                'Stop mouse move simulator
                tmrMouseSim.Stop()
                tmrMouseSim.Enabled = False
                tmrStop.Stop()
                tmrStop.Enabled = False
                'Enable icon anim
                tmrIconAnim.Enabled = True
                tmrIconAnim.Start()
                'Set notifyICon text
                NotifyIcon1.Text = MESSAGE_STOPPED
                'Log event
                EventLog.WriteEntry("Prevent Screen Saver", _
                        "Stopped preventing screen saver activation. Screen saver will activate as normally after the system defined time period", _
                        EventLogEntryType.Information)
        End Select
    End Sub


    ''' <summary>
    ''' Shared Click handler for every tray menu item; it tells the items apart by their Text.
    ''' </summary>
    Private Sub ShowMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedMenuItem As MenuItem


        selectedMenuItem = CType(sender, MenuItem)

        Select Case selectedMenuItem.Text
            Case MENUITEM_ABOUT_TEXT
                ' The same window serves About, Options and Update, so showing it and choosing a
                ' tab is enough.
                Me.Visible = True
                tabMain.SelectedIndex = TABPAGE_ABOUT

                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If

            Case MENUITEM_START_TEXT
                StopStart(action:="start")

            Case MENUITEM_STOP_TEXT
                StopStart(action:="stop")

            Case MENUITEM_OPTIONS_TEXT
                Me.Visible = True
                Me.tabMain.SelectedIndex = TABPAGE_OPTIONS

                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If

            Case MENUITEM_EXIT_TEXT
                ' The icon is hidden before exit to remove it from the tray. A running session is
                ' stopped first so its timers halt and the stop is logged.
                Me.NotifyIcon1.Visible = False
                If Me.tmrMouseSim.Enabled = True Then
                    StopStart(action:="stop")
                End If
                ' Close alone would only hide the form through frmOptions_Closing;
                ' Application.Exit is what ends the app.
                Me.Close()
                Application.Exit()

            Case MENUITEM_UPDATE_TEXT
                Me.Visible = True
                Me.tabMain.SelectedIndex = TABPAGE_UPDATE

                If Me.WindowState = FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If

            Case MENUITEM_HELP_TEXT
                'launch internet browser and navigate to help URL
                ShowHelp()
        End Select

    End Sub


    ''' <summary>
    ''' Clearing the field when the splash closes on its own lets ShowSplashScreen skip calling
    ''' Close on a splash that is already closed.
    ''' </summary>
    Private Sub DestroySplashScreen(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _splashScreen.Closing
        Me._splashScreen = Nothing
    End Sub

    ''' <summary>
    ''' Runs only while started; the simulator is created on the first tick and kept for later
    ''' ticks.
    ''' </summary>
    Private Sub tmrMouseSim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMouseSim.Tick

        'Call mouse move interop class
        If _mouseMoveSim Is Nothing Then
            _mouseMoveSim = New MouseMoveSimulator
        End If

        _mouseMoveSim.SimulateMove()

    End Sub

    ''' <summary>
    ''' Fires once the configured hours have passed since the start, and StopStart disables tmrStop
    ''' so it does not fire again.
    ''' </summary>
    Private Sub tmrStop_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrStop.Tick
        StopStart(action:="stop")

        ' _quitOnStop holds "True" or "False" from settings. With "False", the app stays in the
        ' tray in the stopped state.
        If CType(_quitOnStop, Boolean) = True Then
            Me.NotifyIcon1.Visible = False
            Me.Close()
            Application.Exit()
        End If

    End Sub

    'Animates notify icon icon
    Private Sub tmrIconAnim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrIconAnim.Tick
        Try
            ' The upper bound of Random.Next is exclusive, so passing the array length 5 yields
            ' indexes 0 to 4.
            Me.NotifyIcon1.Icon = _trayIcons(_random.Next(0, _trayIcons.Length))
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub

    'Returns an icon rsx
    Private Function GetIcon(ByVal resourceName As String) As Icon
        Dim icn As Icon
        Dim icnBmp As Bitmap

        ' Bitmaps come from the resource set loaded in Load, so this must not run before _resMgr
        ' is set.
        icnBmp = CType(_resMgr.GetObject(resourceName), Bitmap)
        ' White pixels are made transparent before conversion, so white areas of the bitmap do not
        ' show in the tray.
        icnBmp.MakeTransparent(Color.White)

        ' Icon.FromHandle wraps the HICON from GetHicon, and every call makes a new handle.
        icn = Icon.FromHandle(icnBmp.GetHicon())

        Return icn

    End Function

    'Changes form status icon 
    Private Sub ChangeIcon(ByVal action As String)

        'Change icon based on Action
        Select Case action
            ' Stopped shows the first off frame until tmrIconAnim starts cycling; started shows
            ' the single on bitmap.
            Case "stop"
                Me.NotifyIcon1.Icon = GetIcon("bmpOff1")
            Case "start"
                Me.NotifyIcon1.Icon = GetIcon("bmpOn")
        End Select
    End Sub

#End Region

#Region " Timing functions "

    'Store, validate value from maxtime field
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Validates the hours, then saves all three settings and reapplies the stop interval
        ' before hiding the form.
        Dim maxRunTimeVal As Int16


        Try
            ' This is an implicit string-to-Int16 conversion. Text that does not convert throws
            ' and is treated as 0, which the range check rejects; "abc" and "9" are refused, while
            ' "4" is saved.
            maxRunTimeVal = txtMaxRunTime.Text
        Catch ex As Exception
            maxRunTimeVal = 0
        End Try

        If maxRunTimeVal > UPPERLIMIT_MAXTIME OrElse maxRunTimeVal <= LOWERLIMIT_MAXTIME Then
            MsgBox(MESSAGE_MAXTIME_ERR)
            ' On rejection, the box is reset to the last stored value and selected for re-entry,
            ' and nothing is saved.
            Me.txtMaxRunTime.Text = _maxRunTime
            txtMaxRunTime.Focus()
            txtMaxRunTime.SelectAll()
        Else
            SaveSettings()
            ' SaveSettings runs first, and SetExitTimer then reads the same text box to set the
            ' interval.
            Call SetExitTimer()

            Me.Visible = False

        End If

    End Sub

    'Set exit timer value
    Private Sub SetExitTimer()
        ' Reads txtMaxRunTime as a Decimal number of hours and converts it to milliseconds; for
        ' example, "4" gives 4 × 3,600,000 = 14,400,000.
        Dim currVal As Decimal
        Dim entryVal As Decimal
        Dim setVal As Decimal

        currVal = tmrStop.Interval
        entryVal = txtMaxRunTime.Text

        setVal = entryVal * CONVERT_HOURSTOMILLISEC

        Try

            ' The interval is assigned only when it differs from the current one.
            If currVal <> setVal Then
                tmrStop.Interval = setVal
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Registry policy values are read first and take priority. The XML file is read only for max
    ''' run time, start-at-load and quit-on-stop, and only when no policy already set them.
    ''' </summary>
    Private Sub GetSettings()
        Dim faSettings As FileAccess
        Dim name As String
        Dim val As Object
        Dim i As Integer
        Dim regKey As RegistryKey
        Dim regKeyValues As String()

        'Check for local machine/user policy keys in registry first
        Try
            ' Opened read-only under the current user's policies key. If the key does not exist,
            ' regKey stays Nothing and only the XML file is used.
            regKey = Registry.CurrentUser.OpenSubKey("Software\Policies\ZALMELIAApplications\PreventScreenSaver", False)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        'Get key values, reset form elements
        If regKey Is Nothing = False Then
            regKeyValues = regKey.GetValueNames

            For i = 0 To regKeyValues.Length - 1
                name = regKeyValues(i)
                val = regKey.GetValue(name, Nothing)

                ' A value that reads as Nothing ends the loop, so any names after it are not
                ' applied.
                If val Is Nothing Then
                    Exit For
                Else
                    Select Case name
                        Case "DisableUpdateTab"
                            ' For these numeric policy values, any nonzero number counts as True
                            ' and 0 as False.
                            If CType(val, Int16) Then
                                Me.tabpgUpdate.Enabled = False
                            End If

                        Case "DisableOptionsTab"
                            If CType(val, Int16) Then
                                Me.tabpgOptions.Enabled = False
                            End If

                        Case "DisableLicenseEntry"
                            If CType(val, Int16) Then
                                Me.btnUpdateLicense.Enabled = False
                            End If

                        Case "GatherUserSignature"
                            If CType(val, Int16) Then
                                Me._showUserAgreement = True
                            End If

                        Case "GatherUserSignatureText"
                            Me._showUserAgreementText = CType(val, String)

                        Case "MaxRunTimeDuration"
                            ' A zero duration is ignored and leaves _maxRunTime empty, so the XML
                            ' file supplies it; a value of 4 sets the box to "4".
                            If CType(val, Int16) Then
                                Me._maxRunTime = CType(val, Int16).ToString
                                Me.txtMaxRunTime.Text = Me._maxRunTime
                            End If

                        Case "PreventAtLaunch"
                            ' Storing the string form fills _runAtStartup, so the XML fallback
                            ' below is skipped for this setting.
                            If CType(val, Int16) Then
                                _runAtStartup = "True"
                            Else
                                _runAtStartup = "False"
                            End If
                            Me.chkLoadAtStart.Checked = CType(_runAtStartup, Boolean)

                        Case "DisableSplashScreen"
                            ' Only a policy sets this field; without it, the splash stays enabled.
                            If CType(val, Int16) Then
                                _splashScreenDisabled = True
                            Else
                                _splashScreenDisabled = False
                            End If

                        Case "QuitOnStop"
                            If CType(val, Int16) Then
                                _quitOnStop = "True"
                            Else
                                _quitOnStop = "False"
                            End If
                            Me.chkQuitOnStop.Checked = CType(_quitOnStop, Boolean)
                    End Select
                End If
            Next
            regKey.Close()
        End If

        'Check for local user configuration xml file
        faSettings = New FileAccess(SETTINGS_FILENAME)

        Try
            ' Policy values set above leave the field filled, so the file is consulted only when
            ' no policy applied.
            If _maxRunTime Is Nothing OrElse _maxRunTime.Length = 0 Then 'first time app instance
                _maxRunTime = faSettings.ReadFromFile("MaxRunTime", DEFAULT_MAXTIME)
            End If

            Me.txtMaxRunTime.Text = _maxRunTime

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        Try
            If _runAtStartup Is Nothing OrElse _runAtStartup.Length = 0 Then 'first time app instance
                _runAtStartup = faSettings.ReadFromFile("StartAtLoad", DEFAULT_STARTATLOAD)
            End If

            ' CType turns the stored "True"/"False" text into the check box state. Text that is
            ' not a Boolean string throws, is published and leaves the box unchanged.
            Me.chkLoadAtStart.Checked = CType(_runAtStartup, Boolean)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        Try
            If _quitOnStop Is Nothing OrElse _quitOnStop.Length = 0 Then 'first time app instance
                _quitOnStop = faSettings.ReadFromFile("QuitOnStop", DEFAULT_QUITONSTOP)
            End If

            Me.chkQuitOnStop.Checked = CType(_quitOnStop, Boolean)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        faSettings = Nothing

    End Sub

    ''' <summary>
    ''' Copies the three option controls into the fields and writes them as text. Boolean.ToString
    ''' gives "True"/"False", which GetSettings converts back with CType.
    ''' </summary>
    Private Sub SaveSettings()
        Dim faSettings As FileAccess

        faSettings = New FileAccess(SETTINGS_FILENAME)

        Try
            ' The fields are updated before the writes, so even if a write fails, Cancel restores
            ' to these new values.
            _maxRunTime = txtMaxRunTime.Text
            _runAtStartup = chkLoadAtStart.Checked.ToString
            _quitOnStop = chkQuitOnStop.Checked.ToString

            faSettings.WriteToFile("MaxRunTime", _maxRunTime)
            faSettings.WriteToFile("StartAtLoad", _runAtStartup)
            faSettings.WriteToFile("QuitOnStop", _quitOnStop)

        Catch ex As Exception
            ExceptionManager.Publish(ex)

        Finally
            faSettings = Nothing

        End Try

    End Sub

#End Region

#Region " Form closing "
    'Hide form when close is clicked
    Private Sub frmOptions_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Allow clean shutdown if OS is going down or the program exits
        If Not (systemShutdown Or e.CloseReason = CloseReason.ApplicationExitCall) Then
            ' Otherwise cancel close and hide form
            e.Cancel = True
            ' Resets the update tab so the button shows "Check for Updates" the next time the form
            ' is shown.
            SetUpdateTabDefaults()

            Me.Visible = False
        Else
            'Mono touches a minimized form once more after Load, when an exit during Load has disposed it
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    'hide form and set maxruntime textbox to original values when cancel is clicked
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Restores the controls from the last loaded or saved values, discarding unsaved edits.
        Me.txtMaxRunTime.Text = _maxRunTime
        Me.chkLoadAtStart.Checked = CType(_runAtStartup, Boolean)
        Me.chkQuitOnStop.Checked = CType(_quitOnStop, Boolean)
        SetUpdateTabDefaults()
        Me.Visible = False

    End Sub
#End Region

#Region " Minimize app system resource footprint"
    'Deactivate form when minimized
    Private Sub frmOptions_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        ' Trims the working set whenever the form loses activation.
        ReduceAppMemoryFootprint()
    End Sub

    Private Sub ReduceAppMemoryFootprint()
        'Reduce app working set
        Dim minWorkingSet As Int32
        Dim maxWorkingSet As Int32

        ' Values are in bytes: about 500 KB minimum and 800 KB maximum.
        minWorkingSet = 500000 '500KB
        maxWorkingSet = 800000 '800KB

        Try
            Dim current As Process = Process.GetCurrentProcess()
            ' The maximum is set before the minimum, and the minimum stays below the maximum.
            current.MaxWorkingSet = New IntPtr(maxWorkingSet)
            current.MinWorkingSet = New IntPtr(minWorkingSet)
        Catch ex As Win32Exception

            ' Any Win32Exception is swallowed here; the cases only label two known codes.
            Select Case ex.NativeErrorCode
                Case 1314 ' Insufficient permissions
                Case 5 ' user does not have "debug programs" permission
            End Select
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
#End Region

#Region " Splash Screen Behavior "
    ''' <summary>
    ''' Blocks the caller for about 9 seconds while pumping messages with DoEvents, so the splash
    ''' paints and its timer ticks.
    ''' </summary>
    Private Sub ShowSplashScreen(ByVal LicenseMessage As String)
        _splashScreen = New SplashScreen
        _splashScreen.CustomMessage = LicenseMessage
        _splashScreen.Visible = True

        _splashTimer = New Timer
        _splashTimer.Interval = 100
        _splashTimer.Enabled = True
        _splashTimer.Start()

        ' The loop ends when splashTimerTick has added up to _splashDisplayTime, for example 90
        ' ticks × 100 = 9000. _splashDisplayElapsed is never reset.
        While _splashDisplayElapsed < _splashDisplayTime
            Application.DoEvents()
        End While

        _splashTimer.Stop()
        _splashTimer.Enabled = False
        _splashTimer = Nothing

        ' _splashScreen is Nothing if the splash has already closed, because DestroySplashScreen
        ' cleared it.
        If _splashScreen Is Nothing = False Then _splashScreen.Close()
        _splashScreen = Nothing

    End Sub

    Private Sub splashTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _splashTimer.Tick
        ' Counts elapsed time in 100 ms steps, matching the timer interval; this is what ends the
        ' wait in ShowSplashScreen.
        _splashDisplayElapsed += 100
    End Sub
#End Region

#Region " Software Update region"

    Private Sub btnCheckForUpdates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCheckForUpdates.Click
        ' The button's caption serves as its state: "Check for Updates" queries the update
        ' service, and "Download Update" launches the installer found by that query.
        Dim bAction As String = Me.btnCheckForUpdates.Text

        Select Case bAction
            Case "Check for Updates"
                ' Disabled during the call so it cannot be clicked again until the result is
                ' shown.
                Me.btnCheckForUpdates.Enabled = False
                Try
                    If Me.CheckForUpdates() Is Nothing = False Then
                        Me.lblUpdateNotification.Text = "A new version of Prevent Screen Saver is available. Click the button below to download latest version."
                        Me.btnCheckForUpdates.Text = "Download Update"
                    Else
                        Me.lblUpdateNotification.Text = "You are running the latest version of Prevent Screen Saver."
                    End If
                Catch ex As Exception
                    ' CheckForUpdates rethrows errors as plain Exceptions, so only the message is
                    ' shown here.
                    Me.lblUpdateNotification.Text = ex.Message
                End Try

                Me.btnCheckForUpdates.Enabled = True

            Case "Download Update"
                Me.btnCheckForUpdates.Enabled = False
                ' This branch is reached only after a successful check has set _package and
                ' changed the caption.
                Me.DownloadUpdate()
                Me.btnCheckForUpdates.Enabled = True

        End Select

    End Sub

    Private Sub SetUpdateTabDefaults()
        Me.lblUpdateNotification.Text = ""
        Me.btnCheckForUpdates.Text = "Check for Updates"
    End Sub

    Private Function CheckForUpdates() As com.talnovan.AppUpdate.SoftwarePackage
        Dim updateDetails As com.talnovan.AppUpdate.CheckVersion
        Dim latestVersion As Version
        Dim localVersion As Version = Assembly.GetExecutingAssembly.GetName.Version

        Try
            updateDetails = New com.talnovan.AppUpdate.CheckVersion
            _package = updateDetails.GetUpdateDetails("PeltaNex.PreventScreenSaver")

            ' AppVersion must be a version string such as "1.2.3"; anything else makes the Version
            ' constructor throw, and that error is published and rethrown.
            latestVersion = New Version(_package.AppVersion)

            If (latestVersion.Major = localVersion.Major And _
                latestVersion.Minor = localVersion.Minor And _
                latestVersion.Build > localVersion.Build) Then

                Return _package

            ElseIf (latestVersion.Major = localVersion.Major And _
                    latestVersion.Minor > localVersion.Minor) Then

                Return _package

            ElseIf latestVersion.Major > localVersion.Major Then

                Return _package

            Else
                Return Nothing

            End If

        Catch soapEx As SoapException
            ExceptionManager.Publish(soapEx)
            ' Errors are logged and then rethrown with only the message, which
            ' btnCheckForUpdates_Click shows in the label.
            Throw New Exception(soapEx.Message)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw New Exception(ex.Message)
        Finally
            updateDetails = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Process.Start opens the installer path through the shell. A failure is logged and reported
    ''' in the label instead of being thrown.
    ''' </summary>
    Private Sub DownloadUpdate()
        Try
            'if successful, launch app installer
            System.Diagnostics.Process.Start(_package.InstallerPath)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Me.lblUpdateNotification.Text = String.Format("An error occurred downloading and saving the new version.{0}{0}Please try again later!", vbCrLf)
        End Try

    End Sub

    Private Sub btnUpdateLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateLicense.Click
        ShowLicenseForm()

    End Sub

    Private Sub lnkHelp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
        'launch internet browser and navigate to help URL
        ShowHelp()
    End Sub

    'Mono opens no URL itself: there the help URL goes to xdg-open
    Private Sub ShowHelp()
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            System.Diagnostics.Process.Start("xdg-open", HELP_URL)
        Else
            ' On other platforms, the URL is passed straight to Process.Start, which opens it in
            ' the default browser through the shell.
            System.Diagnostics.Process.Start(HELP_URL)
        End If
    End Sub

    Private Sub ShowLicenseForm()
        Dim frmLic As New EnterLicenseKey
        ' Shown modally with this form as owner, so the caller waits until the license form
        ' closes.
        frmLic.ShowDialog(Me)

    End Sub

#End Region

End Class

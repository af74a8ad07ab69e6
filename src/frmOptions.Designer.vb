Partial Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " VB.Net Form Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        NotifyIcon1.Dispose()

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)


    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents tmrMouseSim As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtMaxRunTime As System.Windows.Forms.TextBox
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabpgOptions As System.Windows.Forms.TabPage
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tmrStop As System.Windows.Forms.Timer
    Friend WithEvents chkLoadAtStart As System.Windows.Forms.CheckBox
    Friend WithEvents chkQuitOnStop As System.Windows.Forms.CheckBox
    Friend WithEvents tabpgAbout As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tmrIconAnim As System.Windows.Forms.Timer
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents tabpgUpdate As System.Windows.Forms.TabPage
    Friend WithEvents lblUpdateNotification As System.Windows.Forms.Label
    Friend WithEvents btnCheckForUpdates As System.Windows.Forms.Button
    Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents btnUpdateLicense As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmOptions))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.tmrMouseSim = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtMaxRunTime = New System.Windows.Forms.TextBox
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabpgOptions = New System.Windows.Forms.TabPage
        Me.chkLoadAtStart = New System.Windows.Forms.CheckBox
        Me.chkQuitOnStop = New System.Windows.Forms.CheckBox
        Me.tabpgUpdate = New System.Windows.Forms.TabPage
        Me.lblUpdateNotification = New System.Windows.Forms.Label
        Me.btnCheckForUpdates = New System.Windows.Forms.Button
        Me.tabpgAbout = New System.Windows.Forms.TabPage
        Me.btnUpdateLicense = New System.Windows.Forms.Button
        Me.lblVersion = New System.Windows.Forms.Label
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.tmrStop = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkHelp = New System.Windows.Forms.LinkLabel
        Me.tmrIconAnim = New System.Windows.Forms.Timer(Me.components)
        Me.tabMain.SuspendLayout()
        Me.tabpgOptions.SuspendLayout()
        Me.tabpgUpdate.SuspendLayout()
        Me.tabpgAbout.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'tmrMouseSim
        '
        Me.tmrMouseSim.Interval = 59000
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(88, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Max run time (hours):"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(152, 192)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        '
        'txtMaxRunTime
        '
        Me.txtMaxRunTime.Location = New System.Drawing.Point(200, 16)
        Me.txtMaxRunTime.MaxLength = 3
        Me.txtMaxRunTime.Name = "txtMaxRunTime"
        Me.txtMaxRunTime.Size = New System.Drawing.Size(32, 20)
        Me.txtMaxRunTime.TabIndex = 2
        Me.txtMaxRunTime.Text = "2"
        Me.txtMaxRunTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtMaxRunTime.WordWrap = False
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabpgOptions)
        Me.tabMain.Controls.Add(Me.tabpgUpdate)
        Me.tabMain.Controls.Add(Me.tabpgAbout)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(264, 184)
        Me.tabMain.TabIndex = 3
        '
        'tabpgOptions
        '
        Me.tabpgOptions.Controls.Add(Me.chkLoadAtStart)
        Me.tabpgOptions.Controls.Add(Me.Label1)
        Me.tabpgOptions.Controls.Add(Me.txtMaxRunTime)
        Me.tabpgOptions.Controls.Add(Me.chkQuitOnStop)
        Me.tabpgOptions.Location = New System.Drawing.Point(4, 22)
        Me.tabpgOptions.Name = "tabpgOptions"
        Me.tabpgOptions.Size = New System.Drawing.Size(256, 158)
        Me.tabpgOptions.TabIndex = 0
        Me.tabpgOptions.Text = "Options"
        '
        'chkLoadAtStart
        '
        Me.chkLoadAtStart.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLoadAtStart.Location = New System.Drawing.Point(24, 40)
        Me.chkLoadAtStart.Name = "chkLoadAtStart"
        Me.chkLoadAtStart.Size = New System.Drawing.Size(208, 24)
        Me.chkLoadAtStart.TabIndex = 3
        Me.chkLoadAtStart.Text = "Prevent screen saver when started?"
        Me.chkLoadAtStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkQuitOnStop
        '
        Me.chkQuitOnStop.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkQuitOnStop.Location = New System.Drawing.Point(24, 64)
        Me.chkQuitOnStop.Name = "chkQuitOnStop"
        Me.chkQuitOnStop.Size = New System.Drawing.Size(208, 24)
        Me.chkQuitOnStop.TabIndex = 3
        Me.chkQuitOnStop.Text = "Quit when max run time expires?"
        Me.chkQuitOnStop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabpgUpdate
        '
        Me.tabpgUpdate.Controls.Add(Me.lblUpdateNotification)
        Me.tabpgUpdate.Controls.Add(Me.btnCheckForUpdates)
        Me.tabpgUpdate.Location = New System.Drawing.Point(4, 22)
        Me.tabpgUpdate.Name = "tabpgUpdate"
        Me.tabpgUpdate.Size = New System.Drawing.Size(256, 158)
        Me.tabpgUpdate.TabIndex = 2
        Me.tabpgUpdate.Text = "Updates"
        '
        'lblUpdateNotification
        '
        Me.lblUpdateNotification.Location = New System.Drawing.Point(8, 16)
        Me.lblUpdateNotification.Name = "lblUpdateNotification"
        Me.lblUpdateNotification.Size = New System.Drawing.Size(240, 104)
        Me.lblUpdateNotification.TabIndex = 1
        '
        'btnCheckForUpdates
        '
        Me.btnCheckForUpdates.Location = New System.Drawing.Point(72, 128)
        Me.btnCheckForUpdates.Name = "btnCheckForUpdates"
        Me.btnCheckForUpdates.Size = New System.Drawing.Size(112, 23)
        Me.btnCheckForUpdates.TabIndex = 0
        Me.btnCheckForUpdates.Text = "Check for Updates"
        '
        'tabpgAbout
        '
        Me.tabpgAbout.Controls.Add(Me.btnUpdateLicense)
        Me.tabpgAbout.Controls.Add(Me.lblVersion)
        Me.tabpgAbout.Controls.Add(Me.RichTextBox1)
        Me.tabpgAbout.Location = New System.Drawing.Point(4, 22)
        Me.tabpgAbout.Name = "tabpgAbout"
        Me.tabpgAbout.Size = New System.Drawing.Size(256, 158)
        Me.tabpgAbout.TabIndex = 1
        Me.tabpgAbout.Text = "About"
        '
        'btnUpdateLicense
        '
        Me.btnUpdateLicense.Location = New System.Drawing.Point(8, 80)
        Me.btnUpdateLicense.Name = "btnUpdateLicense"
        Me.btnUpdateLicense.Size = New System.Drawing.Size(112, 23)
        Me.btnUpdateLicense.TabIndex = 6
        Me.btnUpdateLicense.Text = "Enter License Key"
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(128, 136)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(128, 16)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.RichTextBox1.Location = New System.Drawing.Point(8, 16)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBox1.Size = New System.Drawing.Size(232, 48)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.TabStop = False
        Me.RichTextBox1.Text = "Prevent Screen Saver ""pings"" the Windows UI to prevent the PC from going to ""sle" & _
        "ep"" or activating a screen saver during presentations."
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(32, 192)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 23)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "&Ok"
        '
        'tmrStop
        '
        Me.tmrStop.Interval = 1000
        '
        'lnkHelp
        '
        Me.lnkHelp.Location = New System.Drawing.Point(224, -4)
        Me.lnkHelp.Name = "lnkHelp"
        Me.lnkHelp.Size = New System.Drawing.Size(32, 24)
        Me.lnkHelp.TabIndex = 4
        Me.lnkHelp.TabStop = True
        Me.lnkHelp.Text = "Help"
        Me.lnkHelp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.lnkHelp, "Click to view product help (Internet access is required)")
        '
        'tmrIconAnim
        '
        Me.tmrIconAnim.Interval = 1000
        '
        'frmOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(264, 223)
        Me.Controls.Add(Me.lnkHelp)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(270, 232)
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prevent Screen Saver"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.tabMain.ResumeLayout(False)
        Me.tabpgOptions.ResumeLayout(False)
        Me.tabpgUpdate.ResumeLayout(False)
        Me.tabpgAbout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

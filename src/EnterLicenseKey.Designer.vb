Imports System.Configuration

Partial Class EnterLicenseKey
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer. 
	'Do not modify it using the code editor.
    Friend WithEvents lblLicenseMsg As System.Windows.Forms.Label
    Friend WithEvents btnUpdateLicense As System.Windows.Forms.Button
    Friend WithEvents txtLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim appReader As New AppSettingsReader()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EnterLicenseKey))
        Me.lblLicenseMsg = New System.Windows.Forms.Label()
        Me.btnUpdateLicense = New System.Windows.Forms.Button()
        Me.txtLicenseKey = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblLicenseMsg
        '
        Me.lblLicenseMsg.Location = New System.Drawing.Point(16, 96)
        Me.lblLicenseMsg.Name = "lblLicenseMsg"
        Me.lblLicenseMsg.Size = New System.Drawing.Size(248, 56)
        Me.lblLicenseMsg.TabIndex = 11
        '
        'btnUpdateLicense
        '
        Me.btnUpdateLicense.Location = New System.Drawing.Point(160, 56)
        Me.btnUpdateLicense.Name = "btnUpdateLicense"
        Me.btnUpdateLicense.Size = New System.Drawing.Size(96, 23)
        Me.btnUpdateLicense.TabIndex = 10
        Me.btnUpdateLicense.Text = "Update &License"
        '
        'txtLicenseKey
        '
        Me.txtLicenseKey.Location = New System.Drawing.Point(17, 32)
        Me.txtLicenseKey.Name = "txtLicenseKey"
        Me.txtLicenseKey.Size = New System.Drawing.Size(240, 20)
        Me.txtLicenseKey.TabIndex = 9
        Me.txtLicenseKey.Text = CType(appReader.GetValue("LicenseKey", GetType(System.String)), String)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Please enter License Key"
        '
        'EnterLicenseKey
        '
        Me.AcceptButton = Me.btnUpdateLicense
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(274, 159)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblLicenseMsg)
        Me.Controls.Add(Me.btnUpdateLicense)
        Me.Controls.Add(Me.txtLicenseKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EnterLicenseKey"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enter License Key"
        Me.ResumeLayout(False)

    End Sub

End Class

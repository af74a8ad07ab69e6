''' <summary>
''' Lets the user enter a license key, validate it and save it to the executable's config file
''' beside the running assembly. The form closes on success. On any failure, including a rejected
''' key, the error text is shown in the label and the form stays open.
''' </summary>
Public Class EnterLicenseKey

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Sub btnUpdateLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateLicense.Click

        Dim strConfigFilePath As String = Reflection.Assembly.GetExecutingAssembly.Location
        Dim xmlDoc As New Xml.XmlDocument
        Dim licManager As LicenseManager
        Dim strLicense As String

        xmlDoc.XmlResolver = Nothing
        strConfigFilePath = System.IO.Path.GetDirectoryName(strConfigFilePath) + "\" + _
            "PeltaNex.PreventScreenSaver.exe.config"
        strLicense = txtLicenseKey.Text

        Try
            licManager = New LicenseManager()

            xmlDoc.Load(strConfigFilePath)
            ' Validation runs before the config edit, so a key that makes ValidateLicense throw is
            ' never saved. If no LicenseKey entry exists, licenseNode is Nothing and that error is
            ' shown instead.
            lblLicenseMsg.Text = licManager.ValidateLicense(strLicense)
            Dim licenseNode As Xml.XmlNode
            licenseNode = xmlDoc.SelectSingleNode("//add[@key='LicenseKey']")
            licenseNode.Attributes("value").Value = strLicense

            xmlDoc.Save(strConfigFilePath)
            licenseNode = Nothing
            Me.Close()
        Catch ex As Exception
            lblLicenseMsg.Text = ex.Message
        Finally
            xmlDoc = Nothing
            licManager = Nothing
        End Try

        txtLicenseKey.Focus()

    End Sub
End Class

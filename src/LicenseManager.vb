' Checks a license key through an external license manager bound to this computer's name. The
' manager's status is read as bit flags. The result is either a user-facing message (trial or
' licensed) or a thrown LicenseException that carries the manager's own friendly text. The
' parameterless overload reads the key from appSettings and then delegates to the keyed overload.
Imports System.Configuration
Imports System.Windows.Forms

Public Class LicenseManager
    Private _licenseKey As String

    Public Sub New(ByVal licenseKey As String)
        _licenseKey = licenseKey
    End Sub
    Public Sub New()
    End Sub

    Public Function ValidateLicense() As String
        Dim appReader As New AppSettingsReader()
        ' AppSettingsReader throws if the LicenseKey entry is absent from appSettings.
        _licenseKey = appReader.GetValue("LicenseKey", GetType(System.String))
        Return ValidateLicense(_licenseKey)
    End Function

    Public Function ValidateLicense(ByVal LicenseKey As String) As String
        Const LicenseChecker_Product_PreventScreenSaver As Integer = 3
        Const LicenseChecker_Product_Version_GEQ_1_0 As Integer = 1
        ' The status values are distinct powers of two, so one status integer can carry several of
        ' them at once.
        Const LICMGR_STATUS_LICENSED As Integer = 2
        Const LICMGR_STATUS_EVAL As Integer = 4
        Const LICMGR_STATUS_INVALIDKEY As Integer = 8
        Const LICMGR_STATUS_INVALIDHWID As Integer = 16
        Const LICMGR_STATUS_INVALIDATED As Integer = 32
        Const LICMGR_STATUS_EVAL_BURNED As Integer = 64
        Const LICMGR_STATUS_GENERIC As Integer = 128
        Const LICMGR_STATUS_INVALIDFORPUBKEY As Integer = 256
        Dim licenseCheck As IsLicenseDotNet.IsLicenseMgrClass
        licenseCheck = New IsLicenseDotNet.IsLicenseMgrClass()
        licenseCheck.DefineProduct( _
            LicenseChecker_Product_PreventScreenSaver, _
            "Prevent Screen Saver", _
            LicenseChecker_Product_Version_GEQ_1_0, _
            0, _
            "YOUR-PRODUCT-KEY", _
            "{00000000-0000-0000-0000-000000000000}".ToString)

        Dim returnMessage As String
        Dim strMsg As String
        Dim nStatus As Integer

        Dim computerName As String = System.Environment.MachineName
        ' The returned text is the friendly message later used as the exception text.
        returnMessage = licenseCheck.ValidateLicenseEx(licenseKey, computerName)

        'the user friendly returned error message maybe general even for some specific errors
        nStatus = licenseCheck.GetStatus()

        ' stop them running if not licensed
        If IsTrue(nStatus, LICMGR_STATUS_INVALIDKEY) _
          Or IsTrue(nStatus, LICMGR_STATUS_INVALIDHWID) _
          Or IsTrue(nStatus, LICMGR_STATUS_INVALIDATED) _
          Or IsTrue(nStatus, LICMGR_STATUS_INVALIDFORPUBKEY) _
          Or IsTrue(nStatus, LICMGR_STATUS_GENERIC) _
        Then
            ' there is user friendly message and always use that to shown to end user instead of
            ' giving programmatic messaging to end user.
            throw new LicenseException(returnMessage)
        End If

        ' Evaluation/Trial
        If IsTrue(nStatus, LICMGR_STATUS_EVAL) Then
            ' A burned trial is rejected even though its EVAL bit is set.
            If IsTrue(nStatus, LICMGR_STATUS_EVAL_BURNED) Then
                throw new LicenseException(returnMessage)
            End If

            ' A year of 1899 selects the duration and days-left wording. Any other year shows the
            ' actual expiry date.
            If licenseCheck.ExpiryDate.Year = 1899 Then
                strMsg = "Trial " & licenseCheck.Duration.ToString() & " day license " & _
                 "expires in " & licenseCheck.DaysLeft.ToString() & " days"
            Else
                strMsg = "Trial license expires on " & licenseCheck.ExpiryDate.ToShortDateString()
            End If


        ElseIf IsTrue(nStatus, LICMGR_STATUS_LICENSED) Then
            strMsg = "Licensed for " & System.Environment.MachineName
        End If

        ' If neither EVAL nor LICENSED is set, strMsg was never assigned and Nothing is returned.
        Return strMsg

    End Function
    ''' <summary>
    ''' Returns true when one value's bits are all contained in the other's. For example, with 6 and
    ''' 4, 6 And 4 gives 4, which equals the second value, so the result is True.
    ''' </summary>
    Private Function IsTrue(ByVal nVal1 As Integer, ByVal nVal2 As Integer) As Boolean
        If (nVal1 And nVal2) = nVal1 Or (nVal1 And nVal2) = nVal2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Callers such as the license form catch this as a plain Exception and display its Message.
    ''' </summary>
    Public Class LicenseException
        Inherits Exception
        Private _message As String
        Public Sub New(ByVal message As String)
            MyBase.New(message)
            _message = message
        End Sub
        Overrides ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property
    End Class
End Class

'Stand-in for the licensing component IsLicenseDotNet, which no registry serves.
'It refuses every key: GetStatus always answers the invalid-key flag.
Namespace IsLicenseDotNet
    Public Class IsLicenseMgrClass
        Private Const STATUS_INVALIDKEY As Integer = 8
        Private _productName As String

        Public Sub DefineProduct(ByVal productId As Integer, ByVal productName As String, ByVal version As Integer, ByVal flags As Integer, ByVal productKey As String, ByVal productGuid As String)
            _productName = productName
        End Sub

        Public Function ValidateLicenseEx(ByVal licenseKey As String, ByVal computerName As String) As String
            If licenseKey Is Nothing OrElse licenseKey.Trim().Length = 0 Then
                Return "No license key was entered for " & _productName & "."
            End If
            Return "The license key " & licenseKey & " is not valid for " & _productName & " on " & computerName & "."
        End Function

        Public Function GetStatus() As Integer
            Return STATUS_INVALIDKEY
        End Function

        Public ReadOnly Property ExpiryDate() As Date
            Get
                Return Date.MinValue
            End Get
        End Property

        Public ReadOnly Property Duration() As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property DaysLeft() As Integer
            Get
                Return 0
            End Get
        End Property
    End Class
End Namespace

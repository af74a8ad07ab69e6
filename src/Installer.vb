' Runs as part of a setup package (RunInstaller(True)). After installation, it copies the
' LicenseKey parameter from the install context into every appSettings "add" entry whose key is
' LicenseKey. That entry lives in the config file under TargetDir.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Configuration.Install
Imports System.ComponentModel

<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ' Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose, not during finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Component Designer
    Private components As IContainer

    ' Required method for Designer support - do not modify
    ' the contents of this method with the code editor
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overrides Sub OnAfterInstall(ByVal savedState As System.Collections.IDictionary)
        Const exeConfigFileName As String = "PeltaNex.PreventScreenSaver.exe.config"
        Dim xmlDoc As New XmlDocument
        ' Context.Parameters gives Nothing for an absent parameter. The later Length call then
        ' throws, and the general catch below discards it.
        Dim licenseKey As String = Context.Parameters("LicenseKey")
        Dim targetDir As String = Context.Parameters("TargetDir")

        xmlDoc.XmlResolver = Nothing
        Try
            Dim configFile As FileInfo = New FileInfo(System.IO.Path.Combine(targetDir, exeConfigFileName))
            If licenseKey.Length > 0 Then
                xmlDoc.Load(configFile.FullName)
                Dim item As XmlNode
                ' Non-"add" children, such as comments, are skipped. Every matching entry is
                ' updated, not only the first.
                For Each item In xmlDoc("configuration")("appSettings")
                    If item.Name = "add" Then
                        If item.Attributes.GetNamedItem("key").Value = "LicenseKey" Then
                            item.Attributes.GetNamedItem("value").Value = licenseKey
                        End If
                    End If
                Next
                xmlDoc.Save(configFile.FullName)
            End If
        Catch ex As System.Configuration.Install.InstallException
            ' Only InstallException and FileNotFoundException are rethrown. Any other error is
            ' discarded, so the install still completes without the key.
            Throw New System.Configuration.Install.InstallException("Error during license key migration process. Run installation again, leaving the License Key blank. Then see Help for instructions on entering your License Key.", ex)
        Catch ex As System.IO.FileNotFoundException
            Throw New Exception("File Not Found: " & ex.Message)
        Catch ex As System.Exception
        End Try

        ' The base call raises the AfterInstall event after the key has been written.
        MyBase.OnAfterInstall(savedState)
    End Sub

End Class

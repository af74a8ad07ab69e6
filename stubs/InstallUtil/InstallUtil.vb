'Stand-in for InstallUtil, which runs an assembly's installers with the setup's parameters; Mono's installutil.exe passes
'none. Run: mono InstallUtil.exe /Name=Value ... ASSEMBLY
'It makes an InstallContext holding the /Name=Value arguments and, for each RunInstaller(True) Installer in the assembly,
'sets its Context and calls Install and then Commit with a state dictionary. Mono's Installer.Install and Commit raise no
'events, so the stand-in raises the ones that .NET's raise around them.
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Module InstallUtil
    Sub Main(ByVal args() As String)
        'Mono's InstallContext keeps the slash in the name and lowercases the value: the parameters are set here
        Dim context As New InstallContext(Nothing, New String() {})
        For Each parameter As String In args.Take(args.Length - 1)
            Dim equals As Integer = parameter.IndexOf("="c)
            context.Parameters(parameter.Substring(1, equals - 1)) = parameter.Substring(equals + 1)
        Next

        For Each installerType As Type In Assembly.LoadFrom(args(args.Length - 1)).GetTypes()
            Dim runInstaller As RunInstallerAttribute = Attribute.GetCustomAttribute(installerType, GetType(RunInstallerAttribute))
            If runInstaller IsNot Nothing AndAlso runInstaller.RunInstaller AndAlso GetType(Installer).IsAssignableFrom(installerType) Then
                Dim installer As Installer = CType(Activator.CreateInstance(installerType), Installer)
                Dim state As New Hashtable
                installer.Context = context
                Raise(installer, "OnBeforeInstall", state)
                installer.Install(state)
                Raise(installer, "OnAfterInstall", state)
                Raise(installer, "OnCommitting", state)
                installer.Commit(state)
                Raise(installer, "OnCommitted", state)
                Console.WriteLine("Installed and committed " & installerType.FullName)
            End If
        Next
    End Sub

    Private Sub Raise(ByVal installer As Installer, ByVal onEvent As String, ByVal state As IDictionary)
        Try
            GetType(Installer).GetMethod(onEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(installer, New Object() {state})
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub
End Module

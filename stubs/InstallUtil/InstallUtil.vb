' Stand-in for Windows' installutil.exe, the host that runs an assembly's installers: Mono's own
' installutil calls Install even for /u. Usage: InstallUtil.exe [/u] <assembly>. Each class marked
' RunInstaller(True) is created and run as Windows' Installer base class runs it: OnBeforeInstall,
' Install, OnAfterInstall and Commit; or OnBeforeUninstall, Uninstall, OnAfterUninstall.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Public Module InstallUtil

    Public Function Main(args() As String) As Integer
        Dim uninstall = args.Any(Function(a) a.ToLowerInvariant() = "/u" OrElse a.ToLowerInvariant() = "/uninstall")
        Run(Assembly.LoadFrom(args.Last()), uninstall)
        Console.WriteLine(If(uninstall, "The uninstall has completed.", "The install has completed."))
        Return 0
    End Function

    Public Sub Run(assembly As Assembly, uninstall As Boolean)
        For Each t In assembly.GetTypes().Where(Function(x) GetType(Installer).IsAssignableFrom(x))
            Dim attr = CType(Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute)), RunInstallerAttribute)
            If attr Is Nothing OrElse Not attr.RunInstaller Then Continue For
            Dim installer = CType(Activator.CreateInstance(t), Installer)
            Dim state As New Hashtable()
            Dim stepName = If(uninstall, "Uninstall", "Install")
            Hook(installer, "OnBefore" & stepName, state)
            If uninstall Then installer.Uninstall(state) Else installer.Install(state)
            Hook(installer, "OnAfter" & stepName, state)
            If Not uninstall Then installer.Commit(state)
        Next
    End Sub

    Private Sub Hook(installer As Installer, name As String, state As IDictionary)
        GetType(Installer).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(installer, {state})
    End Sub
End Module

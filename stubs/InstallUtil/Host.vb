' Stands in for the installer host (Windows Installer / InstallUtil) that runs the Installer classes of an assembly,
' here 004_InstallMapWinGIS's custom action. Mono 6.8's own installutil can't do it: it takes no /KEY=VALUE parameters,
' never gives the installers a Context, runs Install on /u, and reads an absolute path as a switch.
' Usage: mono InstallUtil.exe [/u] [/KEY=VALUE ...] assembly.dll
' Install runs Install on every <RunInstaller(True)> Installer, then Commit (Rollback if an Install throws);
' /u runs Uninstall. Each /KEY=VALUE becomes Context.Parameters("KEY") = VALUE.

Module Host

    Function Main(ByVal args As String()) As Integer
        Dim uninstall As Boolean = False
        Dim context As New InstallContext()
        Dim assemblies As New List(Of String)
        For Each arg As String In args
            Dim isSwitch As Boolean = (arg.StartsWith("/") OrElse arg.StartsWith("-")) AndAlso Not IO.File.Exists(arg)
            If isSwitch AndAlso (arg.Substring(1).ToLower() = "u" OrElse arg.Substring(1).ToLower() = "uninstall") Then
                uninstall = True
            ElseIf isSwitch AndAlso arg.Contains("=") Then
                Dim eq As Integer = arg.IndexOf("="c)
                context.Parameters(arg.Substring(1, eq - 1)) = arg.Substring(eq + 1)
            ElseIf isSwitch Then
                context.Parameters(arg.Substring(1)) = "true"
            Else
                assemblies.Add(arg)
            End If
        Next
        If assemblies.Count = 0 Then
            Console.Error.WriteLine("Usage: InstallUtil [/u] [/KEY=VALUE ...] assembly.dll")
            Return 2
        End If

        Dim installers As New List(Of Installer)
        For Each path As String In assemblies
            For Each t As Type In Assembly.LoadFrom(IO.Path.GetFullPath(path)).GetTypes()
                Dim attr As RunInstallerAttribute = t.GetCustomAttributes(GetType(RunInstallerAttribute), False).OfType(Of RunInstallerAttribute)().FirstOrDefault()
                If t.IsSubclassOf(GetType(Installer)) AndAlso Not t.IsAbstract AndAlso attr IsNot Nothing AndAlso attr.RunInstaller Then
                    Dim inst As Installer = CType(Activator.CreateInstance(t), Installer)
                    inst.Context = context
                    installers.Add(inst)
                End If
            Next
        Next

        Dim state As New Hashtable()
        If uninstall Then
            For Each inst As Installer In installers
                Console.WriteLine("Uninstall: " & inst.GetType().FullName)
                inst.Uninstall(state)
            Next
            Console.WriteLine("The uninstall has completed.")
            Return 0
        End If

        Try
            For Each inst As Installer In installers
                Console.WriteLine("Install: " & inst.GetType().FullName)
                inst.Install(state)
            Next
        Catch ex As Exception
            Console.Error.WriteLine("Install failed, rolling back: " & ex.Message)
            For Each inst As Installer In installers
                inst.Rollback(state)
            Next
            Return 1
        End Try
        For Each inst As Installer In installers
            Console.WriteLine("Commit: " & inst.GetType().FullName)
            inst.Commit(state)
        Next
        Console.WriteLine("The install has completed.")
        Return 0
    End Function

End Module

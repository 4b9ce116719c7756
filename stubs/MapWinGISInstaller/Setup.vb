' Stands in for the MapWinGIS map control's setup program (MapWinGIS-only-v4.8SR-32bit-installer.exe) and for the
' uninstaller it leaves in the install folder (unins000.exe), both started by 004_InstallMapWinGIS's custom action.
' Run under its setup name it installs into /dir=<folder>: it copies itself there as unins000.exe and lists what it
' put there in unins000.dat. Run as unins000.exe it removes the files listed in unins000.dat from its own folder.
' Every run appends "<program> <arguments>" to setup.log in the folder it works in; that log is kept.
Module Setup

    Private Const UninstallerName As String = "unins000.exe"
    Private Const UninstallListName As String = "unins000.dat"
    Private Const LogName As String = "setup.log"

    Function Main(ByVal args As String()) As Integer
        Dim self As String = System.Reflection.Assembly.GetEntryAssembly().Location
        Dim selfName As String = Path.GetFileName(self)
        If String.Equals(selfName, UninstallerName, StringComparison.OrdinalIgnoreCase) Then
            Return Uninstall(Path.GetDirectoryName(self), selfName, args)
        End If
        Dim dirArg As String = args.FirstOrDefault(Function(a) a.StartsWith("/dir=", StringComparison.OrdinalIgnoreCase))
        If dirArg Is Nothing Then
            Console.Error.WriteLine(selfName & ": no /dir=<folder> given")
            Return 2
        End If
        Return Install(self, selfName, dirArg.Substring(5).Trim(""""c), args)
    End Function

    Private Function Install(ByVal self As String, ByVal selfName As String, ByVal dir As String, ByVal args As String()) As Integer
        Directory.CreateDirectory(dir)
        Dim uninstaller As String = Path.Combine(dir, UninstallerName)
        File.Copy(self, uninstaller, True)
        File.WriteAllLines(Path.Combine(dir, UninstallListName), {UninstallerName, UninstallListName})
        Log(dir, selfName, args)
        Return 0
    End Function

    Private Function Uninstall(ByVal dir As String, ByVal selfName As String, ByVal args As String()) As Integer
        Dim list As String = Path.Combine(dir, UninstallListName)
        If Not File.Exists(list) Then
            Console.Error.WriteLine(selfName & ": nothing installed in " & dir)
            Return 1
        End If
        For Each name As String In File.ReadAllLines(list)
            If name.Length > 0 Then File.Delete(Path.Combine(dir, name))
        Next
        Log(dir, selfName, args)
        Return 0
    End Function

    Private Sub Log(ByVal dir As String, ByVal selfName As String, ByVal args As String())
        File.AppendAllText(Path.Combine(dir, LogName), selfName & " " & String.Join(" ", args) & Environment.NewLine)
    End Sub

End Module

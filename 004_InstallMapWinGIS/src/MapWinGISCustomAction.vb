' Runs a bundled MapWinGIS setup as a custom action of a host installation, and runs the MapWinGIS
' uninstaller when the host product is removed. The installer framework calls Install, Commit,
' Rollback and Uninstall. Only Commit and Uninstall add work, each after its base call. Both
' helpers read TARGETDIR from the installer context, drop its final character and build paths
' under a MapWinGIS subfolder. They then start the external program without waiting for it, and
' report failures in message boxes instead of throwing.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO

''' <summary>
''' RunInstaller(True) lets installer tools discover this class and invoke its overrides.
''' </summary>
<RunInstaller(True)> _
Public Class MapWinGISCustomAction
    Inherits System.Configuration.Install.Installer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only on explicit disposal, not from a finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the installer
        InitializeComponent()
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)

        MyBase.Install(stateSaver)

    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)

        MyBase.Commit(savedState)
        ' Launching here, after the base commit, means the MapWinGIS setup never runs for an
        ' installation that is rolled back.
        InstallMapWinGIS()

    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)

        MyBase.Rollback(savedState)

    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)> _
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)

        MyBase.Uninstall(savedState)
        ' Runs after the base uninstall, using the same TARGETDIR-based path that was used at
        ' install time.
        UnInstallMapWinGIS()

    End Sub

    Private Sub InstallMapWinGIS()

        Try
            ' A missing TARGETDIR key yields Nothing, so the Length check throws and the error
            ' lands in the Catch below rather than in the empty-string branch.
            Dim targetDir As String = Context.Parameters("TARGETDIR")
            If targetDir.Length = 0 Then
                MsgBox("An error occured while installed MapWinGIS for the Ecological Flows Tools")
                MsgBox("TARGETDIR not set")
                Exit Sub
            End If

            ' this will most likely end with a "\", which will mess up the path.Combine below
            targetDir = targetDir.Substring(0, targetDir.Length - 1)

            ' The final character is removed whatever it is; for example, "C:\App\" becomes
            ' "C:\App", giving "C:\App\MapWinGIS".
            Dim mapWinGISInstallDir As String = Path.Combine(targetDir, "MapWinGIS")
            Dim fileName As String = Path.Combine(mapWinGISInstallDir, "MapWinGIS-only-v4.8SR-32bit-installer.exe")

            If Not File.Exists(fileName) Then
                MsgBox("An error occured while installed MapWinGIS for the Ecological Flows Tools")
                MsgBox("'" & fileName & "' does not exists")
                Exit Sub
            End If

            ' The directory is quoted so that a path with spaces reaches the setup program as one
            ' argument.
            Dim args As String = "/verysilent /dir=""" & mapWinGISInstallDir & """"

            Dim proc As Process = New Process()
            proc.StartInfo.FileName = fileName
            proc.StartInfo.Arguments = args

            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.CreateNoWindow = False

            ' Start returns at once and nothing waits for the process, so this custom action
            ' finishes while the setup may still be running.
            proc.Start()

        Catch ex As Exception
            MsgBox("An error occured while installing MapWinGIS for the Ecological Flows Tools")
            MsgBox(ex.Message)
            MsgBox(ex.StackTrace)
        End Try
    End Sub

    Private Sub UnInstallMapWinGIS()

        Try
            Dim targetDir As String = Context.Parameters("TARGETDIR")
            If targetDir.Length = 0 Then
                MsgBox("An error occured while installed MapWinGIS for the Ecological Flows Tools")
                MsgBox("TARGETDIR not set")
                Exit Sub
            End If

            ' this will most likely end with a "\", which will mess up the path.Combine below
            targetDir = targetDir.Substring(0, targetDir.Length - 1)

            Dim mapWinGISInstallDir As String = Path.Combine(targetDir, "MapWinGIS")
            ' Looks in the same folder that the install step passed through /dir.
            Dim fileName As String = Path.Combine(mapWinGISInstallDir, "unins000.exe")

            If Not File.Exists(fileName) Then
                MsgBox("An error occured while installed MapWinGIS for the Ecological Flows Tools")
                MsgBox("'" & fileName & "' does not exists")
                Exit Sub
            End If

            Dim args As String = "/verysilent"

            Dim proc As Process = New Process()
            proc.StartInfo.FileName = fileName
            proc.StartInfo.Arguments = args

            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.CreateNoWindow = False

            proc.Start()

        Catch ex As Exception
            MsgBox("An error occured while uninstalling MapWinGIS for the Ecological Flows Tools")
            MsgBox(ex.Message)
            MsgBox(ex.StackTrace)
        End Try
    End Sub

End Class

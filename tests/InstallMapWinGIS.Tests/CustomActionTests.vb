Public Class CustomActionTests

    Private Const SetupName As String = "MapWinGIS-only-v4.8SR-32bit-installer.exe"

    ' A target folder laid out as the product's setup leaves it: TARGETDIR (ending in a separator, as the
    ' installer passes it) with the map control's setup program in its MapWinGIS subfolder.
    Private Shared Function NewTarget(ByVal withSetup As Boolean) As String
        Dim target As String = Path.Combine(Path.GetTempPath(), "eft-install-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(target, "MapWinGIS"))
        If withSetup Then File.Copy(Path.Combine(AppContext.BaseDirectory, SetupName), Path.Combine(target, "MapWinGIS", SetupName))
        Return target
    End Function

    Private Shared Function NewAction(ByVal target As String) As MapWinGISCustomAction
        Dim action As New MapWinGISCustomAction()
        action.Context = New InstallContext()
        action.Context.Parameters("TARGETDIR") = target & Path.DirectorySeparatorChar
        Return action
    End Function

    ' The custom action starts the program without waiting for it: wait for its record.
    Private Shared Function WaitForLog(ByVal dir As String, ByVal lines As Integer) As String()
        Dim log As String = Path.Combine(dir, "setup.log")
        For i As Integer = 1 To 300
            If File.Exists(log) AndAlso File.ReadAllLines(log).Length >= lines Then Return File.ReadAllLines(log)
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    <Fact>
    Public Sub CommitRunsTheSetupProgramAndUninstallRunsItsUninstaller()
        Dim target As String = NewTarget(True)
        Dim dir As String = Path.Combine(target, "MapWinGIS")

        NewAction(target).Commit(New Hashtable())
        Assert.Equal({SetupName & " /verysilent /dir=" & dir}, WaitForLog(dir, 1))
        Assert.True(File.Exists(Path.Combine(dir, "unins000.exe")))

        NewAction(target).Uninstall(New Hashtable())
        Assert.Equal("unins000.exe /verysilent", WaitForLog(dir, 2).Last())
        Assert.False(File.Exists(Path.Combine(dir, "unins000.exe")))
        Directory.Delete(target, True)
    End Sub

    <Fact>
    Public Sub CommitWithoutTheSetupProgramReportsItMissing()
        Dim target As String = NewTarget(False)
        Dim shown As New List(Of String)
        ' MsgBox blocks until closed: a timer on this thread ticks inside its modal loop and closes each box.
        Dim closer As New Timer() With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                        shown.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        NewAction(target).Commit(New Hashtable())
        closer.Stop()

        Assert.Equal(2, shown.Count)
        Assert.Equal("'" & Path.Combine(target, "MapWinGIS", SetupName) & "' does not exists", shown(1))
        Assert.False(File.Exists(Path.Combine(target, "MapWinGIS", "setup.log")))
        Directory.Delete(target, True)
    End Sub

End Class

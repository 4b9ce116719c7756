' Stands in for Windows Explorer started as "explorer.exe <folder>": a window titled with the
' folder that lists its files (name, size, last change), newest first.
Public Module Program

    Public Sub Main(ByVal args() As String)
        Dim sFolder As String = If(args.Length > 0, String.Join(" ", args).Trim(""""c), Environment.CurrentDirectory)
        Dim lv As New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
        lv.Columns.Add("Name", 420)
        lv.Columns.Add("Size", 90, HorizontalAlignment.Right)
        lv.Columns.Add("Modified", 150)
        If Directory.Exists(sFolder) Then
            For Each fi As FileInfo In New DirectoryInfo(sFolder).GetFiles().OrderByDescending(Function(x) x.LastWriteTime)
                Dim item As New ListViewItem(fi.Name)
                item.SubItems.Add(fi.Length.ToString("N0"))
                item.SubItems.Add(fi.LastWriteTime.ToString("yyyy-MM-dd HH:mm"))
                lv.Items.Add(item)
            Next
        End If
        Dim f As New Form() With {.Text = sFolder, .Width = 700, .Height = 400}
        f.Controls.Add(lv)
        Application.Run(f)
    End Sub

End Module

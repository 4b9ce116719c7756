''' <summary>
''' Help > About: the program's name, version, copyright and description, from the assembly
''' information.
''' </summary>
Public Class AboutBox

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sTitle As String = My.Application.Info.Title
        If String.IsNullOrEmpty(sTitle) Then sTitle = My.Application.Info.AssemblyName
        Me.Text = "About " & sTitle
        lblProductName.Text = My.Resources.S_UI_APPNAME_LONG & " (" & My.Application.Info.ProductName & ")"
        lblVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        lblCopyright.Text = My.Application.Info.Copyright
        txtDescription.Text = My.Application.Info.Description
    End Sub

End Class

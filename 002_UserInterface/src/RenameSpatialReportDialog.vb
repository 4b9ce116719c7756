' Lets the user edit a spatial report name; OK closes the dialog with the trimmed text left in the
' box, and Cancel closes it with Cancel.
Option Explicit On
Option Strict On

Public Class RenameSpatialReportDialog

    Private m_sOldName As String

    Public Sub Initialize(ByVal sCurrentName As String)
        m_sOldName = sCurrentName
        txtReportName.Text = sCurrentName
    End Sub

    Private Sub OnOKButtonClicked()
        ' Writing the trimmed value back means anything reading the box after OK sees the name
        ' without surrounding spaces; no other check is made.
        txtReportName.Text = txtReportName.Text.Trim()

        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnCancelButtonClicked()
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOKButtonClicked()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelButtonClicked()
    End Sub
End Class

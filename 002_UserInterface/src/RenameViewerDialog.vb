' Lets the user rename a viewer, trimming the name and refusing one that another viewer in the
' document already uses. Initialize must run first, because the OK handler checks against the
' starting name and document it records. Callers read ViewerName once the dialog returns OK.
Imports System.Windows.Forms

Public Class RenameViewerDialog

    ''' <summary>
    ''' Starting name, kept so an unchanged name skips the duplicate check.
    ''' </summary>
    Private m_sOldName As String

    Private m_Document As EFTDocument

    Public Sub Initialize(ByVal sCurrentName As String, ByVal Document As EFTDocument)
        m_sOldName = sCurrentName
        txtViewerName.Text = sCurrentName
        Me.m_Document = Document
    End Sub

    Public ReadOnly Property ViewerName() As String
        Get
            Return txtViewerName.Text
        End Get
    End Property

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return m_Document
        End Get
    End Property

    Private Sub OnOKButtonClicked()
        txtViewerName.Text = txtViewerName.Text.Trim()

        ' The comparison ignores case, so renaming "Sales" to "sales" counts as unchanged and is
        ' not flagged as clashing with its own name.
        If String.Compare(txtViewerName.Text, m_sOldName, True) <> 0 Then
            If Document.ViewerNameExists(txtViewerName.Text) Then
                UIUtils.ShowMessageBox(My.Resources.S_UI_VIEWER_NAME_EXISTS, _
                               MsgBoxStyle.OkOnly)
                ' Returning here leaves the dialog open with no result set, so the user can edit
                ' the name again.
                Return
            End If
        End If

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

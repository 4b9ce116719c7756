''' <summary>
''' Asks for a new reviewer's name and contact details. OK needs a first and a last name that no
''' user in the table given to Initialize already has.
''' </summary>
Public Class NewReviewerForm

    Private m_dtUsers As DataTable

    ''' <summary>Users as spUIGetUsers returns them (FirstName and LastName are read).</summary>
    Public Sub Initialize(ByVal users As DataTable)
        m_dtUsers = users
    End Sub

    Private Function InputIsValid() As Boolean
        Dim sFirst As String = TextBoxFirstName.Text.Trim()
        Dim sLast As String = TextBoxLastName.Text.Trim()
        If sFirst.Length = 0 OrElse sLast.Length = 0 Then
            UIUtils.ShowMessageBox("Please enter the reviewer's first and last name.", MsgBoxStyle.OkOnly)
            Return False
        End If
        If m_dtUsers IsNot Nothing Then
            For Each row As DataRow In m_dtUsers.Rows
                If String.Compare(row("FirstName").ToString().Trim(), sFirst, True) = 0 AndAlso _
                   String.Compare(row("LastName").ToString().Trim(), sLast, True) = 0 Then
                    UIUtils.ShowMessageBox("A reviewer with this name already exists.", MsgBoxStyle.OkOnly)
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If InputIsValid() Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class

''' <summary>
''' Modal review dialog. ButtonOK has no DialogResult of its own, so OK closes the form only after
''' the subject check passes. Enter goes through the same check because ButtonOK is the
''' AcceptButton.
''' </summary>
Public Class DataReviewForm

#Region "Private Methods"

    ''' <summary>
    ''' Handle the Data Review Form Loading event
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnDataReviewFormLoading()
        ' Disable subject validation on the review control
        Me.DataReviewControlMain.ValidateSubject = False
        ' Remove the border on the edit control
        Me.DataReviewControlMain.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' Handle the OK button clicked event
    ''' </summary>
    ''' <remarks>We need to make sure a subject has been entered</remarks>
    Private Sub OnOKButtonClicked()
        ' Trimmed first, so a subject of only spaces counts as blank.
        Dim strSubject As String = Me.DataReviewControlMain.TextBoxSubject.Text.Trim()
        If String.IsNullOrEmpty(strSubject) Then
            UIUtils.ShowMessageBox("You must enter a subject.", MsgBoxStyle.OkOnly)
            ' Returning leaves DialogResult unset, so the dialog stays open for the user to enter
            ' a subject.
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handle the Data Review Form Shown event
    ''' </summary>
    ''' <remarks>We need to set focus to the subject.</remarks>
    Private Sub OnDataReviewFormShown()
        ' Set focus to the subject
        Me.DataReviewControlMain.TextBoxSubject.Focus()
    End Sub

    ''' <summary>
    ''' Handle Cancel Button Click event
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnCancelButtonClicked()
        ' Set dialog result to cancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' Close this form
        Me.Close()
    End Sub


    ''' <summary>
    ''' Hide the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.OnCancelButtonClicked()
    End Sub

    ''' <summary>
    ''' Hide the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.OnOKButtonClicked()
    End Sub

    ''' <summary>
    ''' Handle the Form Load event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataReviewForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.OnDataReviewFormLoading()
    End Sub

    ''' <summary>
    '''  Handle the Form Shown event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DataReviewForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Focus is set on Shown rather than Load because a control cannot take focus before its
        ' form is visible.
        Me.OnDataReviewFormShown()
    End Sub
#End Region


End Class

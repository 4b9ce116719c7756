''' <summary>
''' Shows a grid of candidate reports with a checkbox column and lets the user pick which ones to
''' keep before confirming. A caller builds rows with CreateReportPreviewDataTable, passes them to
''' Initialize, then reads DialogResult after the dialog closes. Continue sets OK only when the
''' number of checked rows is between one and the configured maximum. Context menu items set the
''' checkbox either on every row or only on selected rows. Both paths share the XLReportSelected
''' column name with the table schema.
''' </summary>
Public Class ReportsPreviewDialog

    Public Sub Initialize(ByVal dtReports As DataTable)
        ' The wait state is turned on only for the length of the grid load and cleared right after
        ' it.
        InternalGlobals.g_AppState.SetWaitState(True)
        ReportsPreviewDataGrid.InitializePreviewGrid(dtReports)
        InternalGlobals.g_AppState.SetWaitState(False)
    End Sub

    Public Shared Function CreateReportPreviewDataTable() As DataTable
        Dim DT As New DataTable
        ' These column names must match the cell names read by GetNumReportsChecked and the check
        ' helpers. XLReportSelected is the Boolean checkbox column.
        DT.Columns.Add(New DataColumn("XLReportSelected", GetType(Boolean)))
        DT.Columns.Add(New DataColumn("RunID", GetType(Integer)))
        DT.Columns.Add(New DataColumn("ScenarioID", GetType(Integer)))
        DT.Columns.Add(New DataColumn("XLReportTypeID", GetType(Integer)))
        DT.Columns.Add(New DataColumn("XLReportID", GetType(Integer)))
        DT.Columns.Add(New DataColumn("IndicatorID", GetType(Integer)))
        DT.Columns.Add(New DataColumn("ScenarioName", GetType(String)))
        DT.Columns.Add(New DataColumn("XLReportName", GetType(String)))
        DT.Columns.Add(New DataColumn("XLReportTypeName", GetType(String)))
        DT.Columns.Add(New DataColumn("IndicatorName", GetType(String)))
        DT.Columns.Add(New DataColumn("YearStart", GetType(String)))
        DT.Columns.Add(New DataColumn("YearEnd", GetType(String)))
        Return DT
    End Function

    Private Sub OnContinueButtonClicked()
        Dim numChecked As Integer = GetNumReportsChecked()

        ' With MaxReportsAllowed at 10, checking 11 rows shows the too-many message and keeps the
        ' dialog open. Checking 0 rows shows the must-select message. Checking 1 to 10 closes with
        ' OK.
        If numChecked > My.Settings.MaxReportsAllowed Then
            Dim msg As String = String.Format(My.Resources.S_TOO_MANY_REPORTS, My.Settings.MaxReportsAllowed)
            UIUtils.ShowMessageBox(msg, MsgBoxStyle.OkOnly)
            Return
        ElseIf numChecked = 0 Then
            Dim msg As String = My.Resources.S_UI_MUST_SELECT_ONE_REPORT
            UIUtils.ShowMessageBox(msg, MsgBoxStyle.OkOnly)
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub OnCancelButtonClicked()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function GetNumReportsChecked() As Integer
        Dim numChecked As Integer = 0

        ' Counts across every grid row, not only the selected ones.
        For Each row As DataGridViewRow In ReportsPreviewDataGrid.Rows
            Dim bChecked As Boolean = CType(row.Cells("XLReportSelected").Value, Boolean)
            If bChecked = True Then numChecked += 1
        Next

        Return numChecked
    End Function

    Private Sub CheckAllCheckboxes(ByVal bChecked As Boolean)
        For Each row As DataGridViewRow In ReportsPreviewDataGrid.Rows
            row.Cells("XLReportSelected").Value = bChecked
        Next
        ' Validate runs once, after all rows have been set, rather than once per row.
        Validate()
    End Sub

    Private Sub CheckSelectedCheckboxes(ByVal bChecked As Boolean)
        ' SelectedRows holds only rows that are selected in full, so single selected cells leave
        ' their rows unchanged.
        For Each row As DataGridViewRow In ReportsPreviewDataGrid.SelectedRows
            row.Cells("XLReportSelected").Value = bChecked
        Next
        Validate()
    End Sub

    Private Sub CtxMenuCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckAll.Click
        CheckAllCheckboxes(True)
    End Sub

    Private Sub CtxMenuCheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckSelected.Click
        CheckSelectedCheckboxes(True)
    End Sub

    Private Sub CtxMenuUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuUncheckAll.Click
        CheckAllCheckboxes(False)
    End Sub

    Private Sub CtxMenuUncheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuUncheckSelected.Click
        CheckSelectedCheckboxes(False)
    End Sub

    ''' <summary>
    ''' Both button handlers only delegate to the On methods, which hold the logic.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        OnContinueButtonClicked()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelButtonClicked()
    End Sub
End Class

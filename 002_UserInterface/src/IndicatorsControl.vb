' Shows indicators in a grid with a checkbox column, lets the user check them by hand or by the
' runs checked in a linked RunsControl, and tracks whether anything was edited. Initialize must
' run first: it stores the document and runs control and fills the grid. Cell edits mark both this
' control and the document as changed, but only after OnParentFormShown sets the loaded flag, so
' values written while the grid is being filled are not counted. Grid rows are matched to a run by
' looking up their IndicatorID in the rows of g_AppState.ScenarioDetails that carry that RunID.
Imports RunController

Public Class IndicatorsControl

#Region "Member variables"

    Private m_HasChanges As Boolean = False
    ''' <summary>
    ''' Stays False until OnParentFormShown, which keeps early cell changes from being reported as
    ''' user edits.
    ''' </summary>
    Private m_IsLoaded As Boolean = False
    Private m_EFTDocument As EFTDocument
    Private m_RunsControl As RunsControl

#End Region

#Region "Constructor"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Public interface"

    ''' <summary>
    ''' The document and runs control stay Nothing until this runs, and later methods use them
    ''' without checks, so call it before the parent form is shown or a context menu opens.
    ''' </summary>
    Public Sub Initialize(ByVal dtIndicators As DataTable, _
                          ByVal Document As EFTDocument, _
                          ByVal RunsCtrl As RunsControl)
        m_EFTDocument = Document
        m_RunsControl = RunsCtrl

        Me.IndicatorsDataGrid.InitializeIndicatorsGrid(dtIndicators)
    End Sub

    ' Property used to see if we have any changes
    Public Property HasChanges() As Boolean
        Get
            Return m_HasChanges
        End Get
        Set(ByVal value As Boolean)
            m_HasChanges = value
        End Set
    End Property

    ''' <summary>
    ''' Greys out and locks the rows that do not belong to the run. For example, if run 5 has detail
    ''' rows for indicators 10 and 12, only grid rows 10 and 12 stay editable. If the run has no
    ''' detail rows, every row is locked.
    ''' </summary>
    Public Sub HighlightIndicatorsForRunID(ByVal runID As Integer)
        ' Get the scenario details
        Dim strFilter As String = String.Format("RunID={0}", runID)
        ' For runID 5 the filter is "RunID=5". CurrentRows leaves out deleted detail rows.
        Dim dvScenarioDetails As New DataView(g_AppState.ScenarioDetails, strFilter, Nothing, DataViewRowState.CurrentRows)

        Dim dgrIndicator As DataGridViewRow
        For Each dgrIndicator In Me.IndicatorsDataGrid.Rows
            If IsIndicatorForScenario(dvScenarioDetails, dgrIndicator) Then
                dgrIndicator.DefaultCellStyle.ForeColor = COLOR_ENABLED_GRID_CELL
                dgrIndicator.ReadOnly = False
            Else
                dgrIndicator.DefaultCellStyle.ForeColor = COLOR_DISABLED_GRID_CELL
                dgrIndicator.ReadOnly = True
            End If
        Next
    End Sub

    Public Sub OnParentFormShown()
        m_IsLoaded = True
    End Sub

    Private Sub OnCellValueChanged()
        ' Before loading, edits change neither flag, so initial grid population leaves the
        ' document clean.
        If m_IsLoaded Then
            HasChanges = True
            m_EFTDocument.HasChanges = True
        End If
    End Sub

    Public Sub CheckAllCheckboxes(ByVal bChecked As Boolean)
        For Each dgvRow As DataGridViewRow In Me.IndicatorsDataGrid.Rows
            ' Each assignment raises CellValueChanged, so once loaded this marks the control and
            ' document as changed even when a value is unchanged.
            dgvRow.Cells("IndicatorSelected").Value = bChecked
        Next

        ' Raise the validate event to assure that the datasource is updated
        Me.Validate()
    End Sub

#End Region

#Region "Private methods"

    Private Sub CheckSelectedCheckboxes(ByVal bChecked As Boolean)
        For Each dgvRow As DataGridViewRow In Me.IndicatorsDataGrid.SelectedRows
            dgvRow.Cells("IndicatorSelected").Value = bChecked
        Next

        ' Raise the validate event to assure that the datasource is updated
        Me.Validate()
    End Sub

    ''' <summary>
    ''' Clearing every box first means the result is exactly the union of the indicators of all
    ''' checked runs. An indicator is checked if any checked run uses it.
    ''' </summary>
    Private Sub CheckRelevantCheckBoxes()

        ' First uncheck all indicators
        Me.CheckAllCheckboxes(False)

        ' Get every run that is checked
        For Each dgvRow As DataGridViewRow In m_RunsControl.DataGrid.Rows
            If CBool(dgvRow.Cells(m_RunsControl.SelectedColumnName).Value) = True Then
                ' Process only checked runs
                Dim currentRunID As Integer = CInt(dgvRow.Cells(m_RunsControl.RunIDColumnName).Value)
                Dim strFilter As String = String.Format("RunID={0}", currentRunID)
                Dim dvScenarioDetails As New DataView(g_AppState.ScenarioDetails, strFilter, Nothing, DataViewRowState.CurrentRows)

                Dim dgrIndicator As DataGridViewRow
                ' Rows are only ever set to True here, so an indicator that matches an earlier run
                ' stays checked.
                For Each dgrIndicator In Me.IndicatorsDataGrid.Rows
                    If IsIndicatorForScenario(dvScenarioDetails, dgrIndicator) Then
                        dgrIndicator.Cells("IndicatorSelected").Value = True
                    End If
                Next
            End If
        Next


        ' Find the first checked field and scroll to it
        For Each dgvRow As DataGridViewRow In Me.IndicatorsDataGrid.Rows
            If CBool(dgvRow.Cells("IndicatorSelected").Value) = True Then
                Me.IndicatorsDataGrid.FirstDisplayedScrollingRowIndex = dgvRow.Index
                Exit For
            End If
        Next
    End Sub

    Private Sub OnShowIndicatorID()
        ' Flips the column's visibility and mirrors the new state in the menu item's check mark.
        Me.IndicatorsDataGrid.Columns("IndicatorID").Visible = Not (Me.IndicatorsDataGrid.Columns("IndicatorID").Visible)
        Me.CtxMenuShowIndicatorID.Checked = Me.IndicatorsDataGrid.Columns("IndicatorID").Visible
    End Sub

    Private Sub OnShowEcoRegionName()
        ' This column is toggled by the menu item named CtxMenuShowRunTypeDescription.
        Me.IndicatorsDataGrid.Columns("EcoRegionDisplayName").Visible = Not (Me.IndicatorsDataGrid.Columns("EcoRegionDisplayName").Visible)
        Me.CtxMenuShowRunTypeDescription.Checked = Me.IndicatorsDataGrid.Columns("EcoRegionDisplayName").Visible
    End Sub

    Private Sub OnCtxMenuOpening()
        ' The state is re-evaluated on every opening, so "check relevant" is offered only while at
        ' least one run is checked.
        Me.CtxMenuItemCheckRelevant.Enabled = m_RunsControl.AtLeastOneScenarioChecked
    End Sub

    ''' <summary>
    ''' Scans the filtered details linearly for each grid row, so highlighting costs grid rows times
    ''' detail rows. An empty view returns False.
    ''' </summary>
    Private Function IsIndicatorForScenario(ByVal dvInd As DataView, ByVal dgvRow As DataGridViewRow) As Boolean
        For Each drowInd As DataRowView In dvInd
            Dim drow As DataRow = drowInd.Row
            ' Get the related indicator id
            Dim rowIndicatorID As Integer = CInt(drow("IndicatorID"))
            Dim indicatorId As Integer = CInt(dgvRow.Cells("IndicatorID").Value)

            If rowIndicatorID = indicatorId Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

#Region "Event sinks"

    Private Sub IndicatorsGrid_CellValueChanged(ByVal sender As Object, _
                                                ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles IndicatorsDataGrid.CellValueChanged
        OnCellValueChanged()
    End Sub

    Private Sub CtxMenuCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckAll.Click
        Me.CheckAllCheckboxes(True)
    End Sub

    Private Sub CtxMenuCheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckSelected.Click
        Me.CheckSelectedCheckboxes(True)
    End Sub

    Private Sub CtxMenuUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuUncheckAll.Click
        Me.CheckAllCheckboxes(False)
    End Sub

    Private Sub CtxMenuUncheckSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuUncheckSelected.Click
        Me.CheckSelectedCheckboxes(False)
    End Sub

    Private Sub CtxMenuShowIndicatorID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuShowIndicatorID.Click
        OnShowIndicatorID()
    End Sub

    Private Sub CtxMenuShowRunTypeDescription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuShowRunTypeDescription.Click
        OnShowEcoRegionName()
    End Sub

    Private Sub CtxMenuItemCheckRelevant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemCheckRelevant.Click
        Me.CheckRelevantCheckBoxes()
    End Sub

    Private Sub IndicatorsCtxMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IndicatorsCtxMenu.Opening
        OnCtxMenuOpening()
    End Sub

#End Region

End Class

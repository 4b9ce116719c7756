Imports EFTRunController

Public Class RunsControl

    Private m_Document As EFTDocument
    Private m_UCYearsCtrl As YearsControl
    Private m_UCIndicators As IndicatorsControl

    ''' <summary>
    ''' Stores the companion panels and document before binding. Until OnParentFormShown sets
    ''' m_bLoaded, the grid handlers ignore events, so loading the rows neither marks changes nor
    ''' highlights.
    ''' </summary>
    Public Sub Initialize(ByVal dtRuns As DataTable, ByVal YearsCtrl As YearsControl, ByVal IndicatorsCtrl As IndicatorsControl, ByVal Document As EFTDocument)

        m_Document = Document
        m_UCYearsCtrl = YearsCtrl
        m_UCIndicators = IndicatorsCtrl

        Me.RunsDataGrid.InitializeScenariosGrid(dtRuns)

    End Sub
    ''' <summary>
    ''' Keeps track of whether the document has changed due to user modifications.
    ''' </summary>
    Private m_bHasChanges As Boolean = False
    Public Property HasChanges() As Boolean
        Get
            Return m_bHasChanges
        End Get
        Set(ByVal value As Boolean)
            m_bHasChanges = value
        End Set
    End Property

    Private m_bLoaded As Boolean = False
    ''' <summary>
    ''' Returns the DataGridView control for external manipulation.
    ''' </summary>
    Public ReadOnly Property DataGrid() As DataGridView

        Get
            Return Me.RunsDataGrid
        End Get

    End Property

    ''' <summary>
    ''' Returns the name of the column in the DataGridView
    ''' that has the control boxes for selecting runs.
    ''' </summary>
    Public ReadOnly Property SelectedColumnName() As String

        Get
            ' These names must match the designer column Name values, since this class looks cells
            ' up by those strings.
            Return "RunSelected"
        End Get

    End Property

    ''' <summary>
    ''' Returns the name of the column in the DataGridView
    ''' that has the year minimum.
    ''' </summary>
    Public ReadOnly Property YearMinColumnName() As String

        Get
            Return "YearMin"
        End Get

    End Property

    ''' <summary>
    ''' Returns the name of the column in the DataGridView
    ''' that has the year maximum.
    ''' </summary>
    Public ReadOnly Property YearMaxColumnName() As String

        Get
            Return "YearMax"
        End Get

    End Property

    ''' <summary>
    ''' Returns the name of the column in the DataGridView
    ''' that has the RunID.
    ''' </summary>
    Public ReadOnly Property RunIDColumnName() As String

        Get
            Return "RunID"
        End Get

    End Property

    ''' <summary>
    ''' Validate commits a pending checkbox edit first, so a box the user just clicked is counted.
    ''' </summary>
    Public ReadOnly Property AtLeastOneScenarioChecked() As Boolean

        Get
            'End Edit on datagrid if it is in edit mode
            Me.Validate()
            Dim row As DataGridViewRow
            For Each row In Me.RunsDataGrid.Rows
                If row.Cells("RunSelected").Value Then
                    Return True
                End If
            Next

            Return False
        End Get

    End Property

    Public ReadOnly Property AnyRunSelected() As Boolean

        Get
            Dim bAny As Boolean = False
            ' MultiSelect is False, so at most one row can be selected and a count of 1 means a
            ' run is selected.
            If Me.RunsDataGrid.SelectedRows.Count = 1 Then
                bAny = True
            End If
            Return bAny
        End Get

    End Property

    ''' <summary>
    ''' Callers must check AnyRunSelected first. With no selected row, SelectedRows(0) throws.
    ''' </summary>
    Public ReadOnly Property SelectedRunID() As Integer

        Get
            Dim iRunID As Integer
            iRunID = Me.RunsDataGrid.SelectedRows(0).Cells("RunID").Value
            Return iRunID
        End Get

    End Property

    Public ReadOnly Property SelectedScenarioID() As Integer

        Get
            Dim iScenarioID As Integer
            iScenarioID = Me.RunsDataGrid.SelectedRows(0).Cells("ScenarioID").Value
            Return iScenarioID
        End Get

    End Property

    ''' <summary>
    ''' Called by the layout form when it has shown the form, but before
    ''' it is fully rendered to screen. This gives an opportunity for
    ''' initial state changes to the table - highlighting, etc.
    ''' </summary>
    Public Sub OnParentFormShown()

        'Let EFT respond to grid row changes for highlighting
        m_bLoaded = True

        'Get initial state of selected row - this filters down
        'to other table highlighting, etc.
        OnGridSelectionChanged()

    End Sub

    Private Sub OnCellValueChanged()

        ' Value changes before the parent form is shown come from loading, not from the user, so
        ' they do not mark the document dirty.
        If (m_bLoaded) Then
            Me.HasChanges = True
            ' Both the control and the document flag are set here. Nothing in this class clears
            ' them.
            m_Document.HasChanges = True
        End If

    End Sub

    Public Sub CheckAllCheckboxes(ByVal bChecked As Boolean)

        Dim row As DataGridViewRow
        For Each row In Me.RunsDataGrid.Rows
            ' Each assignment raises CellValueChanged, so Check All or Uncheck All after loading
            ' marks the document as changed.
            row.Cells("RunSelected").Value = bChecked
        Next

        'End Edit on datagrid if it is in edit mode
        Me.Validate()

    End Sub

    Private Sub CheckSelectedCheckboxes(ByVal bChecked As Boolean)

        Dim row As DataGridViewRow
        For Each row In Me.RunsDataGrid.SelectedRows
            row.Cells("RunSelected").Value = bChecked
        Next

        'Don't call EndEdit, because in DataGrid fix for selection beyond mode,
        'EndEdit will uncheck a checkbox when the control leaves edit mode.
        Me.Validate()

    End Sub


    Private Sub ShowScenarioDetails()

        g_AppState.MainWindow.OnShowScenarioDetails()

    End Sub

    Private Sub OnShowRunID()

        ' The menu check is read back from the column, so the menu item and column visibility stay
        ' in step. Both start hidden and unchecked.
        Me.RunsDataGrid.Columns("RunID").Visible = Not Me.RunsDataGrid.Columns("RunID").Visible
        Me.CtxMenuShowRunID.Checked = Me.RunsDataGrid.Columns("RunID").Visible

    End Sub

    Private Sub OnShowScenarioID()

        Me.RunsDataGrid.Columns("ScenarioID").Visible = Not Me.RunsDataGrid.Columns("ScenarioID").Visible
        Me.CtxMenuShowScenarioID.Checked = Me.RunsDataGrid.Columns("ScenarioID").Visible

    End Sub

    Private Sub OnShowEcoRegionDescription()

        ' The "Show Eco Region" item toggles only the name column. EcoRegionDisplayID always stays
        ' hidden.
        Me.RunsDataGrid.Columns("EcoRegionDisplayName").Visible = Not Me.RunsDataGrid.Columns("EcoRegionDisplayName").Visible
        Me.CtxMenuShowRunTypeDesc.Checked = Me.RunsDataGrid.Columns("EcoRegionDisplayName").Visible

    End Sub

    Private Sub OnGridSelectionChanged()

        ' OnParentFormShown calls this once after setting m_bLoaded, so the first highlight
        ' happens there.
        If (Not m_bLoaded) Then
            Return
        End If

        ' With no selection, the panels keep their previous highlights.
        If (Me.RunsDataGrid.SelectedRows.Count = 0) Then
            Return
        End If

        Dim currentRow As DataGridViewRow
        Dim iYearMin, iYearMax, iRunID As Integer
        currentRow = Me.RunsDataGrid.SelectedRows(0)

        'Update the highlights in the timeline control for the selected scenario
        iYearMin = currentRow.Cells("YearMin").Value
        ' YearMin, YearMax and RunID are hidden columns, but they are still bound and hold the
        ' row's values.
        iYearMax = currentRow.Cells("YearMax").Value
        iRunID = currentRow.Cells("RunID").Value

        m_UCYearsCtrl.HighlightYearRange(iYearMin, iYearMax)
        m_UCIndicators.HighlightIndicatorsForRunID(iRunID)

    End Sub

    Private Sub ScenariosDataGrid_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles RunsDataGrid.CellValueChanged

        OnCellValueChanged()

    End Sub

    Private Sub CtxMenuCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckAll.Click

        CheckAllCheckboxes(True)

    End Sub

    Private Sub CtxMenuUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CtxMenuUncheckAll.Click

        CheckAllCheckboxes(False)

    End Sub

    Private Sub CtxMenuScenarioDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuScenarioDetails.Click

        ShowScenarioDetails()

    End Sub

    Private Sub CtxMenuShowRunID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuShowRunID.Click

        OnShowRunID()

    End Sub

    Private Sub CtxMenuShowScenarioID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuShowScenarioID.Click

        OnShowScenarioID()

    End Sub

    Private Sub CtxMenuShowRunTypeDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuShowRunTypeDesc.Click

        OnShowEcoRegionDescription()

    End Sub

    Private Sub RunsDataGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RunsDataGrid.SelectionChanged

        OnGridSelectionChanged()

    End Sub

    Private Sub RunsDataGrid_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles RunsDataGrid.CellMouseDoubleClick

        ShowScenarioDetails()

    End Sub

End Class

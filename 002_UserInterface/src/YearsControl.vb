' Shows a grid of years with checkboxes and lets the user tick years individually, all at once, by
' current row selection, or by the year spans of scenarios checked in a linked runs control.
' Initialize must run first: it binds the grid to the dates table and stores the runs control and
' document that the context-menu actions and change tracking rely on. Once the parent form calls
' OnParentFormShown, every cell edit flags both this control and the document as changed. The year
' grid class binds a table's default view.
Imports System.ComponentModel

''' <summary>
''' Pairs an integer key with a display name for list controls.
''' </summary>
Friend Class ValueNameComboItem
    Public m_ID As Integer
    Public m_Name As String

    Public Sub New(ByVal ID As Integer, ByVal Name As String)
        m_ID = ID
        m_Name = Name
    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return m_ID
        End Get
    End Property

    Private ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' List controls show the name, while the ID property gives back the key.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_Name
    End Function

End Class

Public Class YearsControl
    Private m_UCRunsCtrl As RunsControl

    Private m_HasChanges As Boolean = False
    ''' <summary>
    ''' Stays False until OnParentFormShown, so edits made while the grid is still being filled are
    ''' not counted as user changes.
    ''' </summary>
    Private m_IsLoaded As Boolean = False
    Private m_Document As EFTDocument

    Public Property HasChanges() As Boolean
        Get
            Return m_HasChanges
        End Get
        Set(ByVal bValue As Boolean)
            m_HasChanges = bValue
        End Set
    End Property

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return m_Document
        End Get
    End Property

    ''' <summary>
    ''' Must be called before the context menu is used, because Check Relevant and the menu's
    ''' enabling logic read the stored runs control.
    ''' </summary>
    Public Sub Initialize(ByVal dtDates As DataTable, ByVal UCRunsCtrl As RunsControl, ByVal Document As EFTDocument)
        YearsDataGrid.InitializeDatesGrid(dtDates)
        m_UCRunsCtrl = UCRunsCtrl
        m_Document = Document
    End Sub

    Public Sub OnParentFormShown()
        'Wait until the grid is completely built before tracking changes in it.
        m_IsLoaded = True
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive: a range of 2000 to 2002 sets the rows for 2000, 2001 and 2002.
    ''' Rows outside the range keep their current check value.
    ''' </summary>
    Public Sub SelectDateRange(ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bSelected As Boolean)
        Dim yRow As DataGridViewRow
        Dim nYearValue As Integer

        For Each yRow In YearsDataGrid.Rows
            nYearValue = yRow.Cells("YearValue").Value
            If (nYearValue >= nYearStart) And (nYearValue <= nYearEnd) Then
                yRow.Cells("YearSelected").Value = bSelected
            End If
        Next

        Me.Validate()
    End Sub

    ''' <summary>
    ''' Only changes the look and editability of rows; check values are left as they are, so greyed
    ''' rows can still be checked if they were checked before.
    ''' </summary>
    Public Sub HighlightYearRange(ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim yRow As DataGridViewRow
        Dim nYearValue As Integer

        For Each yRow In YearsDataGrid.Rows
            nYearValue = yRow.Cells("YearValue").Value
            If (nYearValue >= nYearStart) And (nYearValue <= nYearEnd) Then
                yRow.DefaultCellStyle.ForeColor = Color.Black
                yRow.ReadOnly = False
            Else
                yRow.DefaultCellStyle.ForeColor = Color.LightGray
                yRow.ReadOnly = True
            End If
        Next
    End Sub

    Public Sub CheckAllCheckboxes(ByVal bChecked As Boolean)
        Dim yRow As DataGridViewRow

        For Each yRow In YearsDataGrid.Rows
            yRow.Cells("YearSelected").Value = bChecked
        Next

        Me.Validate()
    End Sub

    Private Sub CheckSelectedCheckboxes(ByVal bChecked As Boolean)
        Dim yRow As DataGridViewRow

        For Each yRow In YearsDataGrid.SelectedRows
            yRow.Cells("YearSelected").Value = bChecked
        Next

        Me.Validate()
    End Sub

    ''' <summary>
    ''' Clears every year first, then checks the union of the spans of all checked scenarios, e.g.
    ''' spans 2000-2002 and 2010-2011 leave exactly those five years checked.
    ''' </summary>
    Private Sub OnCheckRelevant()
        Dim nYearMax As Integer
        Dim nYearMin As Integer
        Dim yRow As DataGridViewRow

        CheckAllCheckboxes(False)
        For Each yRow In m_UCRunsCtrl.DataGrid.Rows
            If yRow.Cells(m_UCRunsCtrl.SelectedColumnName).Value Then
                nYearMin = yRow.Cells(m_UCRunsCtrl.YearMinColumnName).Value
                nYearMax = yRow.Cells(m_UCRunsCtrl.YearMaxColumnName).Value
                SelectDateRange(nYearMin, nYearMax, True)
            End If
        Next

        ' Scrolls so that the first checked year is the top visible row; if no year ended up
        ' checked, the scroll position stays unchanged.
        For Each yRow In YearsDataGrid.Rows
            If yRow.Cells("YearSelected").Value Then
                YearsDataGrid.FirstDisplayedScrollingRowIndex = yRow.Index
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Any cell edit marks both this control and the owning document as changed.
    ''' </summary>
    Private Sub OnCellValueChanged()
        If m_IsLoaded Then
            HasChanges = True
            Document.HasChanges = True
        End If
    End Sub

#Region "Context Menu"

    ''' <summary>
    ''' Check Relevant is enabled only when at least one scenario is checked, since otherwise it
    ''' would just clear every year.
    ''' </summary>
    Private Sub OnCtxMenuOpening()
        CtxMenuCheckRelevant.Enabled = m_UCRunsCtrl.AtLeastOneScenarioChecked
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

    Private Sub DatesGrid_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles YearsDataGrid.CellValueChanged
        OnCellValueChanged()
    End Sub

    Private Sub CtxMenuCheckRelevant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuCheckRelevant.Click
        OnCheckRelevant()
    End Sub

#End Region

    Private Sub DatesCtxMenu_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles CtxMenuYears.Opening
        OnCtxMenuOpening()
    End Sub
End Class

Friend Class YearsDataGrid
    Inherits RowSelectDataGrid

    ''' <summary>
    ''' Binds to the table's default view, so rows follow that view's current sort and filter.
    ''' </summary>
    Public Sub InitializeDatesGrid(ByVal dtDates As DataTable)
        InitializeDoubleBufferedGrid()
        DataSource = dtDates.DefaultView()
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
    End Sub
End Class

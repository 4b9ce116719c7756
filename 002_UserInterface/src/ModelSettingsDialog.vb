''' <summary>
''' Gathers settings for a model run: which focal-species performance indicators to include and
''' which kinds of input data to leave out. On load, the indicator grid is filled from the
''' application's indicators. Each data checkbox updates the excluded-data list as soon as its state
''' changes. Clicking OK then copies the IDs of the selected grid rows into the included list, and
''' callers read both lists through the properties.
''' </summary>
Public Class ModelSettingsDialog

    Private m_lIncludedPMs As New List(Of Integer)
    Public Property IncludedPMs() As List(Of Integer)
        Get
            Return m_lIncludedPMs
        End Get
        Set(ByVal value As List(Of Integer))
            m_lIncludedPMs = value
        End Set
    End Property

    Private m_lExcludedData As New List(Of RunController.RunController.enumData)
    Public Property ExcludedData() As List(Of RunController.RunController.enumData)
        Get
            Return m_lExcludedData
        End Get
        Set(ByVal value As List(Of RunController.RunController.enumData))
            m_lExcludedData = value
        End Set
    End Property

    Private m_RunInfo As RunInfo
    Public Property RunInfo() As RunInfo
        Get
            Return m_RunInfo
        End Get
        Set(ByVal value As RunInfo)
            m_RunInfo = value
        End Set
    End Property

    Private Sub ModelSettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The row filter keeps only rows whose IsFocalSpeciesPM column is true, sorted by
        ' IndicatorName; ToTable hands the control a separate table built from those rows.
        Dim dv As New DataView(g_AppState.Indicators, "IsFocalSpeciesPM", "IndicatorName", DataViewRowState.CurrentRows)
        Dim dt As DataTable = dv.ToTable
        Me.IndicatorsControl.Initialize(dt, Nothing, Nothing)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        For Each row As DataGridViewRow In Me.IndicatorsControl.IndicatorsDataGrid.Rows
            ' Only rows whose IndicatorSelected cell is true are taken, and their IDs are appended
            ' to whatever the list already holds.
            If CBool(row.Cells("IndicatorSelected").Value) Then
                Dim IndId As Integer
                IndId = CInt(row.Cells("IndicatorID").Value)
                Me.m_lIncludedPMs.Add(IndId)
            End If
        Next
    End Sub

    Private Sub chkFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFlow.CheckedChanged
        ' The checkbox means include, so its negation is passed; unchecking Flow adds Flow to
        ' ExcludedData, and rechecking removes it.
        UpdateExcludedData(Not Me.chkFlow.Checked, RunController.RunController.enumData.Flow)
    End Sub

    Private Sub chkTemperature_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTemperature.CheckedChanged
        UpdateExcludedData(Not Me.chkTemperature.Checked, RunController.RunController.enumData.Temperature)
    End Sub

    Private Sub chkEC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEC.CheckedChanged
        UpdateExcludedData(Not Me.chkEC.Checked, RunController.RunController.enumData.EC)
    End Sub

    Private Sub chkStage_CheckedChanged(sender As Object, e As EventArgs) Handles chkStage.CheckedChanged
        UpdateExcludedData(Not Me.chkStage.Checked, RunController.RunController.enumData.Stage)
    End Sub

    ''' <summary>
    ''' Adds only when absent and removes only when present, so each data kind appears at most once
    ''' and repeated events with the same state change nothing.
    ''' </summary>
    Private Sub UpdateExcludedData(ByVal Exclude As Boolean, ByVal Data As RunController.RunController.enumData)

        If Exclude Then
            If Not ExcludedData.Contains(Data) Then
                ExcludedData.Add(Data)
            End If
        Else
            If ExcludedData.Contains(Data) Then
                ExcludedData.Remove(Data)
            End If
        End If

    End Sub
End Class

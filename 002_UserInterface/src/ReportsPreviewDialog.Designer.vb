<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportsPreviewDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.ReportsPreviewDataGrid = New UserInterface.RepsPreviewDataGrid
        Me.XLReportSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.RunID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ScenarioID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ReportTypeID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.XLReportID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IndicatorID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ScenarioName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IndicatorName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ReportName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ReportType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.YearStart = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.YearEnd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CtxMenuReportsPreview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuCheckAll = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuCheckSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.CtxMenuUncheckAll = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuUncheckSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.MainPanel.SuspendLayout()
        CType(Me.ReportsPreviewDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtxMenuReportsPreview.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.Location = New System.Drawing.Point(927, 364)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(75, 23)
        Me.btnContinue.TabIndex = 2
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(1008, 364)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.Controls.Add(Me.ReportsPreviewDataGrid)
        Me.MainPanel.Location = New System.Drawing.Point(15, 12)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(1066, 343)
        Me.MainPanel.TabIndex = 4
        '
        'ReportsPreviewDataGrid
        '
        Me.ReportsPreviewDataGrid.AllowUserToAddRows = False
        Me.ReportsPreviewDataGrid.AllowUserToDeleteRows = False
        Me.ReportsPreviewDataGrid.AllowUserToResizeRows = False
        Me.ReportsPreviewDataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ReportsPreviewDataGrid.BackgroundColor = System.Drawing.Color.White
        Me.ReportsPreviewDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ReportsPreviewDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.XLReportSelected, Me.RunID, Me.ScenarioID, Me.ReportTypeID, Me.XLReportID, Me.IndicatorID, Me.ScenarioName, Me.IndicatorName, Me.ReportName, Me.ReportType, Me.YearStart, Me.YearEnd})
        Me.ReportsPreviewDataGrid.ContextMenuStrip = Me.CtxMenuReportsPreview
        Me.ReportsPreviewDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportsPreviewDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.ReportsPreviewDataGrid.Name = "ReportsPreviewDataGrid"
        Me.ReportsPreviewDataGrid.RowHeadersVisible = False
        Me.ReportsPreviewDataGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ReportsPreviewDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ReportsPreviewDataGrid.ShowEditingIcon = False
        Me.ReportsPreviewDataGrid.Size = New System.Drawing.Size(1066, 343)
        Me.ReportsPreviewDataGrid.TabIndex = 1
        '
        'XLReportSelected
        '
        Me.XLReportSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.XLReportSelected.DataPropertyName = "XLReportSelected"
        Me.XLReportSelected.HeaderText = ""
        Me.XLReportSelected.MinimumWidth = 30
        Me.XLReportSelected.Name = "XLReportSelected"
        Me.XLReportSelected.Width = 30
        '
        'RunID
        '
        Me.RunID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.RunID.DataPropertyName = "RunID"
        Me.RunID.HeaderText = "RunID"
        Me.RunID.Name = "RunID"
        Me.RunID.ReadOnly = True
        Me.RunID.Visible = False
        '
        'ScenarioID
        '
        Me.ScenarioID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ScenarioID.DataPropertyName = "ScenarioID"
        Me.ScenarioID.HeaderText = "ScenarioID"
        Me.ScenarioID.Name = "ScenarioID"
        Me.ScenarioID.ReadOnly = True
        Me.ScenarioID.Visible = False
        '
        'ReportTypeID
        '
        Me.ReportTypeID.DataPropertyName = "XLReportTypeID"
        Me.ReportTypeID.HeaderText = "ReportTypeID"
        Me.ReportTypeID.Name = "ReportTypeID"
        Me.ReportTypeID.ReadOnly = True
        Me.ReportTypeID.Visible = False
        '
        'XLReportID
        '
        Me.XLReportID.DataPropertyName = "XLReportID"
        Me.XLReportID.HeaderText = "XLReportID"
        Me.XLReportID.Name = "XLReportID"
        Me.XLReportID.ReadOnly = True
        Me.XLReportID.Visible = False
        '
        'IndicatorID
        '
        Me.IndicatorID.DataPropertyName = "IndicatorID"
        Me.IndicatorID.HeaderText = "IndicatorID"
        Me.IndicatorID.Name = "IndicatorID"
        Me.IndicatorID.ReadOnly = True
        Me.IndicatorID.Visible = False
        '
        'ScenarioName
        '
        Me.ScenarioName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ScenarioName.DataPropertyName = "ScenarioName"
        Me.ScenarioName.FillWeight = 30.0!
        Me.ScenarioName.HeaderText = "Scenario"
        Me.ScenarioName.MinimumWidth = 20
        Me.ScenarioName.Name = "ScenarioName"
        Me.ScenarioName.ReadOnly = True
        '
        'IndicatorName
        '
        Me.IndicatorName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.IndicatorName.DataPropertyName = "IndicatorName"
        Me.IndicatorName.FillWeight = 15.0!
        Me.IndicatorName.HeaderText = "Indicator"
        Me.IndicatorName.MinimumWidth = 75
        Me.IndicatorName.Name = "IndicatorName"
        Me.IndicatorName.ReadOnly = True
        '
        'ReportName
        '
        Me.ReportName.DataPropertyName = "XLReportName"
        Me.ReportName.FillWeight = 20.0!
        Me.ReportName.HeaderText = "Report Name"
        Me.ReportName.MinimumWidth = 120
        Me.ReportName.Name = "ReportName"
        Me.ReportName.ReadOnly = True
        '
        'ReportType
        '
        Me.ReportType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ReportType.DataPropertyName = "XLReportTypeName"
        Me.ReportType.FillWeight = 15.0!
        Me.ReportType.HeaderText = "Report Type"
        Me.ReportType.MinimumWidth = 75
        Me.ReportType.Name = "ReportType"
        Me.ReportType.ReadOnly = True
        '
        'YearStart
        '
        Me.YearStart.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.YearStart.DataPropertyName = "YearStart"
        Me.YearStart.FillWeight = 10.0!
        Me.YearStart.HeaderText = "Start Year"
        Me.YearStart.MinimumWidth = 20
        Me.YearStart.Name = "YearStart"
        Me.YearStart.ReadOnly = True
        '
        'YearEnd
        '
        Me.YearEnd.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.YearEnd.DataPropertyName = "YearEnd"
        Me.YearEnd.FillWeight = 10.0!
        Me.YearEnd.HeaderText = "End Year"
        Me.YearEnd.MinimumWidth = 20
        Me.YearEnd.Name = "YearEnd"
        Me.YearEnd.ReadOnly = True
        '
        'CtxMenuReportsPreview
        '
        Me.CtxMenuReportsPreview.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuCheckAll, Me.CtxMenuCheckSelected, Me.ToolStripSeparator1, Me.CtxMenuUncheckAll, Me.CtxMenuUncheckSelected})
        Me.CtxMenuReportsPreview.Name = "CtxMenuReportsPreview"
        Me.CtxMenuReportsPreview.Size = New System.Drawing.Size(168, 98)
        '
        'CtxMenuCheckAll
        '
        Me.CtxMenuCheckAll.Name = "CtxMenuCheckAll"
        Me.CtxMenuCheckAll.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuCheckAll.Text = "Check All"
        '
        'CtxMenuCheckSelected
        '
        Me.CtxMenuCheckSelected.Name = "CtxMenuCheckSelected"
        Me.CtxMenuCheckSelected.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuCheckSelected.Text = "Check Selected"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(164, 6)
        '
        'CtxMenuUncheckAll
        '
        Me.CtxMenuUncheckAll.Name = "CtxMenuUncheckAll"
        Me.CtxMenuUncheckAll.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuUncheckAll.Text = "Uncheck All"
        '
        'CtxMenuUncheckSelected
        '
        Me.CtxMenuUncheckSelected.Name = "CtxMenuUncheckSelected"
        Me.CtxMenuUncheckSelected.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuUncheckSelected.Text = "Uncheck Selected"
        '
        'ReportsPreviewDialog
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1096, 394)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnContinue)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 250)
        Me.Name = "ReportsPreviewDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Reports Preview"
        Me.MainPanel.ResumeLayout(False)
        CType(Me.ReportsPreviewDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtxMenuReportsPreview.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportsPreviewDataGrid As UserInterface.RepsPreviewDataGrid
    Friend WithEvents CtxMenuReportsPreview As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuCheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuCheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuUncheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuUncheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XLReportSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents RunID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScenarioID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReportTypeID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents XLReportID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndicatorID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScenarioName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndicatorName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReportName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReportType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents YearStart As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents YearEnd As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

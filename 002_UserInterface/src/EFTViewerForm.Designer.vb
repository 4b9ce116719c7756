<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EFTViewerForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.CriteriaPanel = New System.Windows.Forms.Panel()
        Me.VerticalSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.HorizontalSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ScenariosPanel = New System.Windows.Forms.Panel()
        Me.RunsControl = New UserInterface.RunsControl()
        Me.IndicatorsPanel = New System.Windows.Forms.Panel()
        Me.IndicatorsControl = New UserInterface.IndicatorsControl()
        Me.YearsControl = New UserInterface.YearsControl()
        Me.RollupGridPanel = New System.Windows.Forms.Panel()
        Me.RollupViewerGrid = New UserInterface.RollupViewerGrid()
        Me.CtxMenuRollup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RollupCtxMenuSelectedReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.RollupCtxMenuClearAllSelections = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.RollupCtxMenuShowIndicatorName = New System.Windows.Forms.ToolStripMenuItem()
        Me.RollupCtxMenuShowIndicatorDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.RollupCtxMenuShowRunID = New System.Windows.Forms.ToolStripMenuItem()
        Me.RollupCtxMenuShowScenarioID = New System.Windows.Forms.ToolStripMenuItem()
        Me.RollupCtxMenuShowIndicatorID = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnnualGridPanel = New System.Windows.Forms.Panel()
        Me.AnnualViewerGrid = New UserInterface.AnnualViewerGrid()
        Me.CtxMenuAnnual = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AnnualCtxMenuSelectedReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AnnualCtxMenuClearAllSelections = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.AnnualCtxMenuShowIndicatorName = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnnualCtxMenuShowIndicatorDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AnnualCtxMenuShowRunID = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnnualCtxMenuShowScenarioID = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnnualCtxMenuShowIndicatorID = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuTitleBar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TitleBarCtxMenuRenameViewer = New System.Windows.Forms.ToolStripMenuItem()
        Me.CriteriaPanel.SuspendLayout()
        Me.VerticalSplitContainer.Panel1.SuspendLayout()
        Me.VerticalSplitContainer.Panel2.SuspendLayout()
        Me.VerticalSplitContainer.SuspendLayout()
        Me.HorizontalSplitContainer.Panel1.SuspendLayout()
        Me.HorizontalSplitContainer.Panel2.SuspendLayout()
        Me.HorizontalSplitContainer.SuspendLayout()
        Me.ScenariosPanel.SuspendLayout()
        Me.IndicatorsPanel.SuspendLayout()
        Me.RollupGridPanel.SuspendLayout()
        CType(Me.RollupViewerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtxMenuRollup.SuspendLayout()
        Me.AnnualGridPanel.SuspendLayout()
        CType(Me.AnnualViewerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CtxMenuAnnual.SuspendLayout()
        Me.CtxMenuTitleBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'CriteriaPanel
        '
        Me.CriteriaPanel.BackColor = System.Drawing.SystemColors.Control
        Me.CriteriaPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CriteriaPanel.Controls.Add(Me.VerticalSplitContainer)
        Me.CriteriaPanel.Location = New System.Drawing.Point(12, 12)
        Me.CriteriaPanel.Name = "CriteriaPanel"
        Me.CriteriaPanel.Size = New System.Drawing.Size(1021, 298)
        Me.CriteriaPanel.TabIndex = 4
        '
        'VerticalSplitContainer
        '
        Me.VerticalSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VerticalSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.VerticalSplitContainer.Name = "VerticalSplitContainer"
        '
        'VerticalSplitContainer.Panel1
        '
        Me.VerticalSplitContainer.Panel1.Controls.Add(Me.HorizontalSplitContainer)
        '
        'VerticalSplitContainer.Panel2
        '
        Me.VerticalSplitContainer.Panel2.Controls.Add(Me.YearsControl)
        Me.VerticalSplitContainer.Size = New System.Drawing.Size(1019, 296)
        Me.VerticalSplitContainer.SplitterDistance = 913
        Me.VerticalSplitContainer.TabIndex = 0
        '
        'HorizontalSplitContainer
        '
        Me.HorizontalSplitContainer.BackColor = System.Drawing.SystemColors.Control
        Me.HorizontalSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HorizontalSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.HorizontalSplitContainer.Name = "HorizontalSplitContainer"
        Me.HorizontalSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'HorizontalSplitContainer.Panel1
        '
        Me.HorizontalSplitContainer.Panel1.Controls.Add(Me.ScenariosPanel)
        '
        'HorizontalSplitContainer.Panel2
        '
        Me.HorizontalSplitContainer.Panel2.Controls.Add(Me.IndicatorsPanel)
        Me.HorizontalSplitContainer.Size = New System.Drawing.Size(913, 296)
        Me.HorizontalSplitContainer.SplitterDistance = 134
        Me.HorizontalSplitContainer.SplitterWidth = 10
        Me.HorizontalSplitContainer.TabIndex = 4
        '
        'ScenariosPanel
        '
        Me.ScenariosPanel.BackColor = System.Drawing.Color.LightGray
        Me.ScenariosPanel.Controls.Add(Me.RunsControl)
        Me.ScenariosPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScenariosPanel.Location = New System.Drawing.Point(0, 0)
        Me.ScenariosPanel.Name = "ScenariosPanel"
        Me.ScenariosPanel.Size = New System.Drawing.Size(913, 134)
        Me.ScenariosPanel.TabIndex = 6
        '
        'RunsControl
        '
        Me.RunsControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RunsControl.HasChanges = False
        Me.RunsControl.Location = New System.Drawing.Point(0, 0)
        Me.RunsControl.Name = "RunsControl"
        Me.RunsControl.Size = New System.Drawing.Size(913, 134)
        Me.RunsControl.TabIndex = 4
        '
        'IndicatorsPanel
        '
        Me.IndicatorsPanel.BackColor = System.Drawing.Color.LightGray
        Me.IndicatorsPanel.Controls.Add(Me.IndicatorsControl)
        Me.IndicatorsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IndicatorsPanel.Location = New System.Drawing.Point(0, 0)
        Me.IndicatorsPanel.Name = "IndicatorsPanel"
        Me.IndicatorsPanel.Size = New System.Drawing.Size(913, 152)
        Me.IndicatorsPanel.TabIndex = 6
        '
        'IndicatorsControl
        '
        Me.IndicatorsControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IndicatorsControl.HasChanges = False
        Me.IndicatorsControl.Location = New System.Drawing.Point(0, 0)
        Me.IndicatorsControl.Name = "IndicatorsControl"
        Me.IndicatorsControl.Size = New System.Drawing.Size(913, 152)
        Me.IndicatorsControl.TabIndex = 0
        '
        'YearsControl
        '
        Me.YearsControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YearsControl.HasChanges = False
        Me.YearsControl.Location = New System.Drawing.Point(0, 0)
        Me.YearsControl.Name = "YearsControl"
        Me.YearsControl.Size = New System.Drawing.Size(102, 296)
        Me.YearsControl.TabIndex = 5
        '
        'RollupGridPanel
        '
        Me.RollupGridPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RollupGridPanel.Controls.Add(Me.RollupViewerGrid)
        Me.RollupGridPanel.Location = New System.Drawing.Point(260, 349)
        Me.RollupGridPanel.Name = "RollupGridPanel"
        Me.RollupGridPanel.Size = New System.Drawing.Size(200, 113)
        Me.RollupGridPanel.TabIndex = 5
        '
        'RollupViewerGrid
        '
        Me.RollupViewerGrid.AllowUserToAddRows = False
        Me.RollupViewerGrid.AllowUserToDeleteRows = False
        Me.RollupViewerGrid.AllowUserToResizeRows = False
        Me.RollupViewerGrid.BackgroundColor = System.Drawing.Color.White
        Me.RollupViewerGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RollupViewerGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RollupViewerGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.RollupViewerGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RollupViewerGrid.ContextMenuStrip = Me.CtxMenuRollup
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RollupViewerGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.RollupViewerGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RollupViewerGrid.EnableHeadersVisualStyles = False
        Me.RollupViewerGrid.IndicatorDescriptionColumnVisible = True
        Me.RollupViewerGrid.IndicatorIDColumnVisible = False
        Me.RollupViewerGrid.IndicatorNameColumnVisible = True
        Me.RollupViewerGrid.Location = New System.Drawing.Point(0, 0)
        Me.RollupViewerGrid.Name = "RollupViewerGrid"
        Me.RollupViewerGrid.PreferencesMode = False
        Me.RollupViewerGrid.RowHeadersVisible = False
        Me.RollupViewerGrid.RowTemplate.Height = 20
        Me.RollupViewerGrid.RunIDColumnVisible = False
        Me.RollupViewerGrid.ScenarioIDColumnVisible = False
        Me.RollupViewerGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.RollupViewerGrid.Size = New System.Drawing.Size(198, 111)
        Me.RollupViewerGrid.TabIndex = 1
        '
        'CtxMenuRollup
        '
        Me.CtxMenuRollup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RollupCtxMenuSelectedReports, Me.ToolStripSeparator2, Me.RollupCtxMenuClearAllSelections, Me.ToolStripSeparator5, Me.RollupCtxMenuShowIndicatorName, Me.RollupCtxMenuShowIndicatorDesc, Me.ToolStripSeparator6, Me.RollupCtxMenuShowRunID, Me.RollupCtxMenuShowScenarioID, Me.RollupCtxMenuShowIndicatorID})
        Me.CtxMenuRollup.Name = "CtxMenuRollup"
        Me.CtxMenuRollup.Size = New System.Drawing.Size(217, 176)
        '
        'RollupCtxMenuSelectedReports
        '
        Me.RollupCtxMenuSelectedReports.Name = "RollupCtxMenuSelectedReports"
        Me.RollupCtxMenuSelectedReports.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuSelectedReports.Text = "Selected Reports..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(213, 6)
        '
        'RollupCtxMenuClearAllSelections
        '
        Me.RollupCtxMenuClearAllSelections.Name = "RollupCtxMenuClearAllSelections"
        Me.RollupCtxMenuClearAllSelections.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuClearAllSelections.Text = "Clear all Selections"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(213, 6)
        '
        'RollupCtxMenuShowIndicatorName
        '
        Me.RollupCtxMenuShowIndicatorName.Checked = True
        Me.RollupCtxMenuShowIndicatorName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RollupCtxMenuShowIndicatorName.Name = "RollupCtxMenuShowIndicatorName"
        Me.RollupCtxMenuShowIndicatorName.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuShowIndicatorName.Text = "Show Indicator Name"
        '
        'RollupCtxMenuShowIndicatorDesc
        '
        Me.RollupCtxMenuShowIndicatorDesc.Checked = True
        Me.RollupCtxMenuShowIndicatorDesc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RollupCtxMenuShowIndicatorDesc.Name = "RollupCtxMenuShowIndicatorDesc"
        Me.RollupCtxMenuShowIndicatorDesc.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuShowIndicatorDesc.Text = "Show Indicator Description"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(213, 6)
        '
        'RollupCtxMenuShowRunID
        '
        Me.RollupCtxMenuShowRunID.Name = "RollupCtxMenuShowRunID"
        Me.RollupCtxMenuShowRunID.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuShowRunID.Text = "Show Run ID"
        '
        'RollupCtxMenuShowScenarioID
        '
        Me.RollupCtxMenuShowScenarioID.Name = "RollupCtxMenuShowScenarioID"
        Me.RollupCtxMenuShowScenarioID.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuShowScenarioID.Text = "Show Scenario ID"
        '
        'RollupCtxMenuShowIndicatorID
        '
        Me.RollupCtxMenuShowIndicatorID.Name = "RollupCtxMenuShowIndicatorID"
        Me.RollupCtxMenuShowIndicatorID.Size = New System.Drawing.Size(216, 22)
        Me.RollupCtxMenuShowIndicatorID.Text = "Show Indicator ID"
        '
        'AnnualGridPanel
        '
        Me.AnnualGridPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnnualGridPanel.Controls.Add(Me.AnnualViewerGrid)
        Me.AnnualGridPanel.Location = New System.Drawing.Point(26, 349)
        Me.AnnualGridPanel.Name = "AnnualGridPanel"
        Me.AnnualGridPanel.Size = New System.Drawing.Size(209, 113)
        Me.AnnualGridPanel.TabIndex = 6
        '
        'AnnualViewerGrid
        '
        Me.AnnualViewerGrid.AllowUserToAddRows = False
        Me.AnnualViewerGrid.AllowUserToDeleteRows = False
        Me.AnnualViewerGrid.AllowUserToResizeRows = False
        Me.AnnualViewerGrid.BackgroundColor = System.Drawing.Color.White
        Me.AnnualViewerGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.AnnualViewerGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.AnnualViewerGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.AnnualViewerGrid.ContextMenuStrip = Me.CtxMenuAnnual
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.AnnualViewerGrid.DefaultCellStyle = DataGridViewCellStyle4
        Me.AnnualViewerGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AnnualViewerGrid.EnableHeadersVisualStyles = False
        Me.AnnualViewerGrid.IndicatorDescriptionColumnVisible = True
        Me.AnnualViewerGrid.IndicatorIDColumnVisible = False
        Me.AnnualViewerGrid.IndicatorNameColumnVisible = True
        Me.AnnualViewerGrid.Location = New System.Drawing.Point(0, 0)
        Me.AnnualViewerGrid.Name = "AnnualViewerGrid"
        Me.AnnualViewerGrid.PreferencesMode = False
        Me.AnnualViewerGrid.RowHeadersVisible = False
        Me.AnnualViewerGrid.RowTemplate.Height = 20
        Me.AnnualViewerGrid.RunIDColumnVisible = False
        Me.AnnualViewerGrid.ScenarioIDColumnVisible = False
        Me.AnnualViewerGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.AnnualViewerGrid.ShowCellToolTips = False
        Me.AnnualViewerGrid.Size = New System.Drawing.Size(207, 111)
        Me.AnnualViewerGrid.TabIndex = 0
        '
        'CtxMenuAnnual
        '
        Me.CtxMenuAnnual.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnnualCtxMenuSelectedReports, Me.ToolStripSeparator1, Me.AnnualCtxMenuClearAllSelections, Me.ToolStripSeparator3, Me.AnnualCtxMenuShowIndicatorName, Me.AnnualCtxMenuShowIndicatorDesc, Me.ToolStripSeparator4, Me.AnnualCtxMenuShowRunID, Me.AnnualCtxMenuShowScenarioID, Me.AnnualCtxMenuShowIndicatorID})
        Me.CtxMenuAnnual.Name = "CtxMenuAnnual"
        Me.CtxMenuAnnual.Size = New System.Drawing.Size(217, 176)
        '
        'AnnualCtxMenuSelectedReports
        '
        Me.AnnualCtxMenuSelectedReports.Name = "AnnualCtxMenuSelectedReports"
        Me.AnnualCtxMenuSelectedReports.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuSelectedReports.Text = "Selected Reports..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(213, 6)
        '
        'AnnualCtxMenuClearAllSelections
        '
        Me.AnnualCtxMenuClearAllSelections.Name = "AnnualCtxMenuClearAllSelections"
        Me.AnnualCtxMenuClearAllSelections.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuClearAllSelections.Text = "Clear all Selections"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(213, 6)
        '
        'AnnualCtxMenuShowIndicatorName
        '
        Me.AnnualCtxMenuShowIndicatorName.Checked = True
        Me.AnnualCtxMenuShowIndicatorName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AnnualCtxMenuShowIndicatorName.Name = "AnnualCtxMenuShowIndicatorName"
        Me.AnnualCtxMenuShowIndicatorName.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuShowIndicatorName.Text = "Show Indicator Name"
        '
        'AnnualCtxMenuShowIndicatorDesc
        '
        Me.AnnualCtxMenuShowIndicatorDesc.Checked = True
        Me.AnnualCtxMenuShowIndicatorDesc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AnnualCtxMenuShowIndicatorDesc.Name = "AnnualCtxMenuShowIndicatorDesc"
        Me.AnnualCtxMenuShowIndicatorDesc.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuShowIndicatorDesc.Text = "Show Indicator Description"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(213, 6)
        '
        'AnnualCtxMenuShowRunID
        '
        Me.AnnualCtxMenuShowRunID.Name = "AnnualCtxMenuShowRunID"
        Me.AnnualCtxMenuShowRunID.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuShowRunID.Text = "Show Run ID"
        '
        'AnnualCtxMenuShowScenarioID
        '
        Me.AnnualCtxMenuShowScenarioID.Name = "AnnualCtxMenuShowScenarioID"
        Me.AnnualCtxMenuShowScenarioID.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuShowScenarioID.Text = "Show Scenario ID"
        '
        'AnnualCtxMenuShowIndicatorID
        '
        Me.AnnualCtxMenuShowIndicatorID.Name = "AnnualCtxMenuShowIndicatorID"
        Me.AnnualCtxMenuShowIndicatorID.Size = New System.Drawing.Size(216, 22)
        Me.AnnualCtxMenuShowIndicatorID.Text = "Show Indicator ID"
        '
        'CtxMenuTitleBar
        '
        Me.CtxMenuTitleBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TitleBarCtxMenuRenameViewer})
        Me.CtxMenuTitleBar.Name = "CtxMenuTitleBar"
        Me.CtxMenuTitleBar.Size = New System.Drawing.Size(165, 26)
        '
        'TitleBarCtxMenuRenameViewer
        '
        Me.TitleBarCtxMenuRenameViewer.Name = "TitleBarCtxMenuRenameViewer"
        Me.TitleBarCtxMenuRenameViewer.Size = New System.Drawing.Size(164, 22)
        Me.TitleBarCtxMenuRenameViewer.Text = "Rename Viewer..."
        '
        'EFTViewerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1045, 503)
        Me.Controls.Add(Me.AnnualGridPanel)
        Me.Controls.Add(Me.RollupGridPanel)
        Me.Controls.Add(Me.CriteriaPanel)
        Me.Name = "EFTViewerForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Viewer"
        Me.CriteriaPanel.ResumeLayout(False)
        Me.VerticalSplitContainer.Panel1.ResumeLayout(False)
        Me.VerticalSplitContainer.Panel2.ResumeLayout(False)
        Me.VerticalSplitContainer.ResumeLayout(False)
        Me.HorizontalSplitContainer.Panel1.ResumeLayout(False)
        Me.HorizontalSplitContainer.Panel2.ResumeLayout(False)
        Me.HorizontalSplitContainer.ResumeLayout(False)
        Me.ScenariosPanel.ResumeLayout(False)
        Me.IndicatorsPanel.ResumeLayout(False)
        Me.RollupGridPanel.ResumeLayout(False)
        CType(Me.RollupViewerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtxMenuRollup.ResumeLayout(False)
        Me.AnnualGridPanel.ResumeLayout(False)
        CType(Me.AnnualViewerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CtxMenuAnnual.ResumeLayout(False)
        Me.CtxMenuTitleBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RollupViewerGrid As UserInterface.RollupViewerGrid
    Friend WithEvents AnnualViewerGrid As UserInterface.AnnualViewerGrid
    Friend WithEvents RunsControl As UserInterface.RunsControl
    Friend WithEvents CriteriaPanel As System.Windows.Forms.Panel
    Friend WithEvents HorizontalSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ScenariosPanel As System.Windows.Forms.Panel
    Friend WithEvents IndicatorsPanel As System.Windows.Forms.Panel
    Friend WithEvents YearsControl As UserInterface.YearsControl
    Friend WithEvents IndicatorsControl As UserInterface.IndicatorsControl
    Friend WithEvents VerticalSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents RollupGridPanel As System.Windows.Forms.Panel
    Friend WithEvents AnnualGridPanel As System.Windows.Forms.Panel
    Friend WithEvents CtxMenuAnnual As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AnnualCtxMenuSelectedReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AnnualCtxMenuClearAllSelections As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuRollup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RollupCtxMenuSelectedReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RollupCtxMenuClearAllSelections As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AnnualCtxMenuShowIndicatorName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnnualCtxMenuShowIndicatorDesc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AnnualCtxMenuShowRunID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnnualCtxMenuShowScenarioID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnnualCtxMenuShowIndicatorID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RollupCtxMenuShowIndicatorName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RollupCtxMenuShowIndicatorDesc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RollupCtxMenuShowRunID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RollupCtxMenuShowScenarioID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RollupCtxMenuShowIndicatorID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuTitleBar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TitleBarCtxMenuRenameViewer As System.Windows.Forms.ToolStripMenuItem

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RunsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.RunsCtxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuCheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuShowRunID = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuShowScenarioID = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuShowRunTypeDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuScenarioDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunsDataGrid = New ScenarioListDataGrid()
        Me.RunSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.RunTypeImage = New System.Windows.Forms.DataGridViewImageColumn()
        Me.RunID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ScenarioID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EcoRegionDisplayID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EcoRegionDisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ScenarioName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ScenarioDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.YearMin = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.YearMax = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SimStart = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SimEnd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RunsCtxMenu.SuspendLayout()
        CType(Me.RunsDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RunsCtxMenu
        '
        Me.RunsCtxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuCheckAll, Me.ToolStripSeparator2, Me.CtxMenuUncheckAll, Me.ToolStripSeparator1, Me.CtxMenuShowRunID, Me.CtxMenuShowScenarioID, Me.CtxMenuShowRunTypeDesc, Me.ToolStripSeparator3, Me.CtxMenuScenarioDetails})
        Me.RunsCtxMenu.Name = "RunsCtxMenu"
        Me.RunsCtxMenu.Size = New System.Drawing.Size(235, 154)
        '
        'CtxMenuCheckAll
        '
        Me.CtxMenuCheckAll.Name = "CtxMenuCheckAll"
        Me.CtxMenuCheckAll.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuCheckAll.Text = "Check All"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(231, 6)
        '
        'CtxMenuUncheckAll
        '
        Me.CtxMenuUncheckAll.Name = "CtxMenuUncheckAll"
        Me.CtxMenuUncheckAll.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuUncheckAll.Text = "Uncheck All"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(231, 6)
        '
        'CtxMenuShowRunID
        '
        Me.CtxMenuShowRunID.Name = "CtxMenuShowRunID"
        Me.CtxMenuShowRunID.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuShowRunID.Text = "Show Run ID"
        '
        'CtxMenuShowScenarioID
        '
        Me.CtxMenuShowScenarioID.Name = "CtxMenuShowScenarioID"
        Me.CtxMenuShowScenarioID.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuShowScenarioID.Text = "Show Scenario ID"
        '
        'CtxMenuShowRunTypeDesc
        '
        Me.CtxMenuShowRunTypeDesc.Name = "CtxMenuShowRunTypeDesc"
        Me.CtxMenuShowRunTypeDesc.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuShowRunTypeDesc.Text = "Show Eco Region"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(231, 6)
        '
        'CtxMenuScenarioDetails
        '
        Me.CtxMenuScenarioDetails.Name = "CtxMenuScenarioDetails"
        Me.CtxMenuScenarioDetails.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuScenarioDetails.Text = "Scenario Details and Reviews..."
        '
        'RunsDataGrid
        '
        Me.RunsDataGrid.AllowUserToAddRows = False
        Me.RunsDataGrid.AllowUserToDeleteRows = False
        Me.RunsDataGrid.AllowUserToResizeRows = False
        Me.RunsDataGrid.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RunsDataGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.RunsDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RunsDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RunSelected, Me.RunTypeImage, Me.RunID, Me.ScenarioID, Me.EcoRegionDisplayID, Me.EcoRegionDisplayName, Me.ScenarioName, Me.ScenarioDescription, Me.YearMin, Me.YearMax, Me.SimStart, Me.SimEnd})
        Me.RunsDataGrid.ContextMenuStrip = Me.RunsCtxMenu
        Me.RunsDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RunsDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.RunsDataGrid.MultiSelect = False
        Me.RunsDataGrid.Name = "RunsDataGrid"
        Me.RunsDataGrid.RowHeadersVisible = False
        Me.RunsDataGrid.RowTemplate.Height = 20
        Me.RunsDataGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.RunsDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.RunsDataGrid.Size = New System.Drawing.Size(833, 302)
        Me.RunsDataGrid.TabIndex = 0
        '
        'RunSelected
        '
        Me.RunSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.RunSelected.DataPropertyName = "RunSelected"
        Me.RunSelected.HeaderText = ""
        Me.RunSelected.MinimumWidth = 30
        Me.RunSelected.Name = "RunSelected"
        Me.RunSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RunSelected.Width = 30
        '
        'RunTypeImage
        '
        Me.RunTypeImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.RunTypeImage.DataPropertyName = "EcoRegionDisplayImage"
        Me.RunTypeImage.HeaderText = ""
        Me.RunTypeImage.MinimumWidth = 30
        Me.RunTypeImage.Name = "RunTypeImage"
        Me.RunTypeImage.ReadOnly = True
        Me.RunTypeImage.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RunTypeImage.Width = 30
        '
        'RunID
        '
        Me.RunID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.RunID.DataPropertyName = "RunID"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.RunID.DefaultCellStyle = DataGridViewCellStyle2
        Me.RunID.HeaderText = "Run ID"
        Me.RunID.Name = "RunID"
        Me.RunID.ReadOnly = True
        Me.RunID.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RunID.Visible = False
        '
        'ScenarioID
        '
        Me.ScenarioID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ScenarioID.DataPropertyName = "ScenarioID"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ScenarioID.DefaultCellStyle = DataGridViewCellStyle3
        Me.ScenarioID.HeaderText = "Scenario ID"
        Me.ScenarioID.Name = "ScenarioID"
        Me.ScenarioID.ReadOnly = True
        Me.ScenarioID.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ScenarioID.Visible = False
        '
        'EcoRegionDisplayID
        '
        Me.EcoRegionDisplayID.DataPropertyName = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.HeaderText = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.Name = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.Visible = False
        '
        'EcoRegionDisplayName
        '
        Me.EcoRegionDisplayName.DataPropertyName = "EcoRegionDisplayName"
        Me.EcoRegionDisplayName.HeaderText = "Eco Region"
        Me.EcoRegionDisplayName.Name = "EcoRegionDisplayName"
        Me.EcoRegionDisplayName.Visible = False
        '
        'ScenarioName
        '
        Me.ScenarioName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ScenarioName.DataPropertyName = "ScenarioName"
        Me.ScenarioName.FillWeight = 40.0!
        Me.ScenarioName.HeaderText = "Scenario Name"
        Me.ScenarioName.Name = "ScenarioName"
        Me.ScenarioName.ReadOnly = True
        Me.ScenarioName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'ScenarioDescription
        '
        Me.ScenarioDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ScenarioDescription.DataPropertyName = "ScenarioDescription"
        Me.ScenarioDescription.FillWeight = 60.0!
        Me.ScenarioDescription.HeaderText = "Scenario Description"
        Me.ScenarioDescription.Name = "ScenarioDescription"
        Me.ScenarioDescription.ReadOnly = True
        Me.ScenarioDescription.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'YearMin
        '
        Me.YearMin.DataPropertyName = "YearMin"
        Me.YearMin.HeaderText = "YearMin"
        Me.YearMin.Name = "YearMin"
        Me.YearMin.ReadOnly = True
        Me.YearMin.Visible = False
        '
        'YearMax
        '
        Me.YearMax.DataPropertyName = "YearMax"
        Me.YearMax.HeaderText = "YearMax"
        Me.YearMax.Name = "YearMax"
        Me.YearMax.ReadOnly = True
        Me.YearMax.Visible = False
        '
        'SimStart
        '
        Me.SimStart.DataPropertyName = "SimStart"
        Me.SimStart.HeaderText = "SimStart"
        Me.SimStart.Name = "SimStart"
        Me.SimStart.Visible = False
        '
        'SimEnd
        '
        Me.SimEnd.DataPropertyName = "SimEnd"
        Me.SimEnd.HeaderText = "SimEnd"
        Me.SimEnd.Name = "SimEnd"
        Me.SimEnd.Visible = False
        '
        'UCRuns
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RunsDataGrid)
        Me.Name = "UCRuns"
        Me.Size = New System.Drawing.Size(833, 302)
        Me.RunsCtxMenu.ResumeLayout(False)
        CType(Me.RunsDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RunsDataGrid As ScenarioListDataGrid
    Friend WithEvents RunsCtxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuCheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuUncheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuScenarioDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuShowRunID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuShowScenarioID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuShowRunTypeDesc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents RunTypeImage As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents RunID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScenarioID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EcoRegionDisplayID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EcoRegionDisplayName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScenarioName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScenarioDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents YearMin As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents YearMax As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SimStart As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SimEnd As System.Windows.Forms.DataGridViewTextBoxColumn

End Class

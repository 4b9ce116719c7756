<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IndicatorsControl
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
        Me.components = New System.ComponentModel.Container
        Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim dataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.IndicatorsCtxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuCheckAll = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuCheckSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuItemCheckRelevant = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.CtxMenuUncheckAll = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuUncheckSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.CtxMenuShowIndicatorID = New System.Windows.Forms.ToolStripMenuItem
        Me.CtxMenuShowRunTypeDescription = New System.Windows.Forms.ToolStripMenuItem
        Me.IndicatorsDataGrid = New UserInterface.IndicatorsDataGrid
        Me.IndicatorSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.EcoRegionDisplayImage = New System.Windows.Forms.DataGridViewImageColumn
        Me.IndicatorID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.EcoRegionDisplayID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.EcoRegionDisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.EcoRegionDescription = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IndicatorName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IndicatorDescription = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IndicatorsCtxMenu.SuspendLayout()
        CType(Me.IndicatorsDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IndicatorsCtxMenu
        '
        Me.IndicatorsCtxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuCheckAll, Me.CtxMenuCheckSelected, Me.CtxMenuItemCheckRelevant, Me.ToolStripSeparator1, Me.CtxMenuUncheckAll, Me.CtxMenuUncheckSelected, Me.ToolStripSeparator2, Me.CtxMenuShowIndicatorID, Me.CtxMenuShowRunTypeDescription})
        Me.IndicatorsCtxMenu.Name = "IndicatorsCtxMenu"
        Me.IndicatorsCtxMenu.Size = New System.Drawing.Size(168, 192)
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
        'CtxMenuItemCheckRelevant
        '
        Me.CtxMenuItemCheckRelevant.Name = "CtxMenuItemCheckRelevant"
        Me.CtxMenuItemCheckRelevant.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuItemCheckRelevant.Text = "Check Relevant"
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(164, 6)
        '
        'CtxMenuShowIndicatorID
        '
        Me.CtxMenuShowIndicatorID.Name = "CtxMenuShowIndicatorID"
        Me.CtxMenuShowIndicatorID.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuShowIndicatorID.Text = "Show Indicator ID"
        '
        'CtxMenuShowRunTypeDescription
        '
        Me.CtxMenuShowRunTypeDescription.Name = "CtxMenuShowRunTypeDescription"
        Me.CtxMenuShowRunTypeDescription.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuShowRunTypeDescription.Text = "Show Eco Region"
        '
        'IndicatorsDataGrid
        '
        Me.IndicatorsDataGrid.AllowUserToAddRows = False
        Me.IndicatorsDataGrid.AllowUserToDeleteRows = False
        Me.IndicatorsDataGrid.AllowUserToResizeRows = False
        Me.IndicatorsDataGrid.BackgroundColor = System.Drawing.Color.White
        dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        dataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IndicatorsDataGrid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1
        Me.IndicatorsDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.IndicatorsDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IndicatorSelected, Me.EcoRegionDisplayImage, Me.IndicatorID, Me.EcoRegionDisplayID, Me.EcoRegionDisplayName, Me.EcoRegionDescription, Me.IndicatorName, Me.IndicatorDescription})
        Me.IndicatorsDataGrid.ContextMenuStrip = Me.IndicatorsCtxMenu
        Me.IndicatorsDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IndicatorsDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.IndicatorsDataGrid.Name = "IndicatorsDataGrid"
        Me.IndicatorsDataGrid.RowHeadersVisible = False
        Me.IndicatorsDataGrid.RowTemplate.Height = 20
        Me.IndicatorsDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.IndicatorsDataGrid.Size = New System.Drawing.Size(793, 235)
        Me.IndicatorsDataGrid.TabIndex = 0
        '
        'IndicatorSelected
        '
        Me.IndicatorSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.IndicatorSelected.DataPropertyName = "IndicatorSelected"
        Me.IndicatorSelected.HeaderText = ""
        Me.IndicatorSelected.MinimumWidth = 30
        Me.IndicatorSelected.Name = "IndicatorSelected"
        Me.IndicatorSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.IndicatorSelected.Width = 30
        '
        'EcoRegionDisplayImage
        '
        Me.EcoRegionDisplayImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.EcoRegionDisplayImage.DataPropertyName = "EcoRegionDisplayImage"
        Me.EcoRegionDisplayImage.HeaderText = ""
        Me.EcoRegionDisplayImage.MinimumWidth = 30
        Me.EcoRegionDisplayImage.Name = "EcoRegionDisplayImage"
        Me.EcoRegionDisplayImage.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.EcoRegionDisplayImage.Width = 30
        '
        'IndicatorID
        '
        Me.IndicatorID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IndicatorID.DataPropertyName = "IndicatorID"
        dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.IndicatorID.DefaultCellStyle = dataGridViewCellStyle2
        Me.IndicatorID.HeaderText = "Indicator ID"
        Me.IndicatorID.MinimumWidth = 70
        Me.IndicatorID.Name = "IndicatorID"
        Me.IndicatorID.ReadOnly = True
        Me.IndicatorID.Visible = False
        '
        'EcoRegionDisplayID
        '
        Me.EcoRegionDisplayID.DataPropertyName = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.HeaderText = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.MinimumWidth = 30
        Me.EcoRegionDisplayID.Name = "EcoRegionDisplayID"
        Me.EcoRegionDisplayID.Visible = False
        Me.EcoRegionDisplayID.Width = 30
        '
        'EcoRegionDisplayName
        '
        Me.EcoRegionDisplayName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.EcoRegionDisplayName.DataPropertyName = "EcoRegionDisplayName"
        Me.EcoRegionDisplayName.FillWeight = 20.0!
        Me.EcoRegionDisplayName.HeaderText = "Eco Region"
        Me.EcoRegionDisplayName.Name = "EcoRegionDisplayName"
        Me.EcoRegionDisplayName.ReadOnly = True
        Me.EcoRegionDisplayName.Visible = False
        '
        'EcoRegionDescription
        '
        Me.EcoRegionDescription.HeaderText = "EcoRegionDescription"
        Me.EcoRegionDescription.Name = "EcoRegionDescription"
        Me.EcoRegionDescription.Visible = False
        '
        'IndicatorName
        '
        Me.IndicatorName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.IndicatorName.DataPropertyName = "IndicatorName"
        Me.IndicatorName.FillWeight = 40.0!
        Me.IndicatorName.HeaderText = "Indicator Name"
        Me.IndicatorName.Name = "IndicatorName"
        Me.IndicatorName.ReadOnly = True
        '
        'IndicatorDescription
        '
        Me.IndicatorDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.IndicatorDescription.DataPropertyName = "IndicatorDescription"
        Me.IndicatorDescription.FillWeight = 60.0!
        Me.IndicatorDescription.HeaderText = "Indicator Description"
        Me.IndicatorDescription.Name = "IndicatorDescription"
        Me.IndicatorDescription.ReadOnly = True
        '
        'IndicatorsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.IndicatorsDataGrid)
        Me.Name = "IndicatorsControl"
        Me.Size = New System.Drawing.Size(793, 235)
        Me.IndicatorsCtxMenu.ResumeLayout(False)
        CType(Me.IndicatorsDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents IndicatorsDataGrid As UserInterface.IndicatorsDataGrid
    Friend WithEvents IndicatorsCtxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuCheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuCheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuUncheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuUncheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuShowIndicatorID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuShowRunTypeDescription As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndicatorSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents EcoRegionDisplayImage As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents IndicatorID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EcoRegionDisplayID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EcoRegionDisplayName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EcoRegionDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndicatorName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndicatorDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CtxMenuItemCheckRelevant As System.Windows.Forms.ToolStripMenuItem

End Class

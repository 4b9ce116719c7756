<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class YearsControl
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
        Me.CtxMenuYears = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuCheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuCheckSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuUncheckSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuCheckRelevant = New System.Windows.Forms.ToolStripMenuItem()
        Me.YearsDataGrid = New UserInterface.YearsDataGrid()
        Me.YearSelected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.YearValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CtxMenuYears.SuspendLayout()
        CType(Me.YearsDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CtxMenuYears
        '
        Me.CtxMenuYears.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuCheckAll, Me.CtxMenuCheckSelected, Me.CtxMenuCheckRelevant, Me.ToolStripSeparator1, Me.CtxMenuUncheckAll, Me.CtxMenuUncheckSelected})
        Me.CtxMenuYears.Name = "DatesCtxMenu"
        Me.CtxMenuYears.Size = New System.Drawing.Size(168, 142)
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
        'CtxMenuCheckRelevant
        '
        Me.CtxMenuCheckRelevant.Name = "CtxMenuCheckRelevant"
        Me.CtxMenuCheckRelevant.Size = New System.Drawing.Size(167, 22)
        Me.CtxMenuCheckRelevant.Text = "Check Relevant"
        '
        'YearsDataGrid
        '
        Me.YearsDataGrid.AllowUserToAddRows = False
        Me.YearsDataGrid.AllowUserToDeleteRows = False
        Me.YearsDataGrid.AllowUserToResizeRows = False
        Me.YearsDataGrid.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.YearsDataGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.YearsDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.YearsDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.YearSelected, Me.YearValue})
        Me.YearsDataGrid.ContextMenuStrip = Me.CtxMenuYears
        Me.YearsDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YearsDataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.YearsDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.YearsDataGrid.Name = "YearsDataGrid"
        Me.YearsDataGrid.RowHeadersVisible = False
        Me.YearsDataGrid.RowTemplate.Height = 18
        Me.YearsDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.YearsDataGrid.Size = New System.Drawing.Size(319, 214)
        Me.YearsDataGrid.TabIndex = 0
        '
        'YearSelected
        '
        Me.YearSelected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.YearSelected.DataPropertyName = "YearSelected"
        Me.YearSelected.HeaderText = ""
        Me.YearSelected.MinimumWidth = 30
        Me.YearSelected.Name = "YearSelected"
        Me.YearSelected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.YearSelected.Width = 30
        '
        'YearValue
        '
        Me.YearValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.YearValue.DataPropertyName = "YearValue"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.YearValue.DefaultCellStyle = DataGridViewCellStyle2
        Me.YearValue.HeaderText = "Year"
        Me.YearValue.Name = "YearValue"
        Me.YearValue.ReadOnly = True
        '
        'YearsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.YearsDataGrid)
        Me.Name = "YearsControl"
        Me.Size = New System.Drawing.Size(319, 214)
        Me.CtxMenuYears.ResumeLayout(False)
        CType(Me.YearsDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents YearsDataGrid As UserInterface.YearsDataGrid
    Friend WithEvents CtxMenuYears As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuCheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuCheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuUncheckAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuUncheckSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuCheckRelevant As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents YearValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

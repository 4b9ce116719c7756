<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HazardThresholdControl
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
        Dim DataGridViewCellStyle85 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle86 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle87 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle88 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle89 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle90 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.PanelHazardThresholds = New UserInterface.DoubleBufferedPanel()
        Me.HiddenLabelToFixScrollingProblems = New System.Windows.Forms.Label()
        Me.DataGridViewTransitionInfo = New System.Windows.Forms.DataGridView()
        Me.TransitionInfoDBColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TransitionInformationUnitNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TransitionInformationUnitValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextBoxBadYears = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxPrecedenceDescription = New System.Windows.Forms.TextBox()
        Me.DataGridViewRollupInfo = New System.Windows.Forms.DataGridView()
        Me.AnnualRollupDBColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AnnualRollupCountNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AnnualRollupCountValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextBoxGoodYears = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxNote = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelHazardThresholds.SuspendLayout()
        CType(Me.DataGridViewTransitionInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewRollupInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelHazardThresholds
        '
        Me.PanelHazardThresholds.AutoScroll = True
        Me.PanelHazardThresholds.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelHazardThresholds.Controls.Add(Me.HiddenLabelToFixScrollingProblems)
        Me.PanelHazardThresholds.Controls.Add(Me.DataGridViewTransitionInfo)
        Me.PanelHazardThresholds.Controls.Add(Me.TextBoxBadYears)
        Me.PanelHazardThresholds.Controls.Add(Me.Label1)
        Me.PanelHazardThresholds.Controls.Add(Me.TextBoxPrecedenceDescription)
        Me.PanelHazardThresholds.Controls.Add(Me.DataGridViewRollupInfo)
        Me.PanelHazardThresholds.Controls.Add(Me.TextBoxGoodYears)
        Me.PanelHazardThresholds.Controls.Add(Me.Label2)
        Me.PanelHazardThresholds.Controls.Add(Me.TextBoxNote)
        Me.PanelHazardThresholds.Controls.Add(Me.Label3)
        Me.PanelHazardThresholds.Controls.Add(Me.Label6)
        Me.PanelHazardThresholds.Controls.Add(Me.Label5)
        Me.PanelHazardThresholds.Controls.Add(Me.Label4)
        Me.PanelHazardThresholds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelHazardThresholds.Location = New System.Drawing.Point(0, 0)
        Me.PanelHazardThresholds.Name = "PanelHazardThresholds"
        Me.PanelHazardThresholds.Size = New System.Drawing.Size(352, 880)
        Me.PanelHazardThresholds.TabIndex = 4
        '
        'HiddenLabelToFixScrollingProblems
        '
        Me.HiddenLabelToFixScrollingProblems.AutoSize = True
        Me.HiddenLabelToFixScrollingProblems.Location = New System.Drawing.Point(14, 851)
        Me.HiddenLabelToFixScrollingProblems.Name = "HiddenLabelToFixScrollingProblems"
        Me.HiddenLabelToFixScrollingProblems.Size = New System.Drawing.Size(0, 13)
        Me.HiddenLabelToFixScrollingProblems.TabIndex = 4
        '
        'DataGridViewTransitionInfo
        '
        Me.DataGridViewTransitionInfo.AllowUserToAddRows = False
        Me.DataGridViewTransitionInfo.AllowUserToDeleteRows = False
        Me.DataGridViewTransitionInfo.AllowUserToResizeRows = False
        Me.DataGridViewTransitionInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewTransitionInfo.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle85.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle85.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle85.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle85.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle85.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle85.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle85.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTransitionInfo.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle85
        Me.DataGridViewTransitionInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewTransitionInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TransitionInfoDBColumnName, Me.TransitionInformationUnitNameColumn, Me.TransitionInformationUnitValueColumn})
        Me.DataGridViewTransitionInfo.Location = New System.Drawing.Point(17, 31)
        Me.DataGridViewTransitionInfo.Name = "DataGridViewTransitionInfo"
        Me.DataGridViewTransitionInfo.RowHeadersVisible = False
        Me.DataGridViewTransitionInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewTransitionInfo.Size = New System.Drawing.Size(315, 133)
        Me.DataGridViewTransitionInfo.TabIndex = 0
        '
        'TransitionInfoDBColumnName
        '
        Me.TransitionInfoDBColumnName.HeaderText = "TransitionDBColumnName"
        Me.TransitionInfoDBColumnName.Name = "TransitionInfoDBColumnName"
        Me.TransitionInfoDBColumnName.Visible = False
        '
        'TransitionInformationUnitNameColumn
        '
        Me.TransitionInformationUnitNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle86.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle86.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle86.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.TransitionInformationUnitNameColumn.DefaultCellStyle = DataGridViewCellStyle86
        Me.TransitionInformationUnitNameColumn.FillWeight = 70.0!
        Me.TransitionInformationUnitNameColumn.HeaderText = "Unit"
        Me.TransitionInformationUnitNameColumn.Name = "TransitionInformationUnitNameC" & _
            "olumn"
        Me.TransitionInformationUnitNameColumn.ReadOnly = True
        '
        'TransitionInformationUnitValueColumn
        '
        Me.TransitionInformationUnitValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle87.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.TransitionInformationUnitValueColumn.DefaultCellStyle = DataGridViewCellStyle87
        Me.TransitionInformationUnitValueColumn.FillWeight = 25.0!
        Me.TransitionInformationUnitValueColumn.HeaderText = "Value"
        Me.TransitionInformationUnitValueColumn.Name = "TransitionInformationUnitValueC" & _
            "olumn"
        '
        'TextBoxBadYears
        '
        Me.TextBoxBadYears.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxBadYears.Location = New System.Drawing.Point(17, 821)
        Me.TextBoxBadYears.Name = "TextBoxBadYears"
        Me.TextBoxBadYears.Size = New System.Drawing.Size(315, 20)
        Me.TextBoxBadYears.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Transition information (raw units):"
        '
        'TextBoxPrecedenceDescription
        '
        Me.TextBoxPrecedenceDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPrecedenceDescription.Location = New System.Drawing.Point(17, 645)
        Me.TextBoxPrecedenceDescription.Multiline = True
        Me.TextBoxPrecedenceDescription.Name = "TextBoxPrecedenceDescription"
        Me.TextBoxPrecedenceDescription.Size = New System.Drawing.Size(315, 92)
        Me.TextBoxPrecedenceDescription.TabIndex = 3
        '
        'DataGridViewRollupInfo
        '
        Me.DataGridViewRollupInfo.AllowUserToAddRows = False
        Me.DataGridViewRollupInfo.AllowUserToDeleteRows = False
        Me.DataGridViewRollupInfo.AllowUserToResizeRows = False
        Me.DataGridViewRollupInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewRollupInfo.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle88.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle88.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle88.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle88.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle88.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle88.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle88.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewRollupInfo.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle88
        Me.DataGridViewRollupInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewRollupInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AnnualRollupDBColumnName, Me.AnnualRollupCountNameColumn, Me.AnnualRollupCountValueColumn})
        Me.DataGridViewRollupInfo.Location = New System.Drawing.Point(17, 199)
        Me.DataGridViewRollupInfo.Name = "DataGridViewRollupInfo"
        Me.DataGridViewRollupInfo.RowHeadersVisible = False
        Me.DataGridViewRollupInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewRollupInfo.Size = New System.Drawing.Size(315, 287)
        Me.DataGridViewRollupInfo.TabIndex = 1
        '
        'AnnualRollupDBColumnName
        '
        Me.AnnualRollupDBColumnName.HeaderText = "AnnualRollupDBColumnName"
        Me.AnnualRollupDBColumnName.Name = "AnnualRollupDBColumnName"
        Me.AnnualRollupDBColumnName.Visible = False
        '
        'AnnualRollupCountNameColumn
        '
        Me.AnnualRollupCountNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle89.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle89.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle89.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.AnnualRollupCountNameColumn.DefaultCellStyle = DataGridViewCellStyle89
        Me.AnnualRollupCountNameColumn.FillWeight = 70.0!
        Me.AnnualRollupCountNameColumn.HeaderText = "Count"
        Me.AnnualRollupCountNameColumn.Name = "AnnualRollupCountNameColumn"
        Me.AnnualRollupCountNameColumn.ReadOnly = True
        '
        'AnnualRollupCountValueColumn
        '
        Me.AnnualRollupCountValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle90.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.AnnualRollupCountValueColumn.DefaultCellStyle = DataGridViewCellStyle90
        Me.AnnualRollupCountValueColumn.FillWeight = 25.0!
        Me.AnnualRollupCountValueColumn.HeaderText = "Value"
        Me.AnnualRollupCountValueColumn.Name = "AnnualRollupCountValueColumn"
        '
        'TextBoxGoodYears
        '
        Me.TextBoxGoodYears.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxGoodYears.Location = New System.Drawing.Point(17, 769)
        Me.TextBoxGoodYears.Name = "TextBoxGoodYears"
        Me.TextBoxGoodYears.Size = New System.Drawing.Size(315, 20)
        Me.TextBoxGoodYears.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 179)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(166, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Annual rollup information (counts):"
        '
        'TextBoxNote
        '
        Me.TextBoxNote.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxNote.Location = New System.Drawing.Point(17, 521)
        Me.TextBoxNote.Multiline = True
        Me.TextBoxNote.Name = "TextBoxNote"
        Me.TextBoxNote.Size = New System.Drawing.Size(315, 92)
        Me.TextBoxNote.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 502)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Note:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 802)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Bad years were:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 750)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Good years were:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 626)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(122, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Precedence description:"
        '
        'HazardThresholdControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.PanelHazardThresholds)
        Me.Name = "HazardThresholdControl"
        Me.Size = New System.Drawing.Size(352, 880)
        Me.PanelHazardThresholds.ResumeLayout(False)
        Me.PanelHazardThresholds.PerformLayout()
        CType(Me.DataGridViewTransitionInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewRollupInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGridViewTransitionInfo As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DataGridViewRollupInfo As System.Windows.Forms.DataGridView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNote As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrecedenceDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxGoodYears As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxBadYears As System.Windows.Forms.TextBox
    Friend WithEvents PanelHazardThresholds As UserInterface.DoubleBufferedPanel
    Friend WithEvents HiddenLabelToFixScrollingProblems As System.Windows.Forms.Label
    Friend WithEvents TransitionInfoDBColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TransitionInformationUnitNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TransitionInformationUnitValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AnnualRollupDBColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AnnualRollupCountNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AnnualRollupCountValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn

End Class

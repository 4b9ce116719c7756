<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Preferences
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
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PreferencesTabs = New System.Windows.Forms.TabControl()
        Me.ViewersTab = New System.Windows.Forms.TabPage()
        Me.btnResetViewer = New System.Windows.Forms.Button()
        Me.PrefsRollupGrid = New PrefsRollupGrid()
        Me.PrefsAnnualGrid = New PrefsAnnualGrid()
        Me.udMaxNumViewers = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PMNotApplyCmb = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ThreshBadCmb = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ThreshGoodCmb = New System.Windows.Forms.ComboBox()
        Me.ThreshWorCmb = New System.Windows.Forms.ComboBox()
        Me.NoDataCmb = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PredNotPossCmb = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GeneralGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CellBkCmb = New System.Windows.Forms.ComboBox()
        Me.WorkspaceCmb = New System.Windows.Forms.ComboBox()
        Me.HeadersCmb = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ReportsTab = New System.Windows.Forms.TabPage()
        Me.MaxReportsBox = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ShowInExcelChkBox = New System.Windows.Forms.CheckBox()
        Me.ReportVulture = New System.Windows.Forms.GroupBox()
        Me.DaysLabel = New System.Windows.Forms.Label()
        Me.DayCounter = New System.Windows.Forms.NumericUpDown()
        Me.DoNotDelBtn = New System.Windows.Forms.RadioButton()
        Me.AutoDelBtn = New System.Windows.Forms.RadioButton()
        Me.ChooseFolderBtn = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ReportsDirTextBox = New System.Windows.Forms.TextBox()
        Me.SpatialReportsTab = New System.Windows.Forms.TabPage()
        Me.grpPopup = New System.Windows.Forms.GroupBox()
        Me.lblChartAxisFontSize = New System.Windows.Forms.Label()
        Me.numChartAxisFontSize = New System.Windows.Forms.NumericUpDown()
        Me.numChartTitleFontSize = New System.Windows.Forms.NumericUpDown()
        Me.lblChartTitleFontSize = New System.Windows.Forms.Label()
        Me.numPopupHeight = New System.Windows.Forms.NumericUpDown()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.numPopupWidth = New System.Windows.Forms.NumericUpDown()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.grpTimeSeriesAnimation = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lblFastest = New System.Windows.Forms.Label()
        Me.sliderAnimationSpeed = New System.Windows.Forms.TrackBar()
        Me.lblAnimationSpeed = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblMinutes = New System.Windows.Forms.Label()
        Me.numCleanCacheInterval = New System.Windows.Forms.NumericUpDown()
        Me.lblCleanCacheInterval = New System.Windows.Forms.Label()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.numBasemapTransparency = New System.Windows.Forms.NumericUpDown()
        Me.lblBasemapTransparency = New System.Windows.Forms.Label()
        Me.lblMB = New System.Windows.Forms.Label()
        Me.numBasemapCacheSize = New System.Windows.Forms.NumericUpDown()
        Me.lblCacheSize = New System.Windows.Forms.Label()
        Me.cboBasemap = New System.Windows.Forms.ComboBox()
        Me.lblBasemap = New System.Windows.Forms.Label()
        Me.DatabaseTab = New System.Windows.Forms.TabPage()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.chkDBMakeReadOnly = New System.Windows.Forms.CheckBox()
        Me.chkPswdMask = New System.Windows.Forms.CheckBox()
        Me.txtDBName = New System.Windows.Forms.TextBox()
        Me.optDBConfigure = New System.Windows.Forms.RadioButton()
        Me.txtDBServer = New System.Windows.Forms.TextBox()
        Me.btnTestDB = New System.Windows.Forms.Button()
        Me.lblDBServer = New System.Windows.Forms.Label()
        Me.lblDBName = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDBPassword = New System.Windows.Forms.TextBox()
        Me.txtDBUserName = New System.Windows.Forms.TextBox()
        Me.optDBUseHosted = New System.Windows.Forms.RadioButton()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.ChooseFolderDlg = New System.Windows.Forms.FolderBrowserDialog()
        Me.PreferencesTabs.SuspendLayout()
        Me.ViewersTab.SuspendLayout()
        CType(Me.PrefsRollupGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrefsAnnualGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udMaxNumViewers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GeneralGroupBox.SuspendLayout()
        Me.ReportsTab.SuspendLayout()
        CType(Me.MaxReportsBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportVulture.SuspendLayout()
        CType(Me.DayCounter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SpatialReportsTab.SuspendLayout()
        Me.grpPopup.SuspendLayout()
        CType(Me.numChartAxisFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numChartTitleFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPopupHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPopupWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTimeSeriesAnimation.SuspendLayout()
        CType(Me.sliderAnimationSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.numCleanCacheInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBasemapTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBasemapCacheSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'PreferencesTabs
        '
        Me.PreferencesTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreferencesTabs.Controls.Add(Me.ViewersTab)
        Me.PreferencesTabs.Controls.Add(Me.ReportsTab)
        Me.PreferencesTabs.Controls.Add(Me.SpatialReportsTab)
        Me.PreferencesTabs.Controls.Add(Me.DatabaseTab)
        Me.PreferencesTabs.Location = New System.Drawing.Point(12, 18)
        Me.PreferencesTabs.Name = "PreferencesTabs"
        Me.PreferencesTabs.SelectedIndex = 0
        Me.PreferencesTabs.Size = New System.Drawing.Size(591, 408)
        Me.PreferencesTabs.TabIndex = 0
        '
        'ViewersTab
        '
        Me.ViewersTab.Controls.Add(Me.btnResetViewer)
        Me.ViewersTab.Controls.Add(Me.PrefsRollupGrid)
        Me.ViewersTab.Controls.Add(Me.PrefsAnnualGrid)
        Me.ViewersTab.Controls.Add(Me.udMaxNumViewers)
        Me.ViewersTab.Controls.Add(Me.Label14)
        Me.ViewersTab.Controls.Add(Me.GroupBox1)
        Me.ViewersTab.Controls.Add(Me.GeneralGroupBox)
        Me.ViewersTab.Location = New System.Drawing.Point(4, 22)
        Me.ViewersTab.Name = "ViewersTab"
        Me.ViewersTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ViewersTab.Size = New System.Drawing.Size(583, 382)
        Me.ViewersTab.TabIndex = 0
        Me.ViewersTab.Text = "Viewers"
        Me.ViewersTab.UseVisualStyleBackColor = True
        '
        'btnResetViewer
        '
        Me.btnResetViewer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetViewer.Location = New System.Drawing.Point(495, 350)
        Me.btnResetViewer.Name = "btnResetViewer"
        Me.btnResetViewer.Size = New System.Drawing.Size(72, 23)
        Me.btnResetViewer.TabIndex = 14
        Me.btnResetViewer.Text = "Reset"
        Me.btnResetViewer.UseVisualStyleBackColor = True
        '
        'PrefsRollupGrid
        '
        Me.PrefsRollupGrid.AllowUserToAddRows = False
        Me.PrefsRollupGrid.AllowUserToDeleteRows = False
        Me.PrefsRollupGrid.AllowUserToResizeColumns = False
        Me.PrefsRollupGrid.AllowUserToResizeRows = False
        Me.PrefsRollupGrid.BackgroundColor = System.Drawing.Color.White
        Me.PrefsRollupGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PrefsRollupGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.PrefsRollupGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PrefsRollupGrid.DefaultCellStyle = DataGridViewCellStyle14
        Me.PrefsRollupGrid.EnableHeadersVisualStyles = False
        Me.PrefsRollupGrid.IndicatorDescriptionColumnVisible = True
        Me.PrefsRollupGrid.IndicatorIDColumnVisible = False
        Me.PrefsRollupGrid.IndicatorNameColumnVisible = True
        Me.PrefsRollupGrid.Location = New System.Drawing.Point(298, 199)
        Me.PrefsRollupGrid.Name = "PrefsRollupGrid"
        Me.PrefsRollupGrid.PreferencesMode = False
        Me.PrefsRollupGrid.RowHeadersVisible = False
        Me.PrefsRollupGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.PrefsRollupGrid.RunIDColumnVisible = False
        Me.PrefsRollupGrid.ScenarioIDColumnVisible = False
        Me.PrefsRollupGrid.Size = New System.Drawing.Size(269, 140)
        Me.PrefsRollupGrid.TabIndex = 8
        Me.PrefsRollupGrid.TabStop = False
        '
        'PrefsAnnualGrid
        '
        Me.PrefsAnnualGrid.AllowUserToAddRows = False
        Me.PrefsAnnualGrid.AllowUserToDeleteRows = False
        Me.PrefsAnnualGrid.AllowUserToResizeColumns = False
        Me.PrefsAnnualGrid.AllowUserToResizeRows = False
        Me.PrefsAnnualGrid.BackgroundColor = System.Drawing.Color.White
        Me.PrefsAnnualGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PrefsAnnualGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.PrefsAnnualGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PrefsAnnualGrid.DefaultCellStyle = DataGridViewCellStyle16
        Me.PrefsAnnualGrid.EnableHeadersVisualStyles = False
        Me.PrefsAnnualGrid.IndicatorDescriptionColumnVisible = True
        Me.PrefsAnnualGrid.IndicatorIDColumnVisible = False
        Me.PrefsAnnualGrid.IndicatorNameColumnVisible = True
        Me.PrefsAnnualGrid.Location = New System.Drawing.Point(13, 199)
        Me.PrefsAnnualGrid.Name = "PrefsAnnualGrid"
        Me.PrefsAnnualGrid.PreferencesMode = False
        Me.PrefsAnnualGrid.RowHeadersVisible = False
        Me.PrefsAnnualGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.PrefsAnnualGrid.RunIDColumnVisible = False
        Me.PrefsAnnualGrid.ScenarioIDColumnVisible = False
        Me.PrefsAnnualGrid.Size = New System.Drawing.Size(269, 140)
        Me.PrefsAnnualGrid.TabIndex = 7
        Me.PrefsAnnualGrid.TabStop = False
        '
        'udMaxNumViewers
        '
        Me.udMaxNumViewers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.udMaxNumViewers.Location = New System.Drawing.Point(176, 350)
        Me.udMaxNumViewers.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.udMaxNumViewers.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udMaxNumViewers.Name = "udMaxNumViewers"
        Me.udMaxNumViewers.ReadOnly = True
        Me.udMaxNumViewers.Size = New System.Drawing.Size(57, 20)
        Me.udMaxNumViewers.TabIndex = 10
        Me.udMaxNumViewers.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(20, 352)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(146, 13)
        Me.Label14.TabIndex = 9
        Me.Label14.Text = "Maximum Number of Viewers:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PMNotApplyCmb)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.ThreshBadCmb)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.ThreshGoodCmb)
        Me.GroupBox1.Controls.Add(Me.ThreshWorCmb)
        Me.GroupBox1.Controls.Add(Me.NoDataCmb)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.PredNotPossCmb)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(269, 181)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Performance Measure Thresholds"
        '
        'PMNotApplyCmb
        '
        Me.PMNotApplyCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PMNotApplyCmb.FormattingEnabled = True
        Me.PMNotApplyCmb.Location = New System.Drawing.Point(141, 94)
        Me.PMNotApplyCmb.Name = "PMNotApplyCmb"
        Me.PMNotApplyCmb.Size = New System.Drawing.Size(113, 21)
        Me.PMNotApplyCmb.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(139, 125)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "No Data Available"
        '
        'ThreshBadCmb
        '
        Me.ThreshBadCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ThreshBadCmb.FormattingEnabled = True
        Me.ThreshBadCmb.Location = New System.Drawing.Point(10, 44)
        Me.ThreshBadCmb.Name = "ThreshBadCmb"
        Me.ThreshBadCmb.Size = New System.Drawing.Size(113, 21)
        Me.ThreshBadCmb.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(139, 75)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(98, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "PM Does not Apply"
        '
        'ThreshGoodCmb
        '
        Me.ThreshGoodCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ThreshGoodCmb.FormattingEnabled = True
        Me.ThreshGoodCmb.Location = New System.Drawing.Point(10, 144)
        Me.ThreshGoodCmb.Name = "ThreshGoodCmb"
        Me.ThreshGoodCmb.Size = New System.Drawing.Size(113, 21)
        Me.ThreshGoodCmb.TabIndex = 9
        '
        'ThreshWorCmb
        '
        Me.ThreshWorCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ThreshWorCmb.FormattingEnabled = True
        Me.ThreshWorCmb.Location = New System.Drawing.Point(11, 94)
        Me.ThreshWorCmb.Name = "ThreshWorCmb"
        Me.ThreshWorCmb.Size = New System.Drawing.Size(113, 21)
        Me.ThreshWorCmb.TabIndex = 5
        '
        'NoDataCmb
        '
        Me.NoDataCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NoDataCmb.FormattingEnabled = True
        Me.NoDataCmb.Location = New System.Drawing.Point(141, 144)
        Me.NoDataCmb.Name = "NoDataCmb"
        Me.NoDataCmb.Size = New System.Drawing.Size(113, 21)
        Me.NoDataCmb.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Poor"
        '
        'PredNotPossCmb
        '
        Me.PredNotPossCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PredNotPossCmb.FormattingEnabled = True
        Me.PredNotPossCmb.Location = New System.Drawing.Point(141, 44)
        Me.PredNotPossCmb.Name = "PredNotPossCmb"
        Me.PredNotPossCmb.Size = New System.Drawing.Size(113, 21)
        Me.PredNotPossCmb.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 125)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Good"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Fair"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(139, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(116, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Prediction Not Possible"
        '
        'GeneralGroupBox
        '
        Me.GeneralGroupBox.Controls.Add(Me.Label4)
        Me.GeneralGroupBox.Controls.Add(Me.Label5)
        Me.GeneralGroupBox.Controls.Add(Me.CellBkCmb)
        Me.GeneralGroupBox.Controls.Add(Me.WorkspaceCmb)
        Me.GeneralGroupBox.Controls.Add(Me.HeadersCmb)
        Me.GeneralGroupBox.Controls.Add(Me.Label10)
        Me.GeneralGroupBox.Location = New System.Drawing.Point(299, 12)
        Me.GeneralGroupBox.Name = "GeneralGroupBox"
        Me.GeneralGroupBox.Size = New System.Drawing.Size(269, 181)
        Me.GeneralGroupBox.TabIndex = 13
        Me.GeneralGroupBox.TabStop = False
        Me.GeneralGroupBox.Text = "General"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Viewer Background"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 75)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Viewer Text Background"
        '
        'CellBkCmb
        '
        Me.CellBkCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CellBkCmb.FormattingEnabled = True
        Me.CellBkCmb.Location = New System.Drawing.Point(10, 94)
        Me.CellBkCmb.Name = "CellBkCmb"
        Me.CellBkCmb.Size = New System.Drawing.Size(244, 21)
        Me.CellBkCmb.TabIndex = 4
        '
        'WorkspaceCmb
        '
        Me.WorkspaceCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WorkspaceCmb.FormattingEnabled = True
        Me.WorkspaceCmb.Location = New System.Drawing.Point(10, 44)
        Me.WorkspaceCmb.Name = "WorkspaceCmb"
        Me.WorkspaceCmb.Size = New System.Drawing.Size(245, 21)
        Me.WorkspaceCmb.TabIndex = 2
        '
        'HeadersCmb
        '
        Me.HeadersCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HeadersCmb.FormattingEnabled = True
        Me.HeadersCmb.Location = New System.Drawing.Point(10, 144)
        Me.HeadersCmb.Name = "HeadersCmb"
        Me.HeadersCmb.Size = New System.Drawing.Size(244, 21)
        Me.HeadersCmb.TabIndex = 6
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 125)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(158, 13)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "Viewer Header Cell Background"
        '
        'ReportsTab
        '
        Me.ReportsTab.Controls.Add(Me.MaxReportsBox)
        Me.ReportsTab.Controls.Add(Me.Label11)
        Me.ReportsTab.Controls.Add(Me.ShowInExcelChkBox)
        Me.ReportsTab.Controls.Add(Me.ReportVulture)
        Me.ReportsTab.Controls.Add(Me.ChooseFolderBtn)
        Me.ReportsTab.Controls.Add(Me.Label6)
        Me.ReportsTab.Controls.Add(Me.ReportsDirTextBox)
        Me.ReportsTab.Location = New System.Drawing.Point(4, 22)
        Me.ReportsTab.Name = "ReportsTab"
        Me.ReportsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ReportsTab.Size = New System.Drawing.Size(583, 382)
        Me.ReportsTab.TabIndex = 1
        Me.ReportsTab.Text = "Reports"
        Me.ReportsTab.UseVisualStyleBackColor = True
        '
        'MaxReportsBox
        '
        Me.MaxReportsBox.Location = New System.Drawing.Point(269, 210)
        Me.MaxReportsBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.MaxReportsBox.Name = "MaxReportsBox"
        Me.MaxReportsBox.ReadOnly = True
        Me.MaxReportsBox.Size = New System.Drawing.Size(65, 20)
        Me.MaxReportsBox.TabIndex = 5
        Me.MaxReportsBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(11, 212)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(240, 13)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Maximum Number of Reports Generated at Once:"
        '
        'ShowInExcelChkBox
        '
        Me.ShowInExcelChkBox.AutoSize = True
        Me.ShowInExcelChkBox.Checked = True
        Me.ShowInExcelChkBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowInExcelChkBox.Location = New System.Drawing.Point(14, 245)
        Me.ShowInExcelChkBox.Name = "ShowInExcelChkBox"
        Me.ShowInExcelChkBox.Size = New System.Drawing.Size(217, 17)
        Me.ShowInExcelChkBox.TabIndex = 6
        Me.ShowInExcelChkBox.Text = "Show Reports in Excel Upon Completion"
        Me.ShowInExcelChkBox.UseVisualStyleBackColor = True
        '
        'ReportVulture
        '
        Me.ReportVulture.Controls.Add(Me.DaysLabel)
        Me.ReportVulture.Controls.Add(Me.DayCounter)
        Me.ReportVulture.Controls.Add(Me.DoNotDelBtn)
        Me.ReportVulture.Controls.Add(Me.AutoDelBtn)
        Me.ReportVulture.Location = New System.Drawing.Point(14, 96)
        Me.ReportVulture.Name = "ReportVulture"
        Me.ReportVulture.Size = New System.Drawing.Size(472, 94)
        Me.ReportVulture.TabIndex = 3
        Me.ReportVulture.TabStop = False
        Me.ReportVulture.Text = "Automatic Report File Management"
        '
        'DaysLabel
        '
        Me.DaysLabel.AutoSize = True
        Me.DaysLabel.Location = New System.Drawing.Point(326, 31)
        Me.DaysLabel.Name = "DaysLabel"
        Me.DaysLabel.Size = New System.Drawing.Size(31, 13)
        Me.DaysLabel.TabIndex = 2
        Me.DaysLabel.Text = "Days"
        '
        'DayCounter
        '
        Me.DayCounter.Location = New System.Drawing.Point(255, 29)
        Me.DayCounter.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.DayCounter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.DayCounter.Name = "DayCounter"
        Me.DayCounter.ReadOnly = True
        Me.DayCounter.Size = New System.Drawing.Size(65, 20)
        Me.DayCounter.TabIndex = 1
        Me.DayCounter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'DoNotDelBtn
        '
        Me.DoNotDelBtn.AutoSize = True
        Me.DoNotDelBtn.Location = New System.Drawing.Point(7, 61)
        Me.DoNotDelBtn.Name = "DoNotDelBtn"
        Me.DoNotDelBtn.Size = New System.Drawing.Size(196, 17)
        Me.DoNotDelBtn.TabIndex = 3
        Me.DoNotDelBtn.Text = "Do not Automatically Delete Reports"
        Me.DoNotDelBtn.UseVisualStyleBackColor = True
        '
        'AutoDelBtn
        '
        Me.AutoDelBtn.AutoSize = True
        Me.AutoDelBtn.Checked = True
        Me.AutoDelBtn.Location = New System.Drawing.Point(7, 29)
        Me.AutoDelBtn.Name = "AutoDelBtn"
        Me.AutoDelBtn.Size = New System.Drawing.Size(220, 17)
        Me.AutoDelBtn.TabIndex = 0
        Me.AutoDelBtn.TabStop = True
        Me.AutoDelBtn.Text = "Automatically Delete Reports Older Than:"
        Me.AutoDelBtn.UseVisualStyleBackColor = True
        '
        'ChooseFolderBtn
        '
        Me.ChooseFolderBtn.Location = New System.Drawing.Point(492, 47)
        Me.ChooseFolderBtn.Name = "ChooseFolderBtn"
        Me.ChooseFolderBtn.Size = New System.Drawing.Size(26, 23)
        Me.ChooseFolderBtn.TabIndex = 2
        Me.ChooseFolderBtn.Text = "..."
        Me.ChooseFolderBtn.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 29)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(128, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Store Finished Reports in:"
        '
        'ReportsDirTextBox
        '
        Me.ReportsDirTextBox.Location = New System.Drawing.Point(14, 49)
        Me.ReportsDirTextBox.Name = "ReportsDirTextBox"
        Me.ReportsDirTextBox.ReadOnly = True
        Me.ReportsDirTextBox.Size = New System.Drawing.Size(472, 20)
        Me.ReportsDirTextBox.TabIndex = 1
        '
        'SpatialReportsTab
        '
        Me.SpatialReportsTab.Controls.Add(Me.grpPopup)
        Me.SpatialReportsTab.Controls.Add(Me.grpTimeSeriesAnimation)
        Me.SpatialReportsTab.Controls.Add(Me.GroupBox2)
        Me.SpatialReportsTab.Location = New System.Drawing.Point(4, 22)
        Me.SpatialReportsTab.Name = "SpatialReportsTab"
        Me.SpatialReportsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SpatialReportsTab.Size = New System.Drawing.Size(583, 382)
        Me.SpatialReportsTab.TabIndex = 3
        Me.SpatialReportsTab.Text = "Spatial Reports"
        Me.SpatialReportsTab.UseVisualStyleBackColor = True
        '
        'grpPopup
        '
        Me.grpPopup.Controls.Add(Me.lblChartAxisFontSize)
        Me.grpPopup.Controls.Add(Me.numChartAxisFontSize)
        Me.grpPopup.Controls.Add(Me.numChartTitleFontSize)
        Me.grpPopup.Controls.Add(Me.lblChartTitleFontSize)
        Me.grpPopup.Controls.Add(Me.numPopupHeight)
        Me.grpPopup.Controls.Add(Me.lblHeight)
        Me.grpPopup.Controls.Add(Me.numPopupWidth)
        Me.grpPopup.Controls.Add(Me.lblWidth)
        Me.grpPopup.Location = New System.Drawing.Point(7, 222)
        Me.grpPopup.Name = "grpPopup"
        Me.grpPopup.Size = New System.Drawing.Size(569, 129)
        Me.grpPopup.TabIndex = 2
        Me.grpPopup.TabStop = False
        Me.grpPopup.Text = "Popup"
        '
        'lblChartAxisFontSize
        '
        Me.lblChartAxisFontSize.AutoSize = True
        Me.lblChartAxisFontSize.Location = New System.Drawing.Point(8, 99)
        Me.lblChartAxisFontSize.Name = "lblChartAxisFontSize"
        Me.lblChartAxisFontSize.Size = New System.Drawing.Size(98, 13)
        Me.lblChartAxisFontSize.TabIndex = 11
        Me.lblChartAxisFontSize.Text = "Chart axis font size:"
        '
        'numChartAxisFontSize
        '
        Me.numChartAxisFontSize.Location = New System.Drawing.Point(132, 97)
        Me.numChartAxisFontSize.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.numChartAxisFontSize.Name = "numChartAxisFontSize"
        Me.numChartAxisFontSize.Size = New System.Drawing.Size(65, 20)
        Me.numChartAxisFontSize.TabIndex = 10
        Me.numChartAxisFontSize.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'numChartTitleFontSize
        '
        Me.numChartTitleFontSize.Location = New System.Drawing.Point(132, 71)
        Me.numChartTitleFontSize.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.numChartTitleFontSize.Name = "numChartTitleFontSize"
        Me.numChartTitleFontSize.Size = New System.Drawing.Size(65, 20)
        Me.numChartTitleFontSize.TabIndex = 9
        Me.numChartTitleFontSize.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'lblChartTitleFontSize
        '
        Me.lblChartTitleFontSize.AutoSize = True
        Me.lblChartTitleFontSize.Location = New System.Drawing.Point(8, 73)
        Me.lblChartTitleFontSize.Name = "lblChartTitleFontSize"
        Me.lblChartTitleFontSize.Size = New System.Drawing.Size(96, 13)
        Me.lblChartTitleFontSize.TabIndex = 8
        Me.lblChartTitleFontSize.Text = "Chart title font size:"
        '
        'numPopupHeight
        '
        Me.numPopupHeight.Location = New System.Drawing.Point(132, 45)
        Me.numPopupHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numPopupHeight.Minimum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numPopupHeight.Name = "numPopupHeight"
        Me.numPopupHeight.Size = New System.Drawing.Size(65, 20)
        Me.numPopupHeight.TabIndex = 7
        Me.numPopupHeight.Value = New Decimal(New Integer() {300, 0, 0, 0})
        '
        'lblHeight
        '
        Me.lblHeight.AutoSize = True
        Me.lblHeight.Location = New System.Drawing.Point(8, 47)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(41, 13)
        Me.lblHeight.TabIndex = 6
        Me.lblHeight.Text = "Height:"
        '
        'numPopupWidth
        '
        Me.numPopupWidth.Location = New System.Drawing.Point(132, 19)
        Me.numPopupWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numPopupWidth.Minimum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numPopupWidth.Name = "numPopupWidth"
        Me.numPopupWidth.Size = New System.Drawing.Size(65, 20)
        Me.numPopupWidth.TabIndex = 5
        Me.numPopupWidth.Value = New Decimal(New Integer() {300, 0, 0, 0})
        '
        'lblWidth
        '
        Me.lblWidth.AutoSize = True
        Me.lblWidth.Location = New System.Drawing.Point(8, 21)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(38, 13)
        Me.lblWidth.TabIndex = 4
        Me.lblWidth.Text = "Width:"
        '
        'grpTimeSeriesAnimation
        '
        Me.grpTimeSeriesAnimation.Controls.Add(Me.Label17)
        Me.grpTimeSeriesAnimation.Controls.Add(Me.lblFastest)
        Me.grpTimeSeriesAnimation.Controls.Add(Me.sliderAnimationSpeed)
        Me.grpTimeSeriesAnimation.Controls.Add(Me.lblAnimationSpeed)
        Me.grpTimeSeriesAnimation.Location = New System.Drawing.Point(7, 144)
        Me.grpTimeSeriesAnimation.Name = "grpTimeSeriesAnimation"
        Me.grpTimeSeriesAnimation.Size = New System.Drawing.Size(570, 72)
        Me.grpTimeSeriesAnimation.TabIndex = 1
        Me.grpTimeSeriesAnimation.TabStop = False
        Me.grpTimeSeriesAnimation.Text = "Time-series animation"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(537, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(27, 13)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Fast"
        '
        'lblFastest
        '
        Me.lblFastest.AutoSize = True
        Me.lblFastest.Location = New System.Drawing.Point(129, 16)
        Me.lblFastest.Name = "lblFastest"
        Me.lblFastest.Size = New System.Drawing.Size(30, 13)
        Me.lblFastest.TabIndex = 2
        Me.lblFastest.Text = "Slow"
        '
        'sliderAnimationSpeed
        '
        Me.sliderAnimationSpeed.AutoSize = False
        Me.sliderAnimationSpeed.Location = New System.Drawing.Point(132, 32)
        Me.sliderAnimationSpeed.Name = "sliderAnimationSpeed"
        Me.sliderAnimationSpeed.Size = New System.Drawing.Size(432, 25)
        Me.sliderAnimationSpeed.TabIndex = 1
        '
        'lblAnimationSpeed
        '
        Me.lblAnimationSpeed.AutoSize = True
        Me.lblAnimationSpeed.Location = New System.Drawing.Point(8, 32)
        Me.lblAnimationSpeed.Name = "lblAnimationSpeed"
        Me.lblAnimationSpeed.Size = New System.Drawing.Size(88, 13)
        Me.lblAnimationSpeed.TabIndex = 0
        Me.lblAnimationSpeed.Text = "Animation speed:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lblMinutes)
        Me.GroupBox2.Controls.Add(Me.numCleanCacheInterval)
        Me.GroupBox2.Controls.Add(Me.lblCleanCacheInterval)
        Me.GroupBox2.Controls.Add(Me.lblPercent)
        Me.GroupBox2.Controls.Add(Me.numBasemapTransparency)
        Me.GroupBox2.Controls.Add(Me.lblBasemapTransparency)
        Me.GroupBox2.Controls.Add(Me.lblMB)
        Me.GroupBox2.Controls.Add(Me.numBasemapCacheSize)
        Me.GroupBox2.Controls.Add(Me.lblCacheSize)
        Me.GroupBox2.Controls.Add(Me.cboBasemap)
        Me.GroupBox2.Controls.Add(Me.lblBasemap)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 7)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(570, 131)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Basemaps"
        '
        'lblMinutes
        '
        Me.lblMinutes.AutoSize = True
        Me.lblMinutes.Location = New System.Drawing.Point(203, 101)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Size = New System.Drawing.Size(43, 13)
        Me.lblMinutes.TabIndex = 10
        Me.lblMinutes.Text = "minutes"
        '
        'numCleanCacheInterval
        '
        Me.numCleanCacheInterval.Location = New System.Drawing.Point(132, 99)
        Me.numCleanCacheInterval.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.numCleanCacheInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCleanCacheInterval.Name = "numCleanCacheInterval"
        Me.numCleanCacheInterval.Size = New System.Drawing.Size(65, 20)
        Me.numCleanCacheInterval.TabIndex = 9
        Me.numCleanCacheInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lblCleanCacheInterval
        '
        Me.lblCleanCacheInterval.AutoSize = True
        Me.lblCleanCacheInterval.Location = New System.Drawing.Point(8, 101)
        Me.lblCleanCacheInterval.Name = "lblCleanCacheInterval"
        Me.lblCleanCacheInterval.Size = New System.Drawing.Size(102, 13)
        Me.lblCleanCacheInterval.TabIndex = 8
        Me.lblCleanCacheInterval.Text = "Clean cache every :"
        '
        'lblPercent
        '
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Location = New System.Drawing.Point(203, 49)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(15, 13)
        Me.lblPercent.TabIndex = 7
        Me.lblPercent.Text = "%"
        '
        'numBasemapTransparency
        '
        Me.numBasemapTransparency.Location = New System.Drawing.Point(132, 47)
        Me.numBasemapTransparency.Name = "numBasemapTransparency"
        Me.numBasemapTransparency.Size = New System.Drawing.Size(65, 20)
        Me.numBasemapTransparency.TabIndex = 6
        '
        'lblBasemapTransparency
        '
        Me.lblBasemapTransparency.AutoSize = True
        Me.lblBasemapTransparency.Location = New System.Drawing.Point(8, 49)
        Me.lblBasemapTransparency.Name = "lblBasemapTransparency"
        Me.lblBasemapTransparency.Size = New System.Drawing.Size(118, 13)
        Me.lblBasemapTransparency.TabIndex = 5
        Me.lblBasemapTransparency.Text = "Basemap transparency:"
        '
        'lblMB
        '
        Me.lblMB.AutoSize = True
        Me.lblMB.Location = New System.Drawing.Point(203, 75)
        Me.lblMB.Name = "lblMB"
        Me.lblMB.Size = New System.Drawing.Size(23, 13)
        Me.lblMB.TabIndex = 4
        Me.lblMB.Text = "MB"
        '
        'numBasemapCacheSize
        '
        Me.numBasemapCacheSize.Location = New System.Drawing.Point(132, 73)
        Me.numBasemapCacheSize.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.numBasemapCacheSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numBasemapCacheSize.Name = "numBasemapCacheSize"
        Me.numBasemapCacheSize.Size = New System.Drawing.Size(65, 20)
        Me.numBasemapCacheSize.TabIndex = 3
        Me.numBasemapCacheSize.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lblCacheSize
        '
        Me.lblCacheSize.AutoSize = True
        Me.lblCacheSize.Location = New System.Drawing.Point(8, 75)
        Me.lblCacheSize.Name = "lblCacheSize"
        Me.lblCacheSize.Size = New System.Drawing.Size(108, 13)
        Me.lblCacheSize.TabIndex = 2
        Me.lblCacheSize.Text = "Basemap cache size:"
        '
        'cboBasemap
        '
        Me.cboBasemap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBasemap.FormattingEnabled = True
        Me.cboBasemap.Items.AddRange(New Object() {"National Geographic", "Imagery"})
        Me.cboBasemap.Location = New System.Drawing.Point(132, 20)
        Me.cboBasemap.Name = "cboBasemap"
        Me.cboBasemap.Size = New System.Drawing.Size(432, 21)
        Me.cboBasemap.TabIndex = 1
        '
        'lblBasemap
        '
        Me.lblBasemap.AutoSize = True
        Me.lblBasemap.Location = New System.Drawing.Point(8, 23)
        Me.lblBasemap.Name = "lblBasemap"
        Me.lblBasemap.Size = New System.Drawing.Size(54, 13)
        Me.lblBasemap.TabIndex = 0
        Me.lblBasemap.Text = "Basemap:"
        '
        'DatabaseTab
        '
        Me.DatabaseTab.Controls.Add(Me.CheckBox2)
        Me.DatabaseTab.Controls.Add(Me.Label15)
        Me.DatabaseTab.Controls.Add(Me.Label16)
        Me.DatabaseTab.Controls.Add(Me.TextBox1)
        Me.DatabaseTab.Controls.Add(Me.TextBox2)
        Me.DatabaseTab.Controls.Add(Me.RadioButton1)
        Me.DatabaseTab.Controls.Add(Me.chkDBMakeReadOnly)
        Me.DatabaseTab.Controls.Add(Me.chkPswdMask)
        Me.DatabaseTab.Controls.Add(Me.txtDBName)
        Me.DatabaseTab.Controls.Add(Me.optDBConfigure)
        Me.DatabaseTab.Controls.Add(Me.txtDBServer)
        Me.DatabaseTab.Controls.Add(Me.btnTestDB)
        Me.DatabaseTab.Controls.Add(Me.lblDBServer)
        Me.DatabaseTab.Controls.Add(Me.lblDBName)
        Me.DatabaseTab.Controls.Add(Me.Label13)
        Me.DatabaseTab.Controls.Add(Me.Label12)
        Me.DatabaseTab.Controls.Add(Me.txtDBPassword)
        Me.DatabaseTab.Controls.Add(Me.txtDBUserName)
        Me.DatabaseTab.Controls.Add(Me.optDBUseHosted)
        Me.DatabaseTab.Location = New System.Drawing.Point(4, 22)
        Me.DatabaseTab.Name = "DatabaseTab"
        Me.DatabaseTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DatabaseTab.Size = New System.Drawing.Size(583, 382)
        Me.DatabaseTab.TabIndex = 2
        Me.DatabaseTab.Text = "Database"
        Me.DatabaseTab.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(458, 109)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(101, 17)
        Me.CheckBox2.TabIndex = 18
        Me.CheckBox2.Text = "Mask Password"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(37, 84)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(56, 13)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "SQL User:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(37, 109)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 13)
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "Password:"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(106, 106)
        Me.TextBox1.MaxLength = 50
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(336, 20)
        Me.TextBox1.TabIndex = 17
        Me.TextBox1.UseSystemPasswordChar = True
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(106, 81)
        Me.TextBox2.MaxLength = 50
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(453, 20)
        Me.TextBox2.TabIndex = 15
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(16, 54)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(205, 17)
        Me.RadioButton1.TabIndex = 13
        Me.RadioButton1.Text = "Normal login on hosted EFT Database"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'chkDBMakeReadOnly
        '
        Me.chkDBMakeReadOnly.AutoSize = True
        Me.chkDBMakeReadOnly.Location = New System.Drawing.Point(197, 272)
        Me.chkDBMakeReadOnly.Name = "chkDBMakeReadOnly"
        Me.chkDBMakeReadOnly.Size = New System.Drawing.Size(124, 17)
        Me.chkDBMakeReadOnly.TabIndex = 11
        Me.chkDBMakeReadOnly.Text = "Make DB Read Only"
        Me.chkDBMakeReadOnly.UseVisualStyleBackColor = True
        '
        'chkPswdMask
        '
        Me.chkPswdMask.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPswdMask.AutoSize = True
        Me.chkPswdMask.Checked = True
        Me.chkPswdMask.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPswdMask.Location = New System.Drawing.Point(458, 245)
        Me.chkPswdMask.Name = "chkPswdMask"
        Me.chkPswdMask.Size = New System.Drawing.Size(101, 17)
        Me.chkPswdMask.TabIndex = 10
        Me.chkPswdMask.Text = "Mask Password"
        Me.chkPswdMask.UseVisualStyleBackColor = True
        '
        'txtDBName
        '
        Me.txtDBName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBName.Location = New System.Drawing.Point(106, 192)
        Me.txtDBName.MaxLength = 50
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(453, 20)
        Me.txtDBName.TabIndex = 5
        '
        'optDBConfigure
        '
        Me.optDBConfigure.AutoSize = True
        Me.optDBConfigure.Location = New System.Drawing.Point(16, 143)
        Me.optDBConfigure.Name = "optDBConfigure"
        Me.optDBConfigure.Size = New System.Drawing.Size(119, 17)
        Me.optDBConfigure.TabIndex = 1
        Me.optDBConfigure.Text = "Configure Database"
        Me.optDBConfigure.UseVisualStyleBackColor = True
        '
        'txtDBServer
        '
        Me.txtDBServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBServer.Location = New System.Drawing.Point(106, 167)
        Me.txtDBServer.MaxLength = 50
        Me.txtDBServer.Name = "txtDBServer"
        Me.txtDBServer.Size = New System.Drawing.Size(453, 20)
        Me.txtDBServer.TabIndex = 3
        '
        'btnTestDB
        '
        Me.btnTestDB.Location = New System.Drawing.Point(106, 268)
        Me.btnTestDB.Name = "btnTestDB"
        Me.btnTestDB.Size = New System.Drawing.Size(75, 23)
        Me.btnTestDB.TabIndex = 12
        Me.btnTestDB.Text = "Test"
        Me.btnTestDB.UseVisualStyleBackColor = True
        '
        'lblDBServer
        '
        Me.lblDBServer.AutoSize = True
        Me.lblDBServer.Location = New System.Drawing.Point(52, 170)
        Me.lblDBServer.Name = "lblDBServer"
        Me.lblDBServer.Size = New System.Drawing.Size(41, 13)
        Me.lblDBServer.TabIndex = 2
        Me.lblDBServer.Text = "Server:"
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.Location = New System.Drawing.Point(37, 195)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(56, 13)
        Me.lblDBName.TabIndex = 4
        Me.lblDBName.Text = "Database:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(37, 220)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "SQL User:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(37, 245)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(56, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Password:"
        '
        'txtDBPassword
        '
        Me.txtDBPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBPassword.Location = New System.Drawing.Point(106, 242)
        Me.txtDBPassword.MaxLength = 50
        Me.txtDBPassword.Name = "txtDBPassword"
        Me.txtDBPassword.Size = New System.Drawing.Size(336, 20)
        Me.txtDBPassword.TabIndex = 9
        Me.txtDBPassword.UseSystemPasswordChar = True
        '
        'txtDBUserName
        '
        Me.txtDBUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDBUserName.Location = New System.Drawing.Point(106, 217)
        Me.txtDBUserName.MaxLength = 50
        Me.txtDBUserName.Name = "txtDBUserName"
        Me.txtDBUserName.Size = New System.Drawing.Size(453, 20)
        Me.txtDBUserName.TabIndex = 7
        '
        'optDBUseHosted
        '
        Me.optDBUseHosted.AutoSize = True
        Me.optDBUseHosted.Location = New System.Drawing.Point(16, 20)
        Me.optDBUseHosted.Name = "optDBUseHosted"
        Me.optDBUseHosted.Size = New System.Drawing.Size(276, 17)
        Me.optDBUseHosted.TabIndex = 0
        Me.optDBUseHosted.Text = "Anonymous login to hosted EFT Database (read-only)"
        Me.optDBUseHosted.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKBtn.Location = New System.Drawing.Point(447, 432)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 1
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(528, 432)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'ChooseFolderDlg
        '
        Me.ChooseFolderDlg.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'Preferences
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(614, 465)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.PreferencesTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Preferences"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        Me.PreferencesTabs.ResumeLayout(False)
        Me.ViewersTab.ResumeLayout(False)
        Me.ViewersTab.PerformLayout()
        CType(Me.PrefsRollupGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrefsAnnualGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udMaxNumViewers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GeneralGroupBox.ResumeLayout(False)
        Me.GeneralGroupBox.PerformLayout()
        Me.ReportsTab.ResumeLayout(False)
        Me.ReportsTab.PerformLayout()
        CType(Me.MaxReportsBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportVulture.ResumeLayout(False)
        Me.ReportVulture.PerformLayout()
        CType(Me.DayCounter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SpatialReportsTab.ResumeLayout(False)
        Me.grpPopup.ResumeLayout(False)
        Me.grpPopup.PerformLayout()
        CType(Me.numChartAxisFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numChartTitleFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPopupHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPopupWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTimeSeriesAnimation.ResumeLayout(False)
        Me.grpTimeSeriesAnimation.PerformLayout()
        CType(Me.sliderAnimationSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.numCleanCacheInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBasemapTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBasemapCacheSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseTab.ResumeLayout(False)
        Me.DatabaseTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PreferencesTabs As System.Windows.Forms.TabControl
    Friend WithEvents ViewersTab As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents ThreshWorCmb As System.Windows.Forms.ComboBox
    Friend WithEvents ThreshGoodCmb As System.Windows.Forms.ComboBox
    Friend WithEvents ThreshBadCmb As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CellBkCmb As System.Windows.Forms.ComboBox
    Friend WithEvents WorkspaceCmb As System.Windows.Forms.ComboBox
    Friend WithEvents ReportsTab As System.Windows.Forms.TabPage
    Friend WithEvents ChooseFolderBtn As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ReportsDirTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ChooseFolderDlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ShowInExcelChkBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReportVulture As System.Windows.Forms.GroupBox
    Friend WithEvents DoNotDelBtn As System.Windows.Forms.RadioButton
    Friend WithEvents AutoDelBtn As System.Windows.Forms.RadioButton
    Friend WithEvents DaysLabel As System.Windows.Forms.Label
    Friend WithEvents DayCounter As System.Windows.Forms.NumericUpDown
    Friend WithEvents PrefsAnnualGrid As PrefsAnnualGrid
    Friend WithEvents PrefsRollupGrid As PrefsRollupGrid
    Friend WithEvents PredNotPossCmb As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents NoDataCmb As System.Windows.Forms.ComboBox
    Friend WithEvents PMNotApplyCmb As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents HeadersCmb As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents MaxReportsBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DatabaseTab As System.Windows.Forms.TabPage
    Friend WithEvents optDBConfigure As System.Windows.Forms.RadioButton
    Friend WithEvents optDBUseHosted As System.Windows.Forms.RadioButton
    Friend WithEvents btnTestDB As System.Windows.Forms.Button
    Friend WithEvents lblDBName As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDBPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtDBUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblDBServer As System.Windows.Forms.Label
    Friend WithEvents txtDBServer As System.Windows.Forms.TextBox
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents chkPswdMask As System.Windows.Forms.CheckBox
    Friend WithEvents chkDBMakeReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents udMaxNumViewers As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GeneralGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnResetViewer As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents SpatialReportsTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboBasemap As System.Windows.Forms.ComboBox
    Friend WithEvents lblBasemap As System.Windows.Forms.Label
    Friend WithEvents lblMB As System.Windows.Forms.Label
    Friend WithEvents numBasemapCacheSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCacheSize As System.Windows.Forms.Label
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents numBasemapTransparency As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBasemapTransparency As System.Windows.Forms.Label
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    Friend WithEvents numCleanCacheInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCleanCacheInterval As System.Windows.Forms.Label
    Friend WithEvents grpTimeSeriesAnimation As System.Windows.Forms.GroupBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblFastest As System.Windows.Forms.Label
    Friend WithEvents sliderAnimationSpeed As System.Windows.Forms.TrackBar
    Friend WithEvents lblAnimationSpeed As System.Windows.Forms.Label
    Friend WithEvents grpPopup As System.Windows.Forms.GroupBox
    Friend WithEvents numPopupHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents numPopupWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents lblChartAxisFontSize As System.Windows.Forms.Label
    Friend WithEvents numChartAxisFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents numChartTitleFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblChartTitleFontSize As System.Windows.Forms.Label
End Class

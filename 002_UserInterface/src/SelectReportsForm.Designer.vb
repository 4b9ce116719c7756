<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectReportsForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectReportsForm))
        Me.ReportsTabControl = New System.Windows.Forms.TabControl()
        Me.SpeciesTab = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel3 = New DoubleBufferedPanel()
        Me.TreeViewSpeciesReports = New UserInterface.SRIndicatorReportsTreeView()
        Me.CtxMenuSpecies = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuSpeciesShowSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuSpeciesClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListMain = New System.Windows.Forms.ImageList(Me.components)
        Me.IndicatorTab = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel2 = New DoubleBufferedPanel()
        Me.TreeViewIndicatorReports = New UserInterface.SRIndicatorReportsTreeView()
        Me.CtxMenuIndicators = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuIndicatorsShowSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuIndicatorsClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.DiagnosticTab = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel5 = New DoubleBufferedPanel()
        Me.TreeViewDiagnosticReports = New UserInterface.SRDiagnosticReportsTreeView()
        Me.CtxMenuDiagnostic = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuDiagnosticShowSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuDiagnosticClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel1 = New DoubleBufferedPanel()
        Me.TvSpeciesReports1 = New UserInterface.SRIndicatorReportsTreeView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel4 = New DoubleBufferedPanel()
        Me.TvIndicatorReports1 = New UserInterface.SRIndicatorReportsTreeView()
        Me.ReportsTabControl.SuspendLayout()
        Me.SpeciesTab.SuspendLayout()
        Me.DoubleBufferedPanel3.SuspendLayout()
        Me.CtxMenuSpecies.SuspendLayout()
        Me.IndicatorTab.SuspendLayout()
        Me.DoubleBufferedPanel2.SuspendLayout()
        Me.CtxMenuIndicators.SuspendLayout()
        Me.DiagnosticTab.SuspendLayout()
        Me.DoubleBufferedPanel5.SuspendLayout()
        Me.CtxMenuDiagnostic.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.DoubleBufferedPanel1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.DoubleBufferedPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportsTabControl
        '
        Me.ReportsTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportsTabControl.Controls.Add(Me.SpeciesTab)
        Me.ReportsTabControl.Controls.Add(Me.IndicatorTab)
        Me.ReportsTabControl.Controls.Add(Me.DiagnosticTab)
        Me.ReportsTabControl.Location = New System.Drawing.Point(12, 12)
        Me.ReportsTabControl.Name = "ReportsTabControl"
        Me.ReportsTabControl.SelectedIndex = 0
        Me.ReportsTabControl.Size = New System.Drawing.Size(628, 645)
        Me.ReportsTabControl.TabIndex = 0
        '
        'SpeciesTab
        '
        Me.SpeciesTab.Controls.Add(Me.DoubleBufferedPanel3)
        Me.SpeciesTab.Location = New System.Drawing.Point(4, 22)
        Me.SpeciesTab.Name = "SpeciesTab"
        Me.SpeciesTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SpeciesTab.Size = New System.Drawing.Size(620, 619)
        Me.SpeciesTab.TabIndex = 0
        Me.SpeciesTab.Text = "By Species"
        Me.SpeciesTab.UseVisualStyleBackColor = True
        '
        'DoubleBufferedPanel3
        '
        Me.DoubleBufferedPanel3.Controls.Add(Me.TreeViewSpeciesReports)
        Me.DoubleBufferedPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel3.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel3.Name = "DoubleBufferedPanel3"
        Me.DoubleBufferedPanel3.Size = New System.Drawing.Size(614, 613)
        Me.DoubleBufferedPanel3.TabIndex = 0
        '
        'TreeViewSpeciesReports
        '
        Me.TreeViewSpeciesReports.ContextMenuStrip = Me.CtxMenuSpecies
        Me.TreeViewSpeciesReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSpeciesReports.ImageIndex = 0
        Me.TreeViewSpeciesReports.ImageList = Me.ImageListMain
        Me.TreeViewSpeciesReports.Initializing = True
        Me.TreeViewSpeciesReports.ItemHeight = 20
        Me.TreeViewSpeciesReports.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewSpeciesReports.Name = "TreeViewSpeciesReports"
        Me.TreeViewSpeciesReports.SelectedImageIndex = 0
        Me.TreeViewSpeciesReports.Size = New System.Drawing.Size(614, 613)
        Me.TreeViewSpeciesReports.TabIndex = 0
        '
        'CtxMenuSpecies
        '
        Me.CtxMenuSpecies.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuSpeciesShowSelected, Me.ToolStripSeparator1, Me.CtxMenuSpeciesClearAll})
        Me.CtxMenuSpecies.Name = "CtxMenuSpecies"
        Me.CtxMenuSpecies.Size = New System.Drawing.Size(194, 54)
        '
        'CtxMenuSpeciesShowSelected
        '
        Me.CtxMenuSpeciesShowSelected.Name = "CtxMenuSpeciesShowSelected"
        Me.CtxMenuSpeciesShowSelected.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuSpeciesShowSelected.Text = "Show Selected Reports"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'CtxMenuSpeciesClearAll
        '
        Me.CtxMenuSpeciesClearAll.Name = "CtxMenuSpeciesClearAll"
        Me.CtxMenuSpeciesClearAll.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuSpeciesClearAll.Text = "Clear all Selections"
        '
        'ImageListMain
        '
        Me.ImageListMain.ImageStream = CType(resources.GetObject("ImageListMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListMain.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListMain.Images.SetKeyName(0, "ReportImageKey")
        Me.ImageListMain.Images.SetKeyName(1, "AnnualImageKey")
        Me.ImageListMain.Images.SetKeyName(2, "RollupImageKey")
        Me.ImageListMain.Images.SetKeyName(3, "DeltaEFTImageKey")
        Me.ImageListMain.Images.SetKeyName(4, "SacDeltaEFTImageKey")
        Me.ImageListMain.Images.SetKeyName(5, "SacEFTImageKey")
        Me.ImageListMain.Images.SetKeyName(6, "DocumentsImageKey")
        Me.ImageListMain.Images.SetKeyName(7, "ReportSeparatorImageKey")
        '
        'IndicatorTab
        '
        Me.IndicatorTab.Controls.Add(Me.DoubleBufferedPanel2)
        Me.IndicatorTab.Location = New System.Drawing.Point(4, 22)
        Me.IndicatorTab.Name = "IndicatorTab"
        Me.IndicatorTab.Padding = New System.Windows.Forms.Padding(3)
        Me.IndicatorTab.Size = New System.Drawing.Size(712, 568)
        Me.IndicatorTab.TabIndex = 1
        Me.IndicatorTab.Text = "By Indicator"
        Me.IndicatorTab.UseVisualStyleBackColor = True
        '
        'DoubleBufferedPanel2
        '
        Me.DoubleBufferedPanel2.Controls.Add(Me.TreeViewIndicatorReports)
        Me.DoubleBufferedPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel2.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel2.Name = "DoubleBufferedPanel2"
        Me.DoubleBufferedPanel2.Size = New System.Drawing.Size(579, 575)
        Me.DoubleBufferedPanel2.TabIndex = 0
        '
        'TreeViewIndicatorReports
        '
        Me.TreeViewIndicatorReports.ContextMenuStrip = Me.CtxMenuIndicators
        Me.TreeViewIndicatorReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewIndicatorReports.ImageIndex = 0
        Me.TreeViewIndicatorReports.ImageList = Me.ImageListMain
        Me.TreeViewIndicatorReports.Initializing = True
        Me.TreeViewIndicatorReports.ItemHeight = 20
        Me.TreeViewIndicatorReports.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewIndicatorReports.Name = "TreeViewIndicatorReports"
        Me.TreeViewIndicatorReports.SelectedImageIndex = 0
        Me.TreeViewIndicatorReports.Size = New System.Drawing.Size(579, 575)
        Me.TreeViewIndicatorReports.TabIndex = 0
        '
        'CtxMenuIndicators
        '
        Me.CtxMenuIndicators.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuIndicatorsShowSelected, Me.ToolStripSeparator2, Me.CtxMenuIndicatorsClearAll})
        Me.CtxMenuIndicators.Name = "CtxMenuIndicators"
        Me.CtxMenuIndicators.Size = New System.Drawing.Size(194, 54)
        '
        'CtxMenuIndicatorsShowSelected
        '
        Me.CtxMenuIndicatorsShowSelected.Name = "CtxMenuIndicatorsShowSelected"
        Me.CtxMenuIndicatorsShowSelected.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuIndicatorsShowSelected.Text = "Show Selected Reports"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(190, 6)
        '
        'CtxMenuIndicatorsClearAll
        '
        Me.CtxMenuIndicatorsClearAll.Name = "CtxMenuIndicatorsClearAll"
        Me.CtxMenuIndicatorsClearAll.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuIndicatorsClearAll.Text = "Clear all Selections"
        '
        'DiagnosticTab
        '
        Me.DiagnosticTab.Controls.Add(Me.DoubleBufferedPanel5)
        Me.DiagnosticTab.Location = New System.Drawing.Point(4, 22)
        Me.DiagnosticTab.Name = "DiagnosticTab"
        Me.DiagnosticTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DiagnosticTab.Size = New System.Drawing.Size(712, 568)
        Me.DiagnosticTab.TabIndex = 2
        Me.DiagnosticTab.Text = "Diagnostic"
        Me.DiagnosticTab.UseVisualStyleBackColor = True
        '
        'DoubleBufferedPanel5
        '
        Me.DoubleBufferedPanel5.Controls.Add(Me.TreeViewDiagnosticReports)
        Me.DoubleBufferedPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel5.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel5.Name = "DoubleBufferedPanel5"
        Me.DoubleBufferedPanel5.Size = New System.Drawing.Size(579, 575)
        Me.DoubleBufferedPanel5.TabIndex = 1
        '
        'TreeViewDiagnosticReports
        '
        Me.TreeViewDiagnosticReports.ContextMenuStrip = Me.CtxMenuDiagnostic
        Me.TreeViewDiagnosticReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewDiagnosticReports.ImageIndex = 0
        Me.TreeViewDiagnosticReports.ImageList = Me.ImageListMain
        Me.TreeViewDiagnosticReports.Initializing = True
        Me.TreeViewDiagnosticReports.ItemHeight = 20
        Me.TreeViewDiagnosticReports.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewDiagnosticReports.Name = "TreeViewDiagnosticReports"
        Me.TreeViewDiagnosticReports.SelectedImageIndex = 0
        Me.TreeViewDiagnosticReports.Size = New System.Drawing.Size(579, 575)
        Me.TreeViewDiagnosticReports.TabIndex = 0
        '
        'CtxMenuDiagnostic
        '
        Me.CtxMenuDiagnostic.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuDiagnosticShowSelected, Me.ToolStripSeparator3, Me.CtxMenuDiagnosticClearAll})
        Me.CtxMenuDiagnostic.Name = "CtxMenuDiagnostic"
        Me.CtxMenuDiagnostic.Size = New System.Drawing.Size(194, 54)
        '
        'CtxMenuDiagnosticShowSelected
        '
        Me.CtxMenuDiagnosticShowSelected.Name = "CtxMenuDiagnosticShowSelected"
        Me.CtxMenuDiagnosticShowSelected.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuDiagnosticShowSelected.Text = "Show Selected Reports"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(190, 6)
        '
        'CtxMenuDiagnosticClearAll
        '
        Me.CtxMenuDiagnosticClearAll.Name = "CtxMenuDiagnosticClearAll"
        Me.CtxMenuDiagnosticClearAll.Size = New System.Drawing.Size(193, 22)
        Me.CtxMenuDiagnosticClearAll.Text = "Clear all Selections"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(484, 663)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 19
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(565, 663)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DoubleBufferedPanel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(559, 492)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "By Species"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DoubleBufferedPanel1
        '
        Me.DoubleBufferedPanel1.Controls.Add(Me.TvSpeciesReports1)
        Me.DoubleBufferedPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel1.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel1.Name = "DoubleBufferedPanel1"
        Me.DoubleBufferedPanel1.Size = New System.Drawing.Size(553, 486)
        Me.DoubleBufferedPanel1.TabIndex = 0
        '
        'TvSpeciesReports1
        '
        Me.TvSpeciesReports1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TvSpeciesReports1.Initializing = True
        Me.TvSpeciesReports1.Location = New System.Drawing.Point(0, 0)
        Me.TvSpeciesReports1.Name = "TvSpeciesReports1"
        Me.TvSpeciesReports1.Size = New System.Drawing.Size(553, 486)
        Me.TvSpeciesReports1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DoubleBufferedPanel4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(559, 492)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "By Indicator"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DoubleBufferedPanel4
        '
        Me.DoubleBufferedPanel4.Controls.Add(Me.TvIndicatorReports1)
        Me.DoubleBufferedPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel4.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel4.Name = "DoubleBufferedPanel4"
        Me.DoubleBufferedPanel4.Size = New System.Drawing.Size(553, 486)
        Me.DoubleBufferedPanel4.TabIndex = 0
        '
        'TvIndicatorReports1
        '
        Me.TvIndicatorReports1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TvIndicatorReports1.Initializing = True
        Me.TvIndicatorReports1.Location = New System.Drawing.Point(0, 0)
        Me.TvIndicatorReports1.Name = "TvIndicatorReports1"
        Me.TvIndicatorReports1.Size = New System.Drawing.Size(553, 486)
        Me.TvIndicatorReports1.TabIndex = 0
        '
        'SelectReportsForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(652, 695)
        Me.Controls.Add(Me.ReportsTabControl)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectReportsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Reports"
        Me.ReportsTabControl.ResumeLayout(False)
        Me.SpeciesTab.ResumeLayout(False)
        Me.DoubleBufferedPanel3.ResumeLayout(False)
        Me.CtxMenuSpecies.ResumeLayout(False)
        Me.IndicatorTab.ResumeLayout(False)
        Me.DoubleBufferedPanel2.ResumeLayout(False)
        Me.CtxMenuIndicators.ResumeLayout(False)
        Me.DiagnosticTab.ResumeLayout(False)
        Me.DoubleBufferedPanel5.ResumeLayout(False)
        Me.CtxMenuDiagnostic.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.DoubleBufferedPanel1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.DoubleBufferedPanel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents SpeciesTab As System.Windows.Forms.TabPage
    Friend WithEvents IndicatorTab As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DoubleBufferedPanel3 As DoubleBufferedPanel
    Friend WithEvents TreeViewSpeciesReports As SRIndicatorReportsTreeView
    Friend WithEvents DoubleBufferedPanel2 As DoubleBufferedPanel
    Friend WithEvents TreeViewIndicatorReports As SRIndicatorReportsTreeView
    Friend WithEvents DiagnosticTab As System.Windows.Forms.TabPage
    Friend WithEvents DoubleBufferedPanel5 As DoubleBufferedPanel
    Friend WithEvents TreeViewDiagnosticReports As SRDiagnosticReportsTreeView
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents DoubleBufferedPanel1 As DoubleBufferedPanel
    Friend WithEvents TvSpeciesReports1 As SRIndicatorReportsTreeView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DoubleBufferedPanel4 As DoubleBufferedPanel
    Friend WithEvents TvIndicatorReports1 As SRIndicatorReportsTreeView
    Friend WithEvents CtxMenuSpecies As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuSpeciesShowSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuSpeciesClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuIndicators As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuIndicatorsClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuIndicatorsShowSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuDiagnostic As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuDiagnosticClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuDiagnosticShowSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageListMain As System.Windows.Forms.ImageList
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScenarioDetailsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScenarioDetailsForm))
        Me.SplitContainerMain = New System.Windows.Forms.SplitContainer()
        Me.PanelTreeView = New UserInterface.DoubleBufferedPanel()
        Me.TreeViewIndicators = New UserInterface.ScenarioDetailsTreeView()
        Me.CtxMenuIndicatorsTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuItemNewReview = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuItemAssociateReview = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorReviews = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuItemNewDataFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuItemAssociateDataFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorDataFiles = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorDelete = New System.Windows.Forms.ToolStripSeparator()
        Me.CtxMenuItemShowAllDataFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuItemShowAllDataReviews = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuItemShowAllThresholdReviews = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListIndicatorsTree = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelDataPane = New UserInterface.DoubleBufferedPanel()
        Me.CtxMenuMainForm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CtxMenuItemEditMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuItemSaveCurrentChanges = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainerMain.Panel1.SuspendLayout()
        Me.SplitContainerMain.Panel2.SuspendLayout()
        Me.SplitContainerMain.SuspendLayout()
        Me.PanelTreeView.SuspendLayout()
        Me.CtxMenuIndicatorsTree.SuspendLayout()
        Me.CtxMenuMainForm.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainerMain
        '
        Me.SplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMain.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerMain.Name = "SplitContainerMain"
        '
        'SplitContainerMain.Panel1
        '
        Me.SplitContainerMain.Panel1.Controls.Add(Me.PanelTreeView)
        '
        'SplitContainerMain.Panel2
        '
        Me.SplitContainerMain.Panel2.Controls.Add(Me.PanelDataPane)
        Me.SplitContainerMain.Size = New System.Drawing.Size(932, 613)
        Me.SplitContainerMain.SplitterDistance = 310
        Me.SplitContainerMain.TabIndex = 0
        '
        'PanelTreeView
        '
        Me.PanelTreeView.Controls.Add(Me.TreeViewIndicators)
        Me.PanelTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTreeView.Location = New System.Drawing.Point(0, 0)
        Me.PanelTreeView.Name = "PanelTreeView"
        Me.PanelTreeView.Size = New System.Drawing.Size(310, 613)
        Me.PanelTreeView.TabIndex = 0
        '
        'TreeViewIndicators
        '
        Me.TreeViewIndicators.ContextMenuStrip = Me.CtxMenuIndicatorsTree
        Me.TreeViewIndicators.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewIndicators.ImageIndex = 0
        Me.TreeViewIndicators.ImageList = Me.ImageListIndicatorsTree
        Me.TreeViewIndicators.ItemHeight = 20
        Me.TreeViewIndicators.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewIndicators.Name = "TreeViewIndicators"
        Me.TreeViewIndicators.SelectedImageIndex = 0
        Me.TreeViewIndicators.Size = New System.Drawing.Size(310, 613)
        Me.TreeViewIndicators.TabIndex = 0
        '
        'CtxMenuIndicatorsTree
        '
        Me.CtxMenuIndicatorsTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuItemNewReview, Me.CtxMenuItemAssociateReview, Me.ToolStripSeparatorReviews, Me.CtxMenuItemNewDataFile, Me.CtxMenuItemAssociateDataFile, Me.ToolStripSeparatorDataFiles, Me.CtxMenuItemDelete, Me.ToolStripSeparatorDelete, Me.CtxMenuItemShowAllDataFiles, Me.CtxMenuItemShowAllDataReviews, Me.CtxMenuItemShowAllThresholdReviews})
        Me.CtxMenuIndicatorsTree.Name = "CtxMenuIndicatorsTree"
        Me.CtxMenuIndicatorsTree.Size = New System.Drawing.Size(222, 220)
        '
        'CtxMenuItemNewReview
        '
        Me.CtxMenuItemNewReview.Image = My.Resources.Resources.DataReview16x16
        Me.CtxMenuItemNewReview.Name = "CtxMenuItemNewReview"
        Me.CtxMenuItemNewReview.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemNewReview.Text = "New Review"
        '
        'CtxMenuItemAssociateReview
        '
        Me.CtxMenuItemAssociateReview.Image = My.Resources.Resources.ForwardArrow16x16
        Me.CtxMenuItemAssociateReview.Name = "CtxMenuItemAssociateReview"
        Me.CtxMenuItemAssociateReview.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemAssociateReview.Text = "Associate Reviews..."
        '
        'ToolStripSeparatorReviews
        '
        Me.ToolStripSeparatorReviews.Name = "ToolStripSeparatorReviews"
        Me.ToolStripSeparatorReviews.Size = New System.Drawing.Size(218, 6)
        '
        'CtxMenuItemNewDataFile
        '
        Me.CtxMenuItemNewDataFile.Image = My.Resources.Resources.FileSave16x16
        Me.CtxMenuItemNewDataFile.Name = "CtxMenuItemNewDataFile"
        Me.CtxMenuItemNewDataFile.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemNewDataFile.Text = "New Data File"
        '
        'CtxMenuItemAssociateDataFile
        '
        Me.CtxMenuItemAssociateDataFile.Image = My.Resources.Resources.ForwardArrow16x16
        Me.CtxMenuItemAssociateDataFile.Name = "CtxMenuItemAssociateDataFile"
        Me.CtxMenuItemAssociateDataFile.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemAssociateDataFile.Text = "Associate Data Files..."
        '
        'ToolStripSeparatorDataFiles
        '
        Me.ToolStripSeparatorDataFiles.Name = "ToolStripSeparatorDataFiles"
        Me.ToolStripSeparatorDataFiles.Size = New System.Drawing.Size(218, 6)
        '
        'CtxMenuItemDelete
        '
        Me.CtxMenuItemDelete.Image = My.Resources.Resources.Delete16x16
        Me.CtxMenuItemDelete.Name = "CtxMenuItemDelete"
        Me.CtxMenuItemDelete.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemDelete.Text = "Delete"
        '
        'ToolStripSeparatorDelete
        '
        Me.ToolStripSeparatorDelete.Name = "ToolStripSeparatorDelete"
        Me.ToolStripSeparatorDelete.Size = New System.Drawing.Size(218, 6)
        '
        'CtxMenuItemShowAllDataFiles
        '
        Me.CtxMenuItemShowAllDataFiles.Name = "CtxMenuItemShowAllDataFiles"
        Me.CtxMenuItemShowAllDataFiles.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemShowAllDataFiles.Text = "Show All Data Files"
        '
        'CtxMenuItemShowAllDataReviews
        '
        Me.CtxMenuItemShowAllDataReviews.Name = "CtxMenuItemShowAllDataReviews"
        Me.CtxMenuItemShowAllDataReviews.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemShowAllDataReviews.Text = "Show All Data Reviews"
        '
        'CtxMenuItemShowAllThresholdReviews
        '
        Me.CtxMenuItemShowAllThresholdReviews.Name = "CtxMenuItemShowAllThresholdReviews"
        Me.CtxMenuItemShowAllThresholdReviews.Size = New System.Drawing.Size(221, 22)
        Me.CtxMenuItemShowAllThresholdReviews.Text = "Show All Threshold Reviews"
        '
        'ImageListIndicatorsTree
        '
        Me.ImageListIndicatorsTree.ImageStream = CType(resources.GetObject("ImageListIndicatorsTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIndicatorsTree.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListIndicatorsTree.Images.SetKeyName(0, "ScenarioSummaryNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(1, "PhysicalDataGroupNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(2, "IndicatorGroupNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(3, "DocumentFolderNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(4, "MetaDataNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(5, "DataFileNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(6, "DataReviewNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(7, "HazardThresholdsNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(8, "DeltaEFTNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(9, "SacDeltaEFTNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(10, "SacEFTNodeKey")
        '
        'PanelDataPane
        '
        Me.PanelDataPane.BackColor = System.Drawing.SystemColors.Control
        Me.PanelDataPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDataPane.Location = New System.Drawing.Point(0, 0)
        Me.PanelDataPane.Name = "PanelDataPane"
        Me.PanelDataPane.Size = New System.Drawing.Size(618, 613)
        Me.PanelDataPane.TabIndex = 0
        '
        'CtxMenuMainForm
        '
        Me.CtxMenuMainForm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CtxMenuItemEditMode, Me.CtxMenuItemSaveCurrentChanges})
        Me.CtxMenuMainForm.Name = "CtxMenuMainForm"
        Me.CtxMenuMainForm.Size = New System.Drawing.Size(191, 70)
        '
        'CtxMenuItemEditMode
        '
        Me.CtxMenuItemEditMode.Name = "CtxMenuItemEditMode"
        Me.CtxMenuItemEditMode.Size = New System.Drawing.Size(190, 22)
        Me.CtxMenuItemEditMode.Text = "Edit Mode"
        '
        'CtxMenuItemSaveCurrentChanges
        '
        Me.CtxMenuItemSaveCurrentChanges.Name = "CtxMenuItemSaveCurrentChanges"
        Me.CtxMenuItemSaveCurrentChanges.Size = New System.Drawing.Size(190, 22)
        Me.CtxMenuItemSaveCurrentChanges.Text = "Save Current Changes"
        '
        'ScenarioDetailsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(932, 613)
        Me.Controls.Add(Me.SplitContainerMain)
        Me.Name = "ScenarioDetailsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Scenario Details and Reviews"
        Me.SplitContainerMain.Panel1.ResumeLayout(False)
        Me.SplitContainerMain.Panel2.ResumeLayout(False)
        Me.SplitContainerMain.ResumeLayout(False)
        Me.PanelTreeView.ResumeLayout(False)
        Me.CtxMenuIndicatorsTree.ResumeLayout(False)
        Me.CtxMenuMainForm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainerMain As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelTreeView As UserInterface.DoubleBufferedPanel
    Friend WithEvents TreeViewIndicators As UserInterface.ScenarioDetailsTreeView
    Friend WithEvents PanelDataPane As UserInterface.DoubleBufferedPanel
    Friend WithEvents CtxMenuIndicatorsTree As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuItemShowAllDataFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuItemShowAllDataReviews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuItemShowAllThresholdReviews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageListIndicatorsTree As System.Windows.Forms.ImageList
    Friend WithEvents CtxMenuItemNewReview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuItemDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorDelete As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuItemNewDataFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorDataFiles As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuMainForm As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CtxMenuItemEditMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuItemAssociateReview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorReviews As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CtxMenuItemAssociateDataFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtxMenuItemSaveCurrentChanges As System.Windows.Forms.ToolStripMenuItem

End Class

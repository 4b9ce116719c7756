<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainSpatialReportsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainSpatialReportsForm))
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.MenuWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowCascade = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowTileVertically = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowTileHorizontally = New System.Windows.Forms.ToolStripMenuItem
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.TBBtnSelect = New System.Windows.Forms.ToolStripButton
        Me.TBBtnPan = New System.Windows.Forms.ToolStripButton
        Me.TBBtnZoomIn = New System.Windows.Forms.ToolStripButton
        Me.TBBtnZoomOut = New System.Windows.Forms.ToolStripButton
        Me.TBBtnZoomExtent = New System.Windows.Forms.ToolStripButton
        Me.MainMenu.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuWindow})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.MdiWindowListItem = Me.MenuWindow
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(984, 24)
        Me.MainMenu.TabIndex = 1
        Me.MainMenu.Text = "MenuStrip1"
        '
        'MenuWindow
        '
        Me.MenuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuWindowCascade, Me.MenuWindowTileVertically, Me.MenuWindowTileHorizontally})
        Me.MenuWindow.Name = "MenuWindow"
        Me.MenuWindow.Size = New System.Drawing.Size(63, 20)
        Me.MenuWindow.Text = "&Window"
        '
        'MenuWindowCascade
        '
        Me.MenuWindowCascade.Name = "MenuWindowCascade"
        Me.MenuWindowCascade.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowCascade.Text = "&Cascade"
        '
        'MenuWindowTileVertically
        '
        Me.MenuWindowTileVertically.Name = "MenuWindowTileVertically"
        Me.MenuWindowTileVertically.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowTileVertically.Text = "Tile &Vertically"
        '
        'MenuWindowTileHorizontally
        '
        Me.MenuWindowTileHorizontally.Name = "MenuWindowTileHorizontally"
        Me.MenuWindowTileHorizontally.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowTileHorizontally.Text = "Tile &Horizontally"
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TBBtnSelect, Me.TBBtnPan, Me.TBBtnZoomIn, Me.TBBtnZoomOut, Me.TBBtnZoomExtent})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(984, 46)
        Me.MainToolStrip.TabIndex = 5
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'TBBtnSelect
        '
        Me.TBBtnSelect.Checked = True
        Me.TBBtnSelect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TBBtnSelect.Image = My.Resources.Resources.MapSelect
        Me.TBBtnSelect.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnSelect.Name = "TBBtnSelect"
        Me.TBBtnSelect.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TBBtnSelect.Size = New System.Drawing.Size(62, 43)
        Me.TBBtnSelect.Tag = ""
        Me.TBBtnSelect.Text = "Select"
        Me.TBBtnSelect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnSelect.ToolTipText = "Pan map"
        '
        'TBBtnPan
        '
        Me.TBBtnPan.Image = My.Resources.Resources.MapPan
        Me.TBBtnPan.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnPan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnPan.Name = "TBBtnPan"
        Me.TBBtnPan.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TBBtnPan.Size = New System.Drawing.Size(51, 43)
        Me.TBBtnPan.Tag = ""
        Me.TBBtnPan.Text = "Pan"
        Me.TBBtnPan.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnPan.ToolTipText = "Pan map"
        '
        'TBBtnZoomIn
        '
        Me.TBBtnZoomIn.Image = My.Resources.Resources.MapZoomIn
        Me.TBBtnZoomIn.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnZoomIn.Name = "TBBtnZoomIn"
        Me.TBBtnZoomIn.Size = New System.Drawing.Size(56, 43)
        Me.TBBtnZoomIn.Tag = ""
        Me.TBBtnZoomIn.Text = "Zoom In"
        Me.TBBtnZoomIn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnZoomIn.ToolTipText = "Zoom in on map"
        '
        'TBBtnZoomOut
        '
        Me.TBBtnZoomOut.Image = My.Resources.Resources.MapZoomOut
        Me.TBBtnZoomOut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnZoomOut.Name = "TBBtnZoomOut"
        Me.TBBtnZoomOut.Size = New System.Drawing.Size(66, 43)
        Me.TBBtnZoomOut.Tag = ""
        Me.TBBtnZoomOut.Text = "Zoom Out"
        Me.TBBtnZoomOut.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnZoomOut.ToolTipText = "Zoom in on map"
        '
        'TBBtnZoomExtent
        '
        Me.TBBtnZoomExtent.Image = My.Resources.Resources.MapZoomExtent
        Me.TBBtnZoomExtent.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnZoomExtent.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnZoomExtent.Name = "TBBtnZoomExtent"
        Me.TBBtnZoomExtent.Size = New System.Drawing.Size(78, 43)
        Me.TBBtnZoomExtent.Tag = ""
        Me.TBBtnZoomExtent.Text = "Zoom Extent"
        Me.TBBtnZoomExtent.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnZoomExtent.ToolTipText = "Zoom in on map"
        Me.TBBtnZoomExtent.Visible = False
        '
        'MainSpatialReportsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 762)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "MainSpatialReportsForm"
        Me.Text = "Ecological Flows Tool - Spatial Reports"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowCascade As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowTileVertically As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowTileHorizontally As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents TBBtnPan As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnZoomExtent As System.Windows.Forms.ToolStripButton
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpatialReportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SpatialReportForm))
        Me.CtxMenuTitleBar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TitleBarCtxMenuRenameReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.CtxMenuScenarioDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.MapControl = New OBSARIA.map.MapControl()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TimeControl = New OBSARIA.map.TimeControl()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.CtxMenuTitleBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtxMenuTitleBar
        '
        Me.CtxMenuTitleBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TitleBarCtxMenuRenameReport, Me.CtxMenuScenarioDetails})
        Me.CtxMenuTitleBar.Name = "CtxMenuTitleBar"
        Me.CtxMenuTitleBar.Size = New System.Drawing.Size(235, 48)
        '
        'TitleBarCtxMenuRenameReport
        '
        Me.TitleBarCtxMenuRenameReport.Name = "TitleBarCtxMenuRenameReport"
        Me.TitleBarCtxMenuRenameReport.Size = New System.Drawing.Size(234, 22)
        Me.TitleBarCtxMenuRenameReport.Text = "Rename Report..."
        '
        'CtxMenuScenarioDetails
        '
        Me.CtxMenuScenarioDetails.Name = "CtxMenuScenarioDetails"
        Me.CtxMenuScenarioDetails.Size = New System.Drawing.Size(234, 22)
        Me.CtxMenuScenarioDetails.Text = "Scenario Details and Reviews..."
        '
        'MapControl
        '
        Me.MapControl.CursorMode = OBSARIA.map.MapControl.enumCursorMode.DEFAULT
        Me.MapControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MapControl.Location = New System.Drawing.Point(0, 0)
        Me.MapControl.Name = "MapControl"
        Me.MapControl.Size = New System.Drawing.Size(284, 262)
        Me.MapControl.TabIndex = 1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 240)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TimeControl
        '
        Me.TimeControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TimeControl.AnimationInterval = 100
        Me.TimeControl.Location = New System.Drawing.Point(0, 226)
        Me.TimeControl.Name = "TimeControl"
        Me.TimeControl.Size = New System.Drawing.Size(284, 36)
        Me.TimeControl.TabIndex = 3
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblMessage.AutoSize = true
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMessage.Location = New System.Drawing.Point(55, 108)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Padding = New System.Windows.Forms.Padding(10)
        Me.lblMessage.Size = New System.Drawing.Size(176, 35)
        Me.lblMessage.TabIndex = 4
        Me.lblMessage.Text = "No data available for this report"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SpatialReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.TimeControl)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.MapControl)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "SpatialReportForm"
        Me.Text = "Ecological Flows Tool - Spatial Reports"
        Me.CtxMenuTitleBar.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents CtxMenuTitleBar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TitleBarCtxMenuRenameReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MapControl As OBSARIA.map.MapControl
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TimeControl As OBSARIA.map.TimeControl
    Friend WithEvents CtxMenuScenarioDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMessage As System.Windows.Forms.Label

End Class

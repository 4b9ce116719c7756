<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeanderMovieMaker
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
        Me.MainTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BottomToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnRewind = New System.Windows.Forms.ToolStripButton()
        Me.btnFastForward = New System.Windows.Forms.ToolStripButton()
        Me.btnPause = New System.Windows.Forms.ToolStripButton()
        Me.btnStopGo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbSpeed = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.txtYears = New System.Windows.Forms.ToolStripLabel()
        Me.TopRowPanel = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbSegments = New System.Windows.Forms.ComboBox()
        Me.cmbScenarios = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ClientAreaPanel = New System.Windows.Forms.Panel()
        Me.LoadingPanel = New System.Windows.Forms.Panel()
        Me.LoadingProgBar = New System.Windows.Forms.ProgressBar()
        Me.btnLoading = New System.Windows.Forms.Button()
        Me.ImagesPanel = New System.Windows.Forms.Panel()
        Me.RegImgPicBox = New System.Windows.Forms.PictureBox()
        Me.RefImgPicBox = New System.Windows.Forms.PictureBox()
        Me.MainTableLayout.SuspendLayout()
        Me.BottomToolStrip.SuspendLayout()
        Me.TopRowPanel.SuspendLayout()
        Me.ClientAreaPanel.SuspendLayout()
        Me.LoadingPanel.SuspendLayout()
        Me.ImagesPanel.SuspendLayout()
        CType(Me.RegImgPicBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefImgPicBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainTimer
        '
        Me.MainTimer.Enabled = True
        Me.MainTimer.Interval = 10000
        '
        'MainTableLayout
        '
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.Controls.Add(Me.BottomToolStrip, 0, 2)
        Me.MainTableLayout.Controls.Add(Me.TopRowPanel, 0, 0)
        Me.MainTableLayout.Controls.Add(Me.ClientAreaPanel, 0, 1)
        Me.MainTableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainTableLayout.Name = "MainTableLayout"
        Me.MainTableLayout.RowCount = 3
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(608, 603)
        Me.MainTableLayout.TabIndex = 0
        '
        'BottomToolStrip
        '
        Me.BottomToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.BottomToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRewind, Me.btnFastForward, Me.btnPause, Me.btnStopGo, Me.ToolStripSeparator1, Me.ToolStripLabel1, Me.cmbSpeed, Me.ToolStripSeparator2, Me.ToolStripLabel2, Me.txtYears})
        Me.BottomToolStrip.Location = New System.Drawing.Point(0, 569)
        Me.BottomToolStrip.Name = "BottomToolStrip"
        Me.BottomToolStrip.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.BottomToolStrip.Size = New System.Drawing.Size(608, 34)
        Me.BottomToolStrip.TabIndex = 1
        Me.BottomToolStrip.Text = "ToolStrip1"
        '
        'btnRewind
        '
        Me.btnRewind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRewind.Image = My.Resources.Resources.mmimg1
        Me.btnRewind.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRewind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRewind.Name = "btnRewind"
        Me.btnRewind.Size = New System.Drawing.Size(31, 31)
        Me.btnRewind.Text = "Back"
        '
        'btnFastForward
        '
        Me.btnFastForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFastForward.Image = My.Resources.Resources.mmimg3
        Me.btnFastForward.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFastForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFastForward.Name = "btnFastForward"
        Me.btnFastForward.Size = New System.Drawing.Size(32, 31)
        Me.btnFastForward.Text = "Forward"
        '
        'btnPause
        '
        Me.btnPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPause.Image = My.Resources.Resources.mmimg2
        Me.btnPause.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(31, 31)
        Me.btnPause.Text = "Pause"
        '
        'btnStopGo
        '
        Me.btnStopGo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStopGo.Image = My.Resources.Resources.mmimg5
        Me.btnStopGo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnStopGo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStopGo.Name = "btnStopGo"
        Me.btnStopGo.Size = New System.Drawing.Size(32, 31)
        Me.btnStopGo.Text = "Play"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 34)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(42, 31)
        Me.ToolStripLabel1.Text = "Speed:"
        '
        'cmbSpeed
        '
        Me.cmbSpeed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSpeed.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbSpeed.Name = "cmbSpeed"
        Me.cmbSpeed.Size = New System.Drawing.Size(80, 34)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 34)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(38, 31)
        Me.ToolStripLabel2.Text = "Years:"
        '
        'txtYears
        '
        Me.txtYears.Name = "txtYears"
        Me.txtYears.Size = New System.Drawing.Size(66, 31)
        Me.txtYears.Text = "1984 (1997)"
        '
        'TopRowPanel
        '
        Me.TopRowPanel.BackColor = System.Drawing.Color.LightSteelBlue
        Me.TopRowPanel.Controls.Add(Me.Label2)
        Me.TopRowPanel.Controls.Add(Me.cmbSegments)
        Me.TopRowPanel.Controls.Add(Me.cmbScenarios)
        Me.TopRowPanel.Controls.Add(Me.Label1)
        Me.TopRowPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopRowPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopRowPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TopRowPanel.Name = "TopRowPanel"
        Me.TopRowPanel.Size = New System.Drawing.Size(608, 34)
        Me.TopRowPanel.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(310, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Segment:"
        '
        'cmbSegments
        '
        Me.cmbSegments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSegments.FormattingEnabled = True
        Me.cmbSegments.Location = New System.Drawing.Point(365, 6)
        Me.cmbSegments.Name = "cmbSegments"
        Me.cmbSegments.Size = New System.Drawing.Size(228, 21)
        Me.cmbSegments.TabIndex = 2
        '
        'cmbScenarios
        '
        Me.cmbScenarios.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScenarios.FormattingEnabled = True
        Me.cmbScenarios.Location = New System.Drawing.Point(64, 6)
        Me.cmbScenarios.Name = "cmbScenarios"
        Me.cmbScenarios.Size = New System.Drawing.Size(228, 21)
        Me.cmbScenarios.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Scenario:"
        '
        'ClientAreaPanel
        '
        Me.ClientAreaPanel.Controls.Add(Me.LoadingPanel)
        Me.ClientAreaPanel.Controls.Add(Me.ImagesPanel)
        Me.ClientAreaPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClientAreaPanel.Location = New System.Drawing.Point(3, 37)
        Me.ClientAreaPanel.Name = "ClientAreaPanel"
        Me.ClientAreaPanel.Size = New System.Drawing.Size(602, 529)
        Me.ClientAreaPanel.TabIndex = 2
        '
        'LoadingPanel
        '
        Me.LoadingPanel.Controls.Add(Me.LoadingProgBar)
        Me.LoadingPanel.Controls.Add(Me.btnLoading)
        Me.LoadingPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadingPanel.Location = New System.Drawing.Point(0, 0)
        Me.LoadingPanel.Name = "LoadingPanel"
        Me.LoadingPanel.Size = New System.Drawing.Size(602, 529)
        Me.LoadingPanel.TabIndex = 2
        '
        'LoadingProgBar
        '
        Me.LoadingProgBar.Location = New System.Drawing.Point(147, 142)
        Me.LoadingProgBar.Name = "LoadingProgBar"
        Me.LoadingProgBar.Size = New System.Drawing.Size(306, 23)
        Me.LoadingProgBar.Step = 1
        Me.LoadingProgBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.LoadingProgBar.TabIndex = 0
        '
        'btnLoading
        '
        Me.btnLoading.Enabled = False
        Me.btnLoading.FlatAppearance.BorderSize = 0
        Me.btnLoading.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoading.ForeColor = System.Drawing.Color.IndianRed
        Me.btnLoading.Location = New System.Drawing.Point(1, 181)
        Me.btnLoading.Name = "btnLoading"
        Me.btnLoading.Size = New System.Drawing.Size(598, 23)
        Me.btnLoading.TabIndex = 1
        Me.btnLoading.Text = "Loading"
        Me.btnLoading.UseVisualStyleBackColor = True
        '
        'ImagesPanel
        '
        Me.ImagesPanel.Controls.Add(Me.RegImgPicBox)
        Me.ImagesPanel.Controls.Add(Me.RefImgPicBox)
        Me.ImagesPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImagesPanel.Location = New System.Drawing.Point(0, 0)
        Me.ImagesPanel.Name = "ImagesPanel"
        Me.ImagesPanel.Size = New System.Drawing.Size(602, 529)
        Me.ImagesPanel.TabIndex = 1
        '
        'RegImgPicBox
        '
        Me.RegImgPicBox.BackColor = System.Drawing.Color.White
        Me.RegImgPicBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RegImgPicBox.Location = New System.Drawing.Point(310, 12)
        Me.RegImgPicBox.Name = "RegImgPicBox"
        Me.RegImgPicBox.Size = New System.Drawing.Size(280, 500)
        Me.RegImgPicBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.RegImgPicBox.TabIndex = 1
        Me.RegImgPicBox.TabStop = False
        '
        'RefImgPicBox
        '
        Me.RefImgPicBox.BackColor = System.Drawing.Color.White
        Me.RefImgPicBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RefImgPicBox.Location = New System.Drawing.Point(9, 12)
        Me.RefImgPicBox.Name = "RefImgPicBox"
        Me.RefImgPicBox.Size = New System.Drawing.Size(280, 500)
        Me.RefImgPicBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.RefImgPicBox.TabIndex = 0
        Me.RefImgPicBox.TabStop = False
        '
        'MeanderMovieMaker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 603)
        Me.Controls.Add(Me.MainTableLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(614, 631)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(614, 631)
        Me.Name = "MeanderMovieMaker"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Meander Migration: Visualization"
        Me.MainTableLayout.ResumeLayout(False)
        Me.MainTableLayout.PerformLayout()
        Me.BottomToolStrip.ResumeLayout(False)
        Me.BottomToolStrip.PerformLayout()
        Me.TopRowPanel.ResumeLayout(False)
        Me.TopRowPanel.PerformLayout()
        Me.ClientAreaPanel.ResumeLayout(False)
        Me.LoadingPanel.ResumeLayout(False)
        Me.ImagesPanel.ResumeLayout(False)
        CType(Me.RegImgPicBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefImgPicBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainTimer As System.Windows.Forms.Timer
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BottomToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnRewind As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFastForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStopGo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbSpeed As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtYears As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ClientAreaPanel As System.Windows.Forms.Panel
    Friend WithEvents LoadingPanel As System.Windows.Forms.Panel
    Friend WithEvents LoadingProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ImagesPanel As System.Windows.Forms.Panel
    Friend WithEvents btnLoading As System.Windows.Forms.Button
    Friend WithEvents RegImgPicBox As System.Windows.Forms.PictureBox
    Friend WithEvents RefImgPicBox As System.Windows.Forms.PictureBox
    Friend WithEvents TopRowPanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbSegments As System.Windows.Forms.ComboBox
    Friend WithEvents cmbScenarios As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModelSettingsTreeView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ModelSettingsTreeView))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblStage = New System.Windows.Forms.Label()
        Me.lblEC = New System.Windows.Forms.Label()
        Me.lblTemperature = New System.Windows.Forms.Label()
        Me.lblFlow = New System.Windows.Forms.Label()
        Me.chkStage = New System.Windows.Forms.CheckBox()
        Me.chkEC = New System.Windows.Forms.CheckBox()
        Me.chkTemperature = New System.Windows.Forms.CheckBox()
        Me.chkFlow = New System.Windows.Forms.CheckBox()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.ImageListIndicatorsTree = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(385, 342)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(466, 342)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblStage)
        Me.GroupBox1.Controls.Add(Me.lblEC)
        Me.GroupBox1.Controls.Add(Me.lblTemperature)
        Me.GroupBox1.Controls.Add(Me.lblFlow)
        Me.GroupBox1.Controls.Add(Me.chkStage)
        Me.GroupBox1.Controls.Add(Me.chkEC)
        Me.GroupBox1.Controls.Add(Me.chkTemperature)
        Me.GroupBox1.Controls.Add(Me.chkFlow)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(528, 112)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Physical Data Needed"
        '
        'lblStage
        '
        Me.lblStage.AutoSize = True
        Me.lblStage.Location = New System.Drawing.Point(23, 88)
        Me.lblStage.Name = "lblStage"
        Me.lblStage.Size = New System.Drawing.Size(35, 13)
        Me.lblStage.TabIndex = 12
        Me.lblStage.Text = "Stage"
        '
        'lblEC
        '
        Me.lblEC.AutoSize = True
        Me.lblEC.Location = New System.Drawing.Point(23, 65)
        Me.lblEC.Name = "lblEC"
        Me.lblEC.Size = New System.Drawing.Size(21, 13)
        Me.lblEC.TabIndex = 11
        Me.lblEC.Text = "EC"
        '
        'lblTemperature
        '
        Me.lblTemperature.AutoSize = True
        Me.lblTemperature.Location = New System.Drawing.Point(23, 42)
        Me.lblTemperature.Name = "lblTemperature"
        Me.lblTemperature.Size = New System.Drawing.Size(67, 13)
        Me.lblTemperature.TabIndex = 10
        Me.lblTemperature.Text = "Temperature"
        '
        'lblFlow
        '
        Me.lblFlow.AutoSize = True
        Me.lblFlow.Location = New System.Drawing.Point(23, 19)
        Me.lblFlow.Name = "lblFlow"
        Me.lblFlow.Size = New System.Drawing.Size(29, 13)
        Me.lblFlow.TabIndex = 9
        Me.lblFlow.Text = "Flow"
        '
        'chkStage
        '
        Me.chkStage.AutoSize = True
        Me.chkStage.Enabled = False
        Me.chkStage.Location = New System.Drawing.Point(6, 88)
        Me.chkStage.Name = "chkStage"
        Me.chkStage.Size = New System.Drawing.Size(15, 14)
        Me.chkStage.TabIndex = 8
        Me.chkStage.UseVisualStyleBackColor = True
        '
        'chkEC
        '
        Me.chkEC.AutoSize = True
        Me.chkEC.Enabled = False
        Me.chkEC.Location = New System.Drawing.Point(6, 65)
        Me.chkEC.Name = "chkEC"
        Me.chkEC.Size = New System.Drawing.Size(15, 14)
        Me.chkEC.TabIndex = 7
        Me.chkEC.UseVisualStyleBackColor = True
        '
        'chkTemperature
        '
        Me.chkTemperature.AutoSize = True
        Me.chkTemperature.Enabled = False
        Me.chkTemperature.Location = New System.Drawing.Point(6, 42)
        Me.chkTemperature.Name = "chkTemperature"
        Me.chkTemperature.Size = New System.Drawing.Size(15, 14)
        Me.chkTemperature.TabIndex = 6
        Me.chkTemperature.UseVisualStyleBackColor = True
        '
        'chkFlow
        '
        Me.chkFlow.AutoSize = True
        Me.chkFlow.Enabled = False
        Me.chkFlow.Location = New System.Drawing.Point(6, 19)
        Me.chkFlow.Name = "chkFlow"
        Me.chkFlow.Size = New System.Drawing.Size(15, 14)
        Me.chkFlow.TabIndex = 5
        Me.chkFlow.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl.Location = New System.Drawing.Point(13, 131)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(528, 206)
        Me.TabControl.TabIndex = 1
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
        Me.ImageListIndicatorsTree.Images.SetKeyName(6, "HazardThresholdsNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(7, "DataReviewNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(8, "DeltaEFTNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(9, "SacDeltaEFTNodeKey")
        Me.ImageListIndicatorsTree.Images.SetKeyName(10, "SacEFTNodeKey")
        '
        'ModelSettingsTreeView
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(555, 377)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "ModelSettingsTreeView"
        Me.ShowIcon = False
        Me.Text = "Model Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkStage As System.Windows.Forms.CheckBox
    Friend WithEvents chkEC As System.Windows.Forms.CheckBox
    Friend WithEvents chkTemperature As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlow As System.Windows.Forms.CheckBox
    Friend WithEvents lblFlow As System.Windows.Forms.Label
    Friend WithEvents lblStage As System.Windows.Forms.Label
    Friend WithEvents lblEC As System.Windows.Forms.Label
    Friend WithEvents lblTemperature As System.Windows.Forms.Label
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents ImageListIndicatorsTree As System.Windows.Forms.ImageList
End Class

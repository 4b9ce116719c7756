<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModelSettingsDialog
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
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.grpIncludedData = New System.Windows.Forms.GroupBox
        Me.chkStage = New System.Windows.Forms.CheckBox
        Me.chkEC = New System.Windows.Forms.CheckBox
        Me.chkTemperature = New System.Windows.Forms.CheckBox
        Me.chkFlow = New System.Windows.Forms.CheckBox
        Me.IndicatorsControl = New UserInterface.IndicatorsControl
        Me.grpIncludedData.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(741, 389)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(660, 389)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpIncludedData
        '
        Me.grpIncludedData.Controls.Add(Me.chkStage)
        Me.grpIncludedData.Controls.Add(Me.chkEC)
        Me.grpIncludedData.Controls.Add(Me.chkTemperature)
        Me.grpIncludedData.Controls.Add(Me.chkFlow)
        Me.grpIncludedData.Location = New System.Drawing.Point(12, 13)
        Me.grpIncludedData.Name = "grpIncludedData"
        Me.grpIncludedData.Size = New System.Drawing.Size(804, 112)
        Me.grpIncludedData.TabIndex = 3
        Me.grpIncludedData.TabStop = False
        Me.grpIncludedData.Text = "Included Data"
        '
        'chkStage
        '
        Me.chkStage.AutoSize = True
        Me.chkStage.Checked = True
        Me.chkStage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStage.Location = New System.Drawing.Point(11, 88)
        Me.chkStage.Name = "chkStage"
        Me.chkStage.Size = New System.Drawing.Size(54, 17)
        Me.chkStage.TabIndex = 4
        Me.chkStage.Text = "Stage"
        Me.chkStage.UseVisualStyleBackColor = True
        '
        'chkEC
        '
        Me.chkEC.AutoSize = True
        Me.chkEC.Checked = True
        Me.chkEC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEC.Location = New System.Drawing.Point(11, 65)
        Me.chkEC.Name = "chkEC"
        Me.chkEC.Size = New System.Drawing.Size(40, 17)
        Me.chkEC.TabIndex = 3
        Me.chkEC.Text = "EC"
        Me.chkEC.UseVisualStyleBackColor = True
        '
        'chkTemperature
        '
        Me.chkTemperature.AutoSize = True
        Me.chkTemperature.Checked = True
        Me.chkTemperature.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTemperature.Location = New System.Drawing.Point(11, 42)
        Me.chkTemperature.Name = "chkTemperature"
        Me.chkTemperature.Size = New System.Drawing.Size(86, 17)
        Me.chkTemperature.TabIndex = 2
        Me.chkTemperature.Text = "Temperature"
        Me.chkTemperature.UseVisualStyleBackColor = True
        '
        'chkFlow
        '
        Me.chkFlow.AutoSize = True
        Me.chkFlow.Checked = True
        Me.chkFlow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFlow.Location = New System.Drawing.Point(11, 19)
        Me.chkFlow.Name = "chkFlow"
        Me.chkFlow.Size = New System.Drawing.Size(48, 17)
        Me.chkFlow.TabIndex = 1
        Me.chkFlow.Text = "Flow"
        Me.chkFlow.UseVisualStyleBackColor = True
        '
        'IndicatorsControl
        '
        Me.IndicatorsControl.HasChanges = False
        Me.IndicatorsControl.Location = New System.Drawing.Point(12, 131)
        Me.IndicatorsControl.Name = "IndicatorsControl"
        Me.IndicatorsControl.Size = New System.Drawing.Size(804, 252)
        Me.IndicatorsControl.TabIndex = 4
        '
        'ModelSettingsDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(827, 420)
        Me.Controls.Add(Me.IndicatorsControl)
        Me.Controls.Add(Me.grpIncludedData)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ModelSettingsDialog"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Model Settings"
        Me.TopMost = True
        Me.grpIncludedData.ResumeLayout(False)
        Me.grpIncludedData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpIncludedData As System.Windows.Forms.GroupBox
    Friend WithEvents chkTemperature As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkEC As System.Windows.Forms.CheckBox
    Friend WithEvents IndicatorsControl As UserInterface.IndicatorsControl
    Friend WithEvents chkStage As System.Windows.Forms.CheckBox
End Class

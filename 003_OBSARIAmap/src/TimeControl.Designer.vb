<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimeControl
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
        Me.sliderTime = New System.Windows.Forms.TrackBar()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.btnPlay = New System.Windows.Forms.Button()
        CType(Me.sliderTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sliderTime
        '
        Me.sliderTime.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sliderTime.Location = New System.Drawing.Point(83, 8)
        Me.sliderTime.Name = "sliderTime"
        Me.sliderTime.Size = New System.Drawing.Size(286, 45)
        Me.sliderTime.TabIndex = 0
        Me.sliderTime.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblDate
        '
        Me.lblDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(3, 13)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(30, 13)
        Me.lblDate.TabIndex = 1
        Me.lblDate.Text = "Date"
        '
        'btnPlay
        '
        Me.btnPlay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlay.Image = Global.OBSARIA.map.My.Resources.Resources.mmimg5
        Me.btnPlay.Location = New System.Drawing.Point(375, 5)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(29, 29)
        Me.btnPlay.TabIndex = 2
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'TimeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnPlay)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.sliderTime)
        Me.Name = "TimeControl"
        Me.Size = New System.Drawing.Size(413, 38)
        CType(Me.sliderTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sliderTime As System.Windows.Forms.TrackBar
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents btnPlay As System.Windows.Forms.Button

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataFileControl
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxFileName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxComment = New System.Windows.Forms.TextBox()
        Me.LabelFileSize = New System.Windows.Forms.Label()
        Me.ButtonStartUpload = New System.Windows.Forms.Button()
        Me.ButtonStartDownload = New System.Windows.Forms.Button()
        Me.ButtonCancelDownload = New System.Windows.Forms.Button()
        Me.ProgressBarDownload = New System.Windows.Forms.ProgressBar()
        Me.ProgressBarUpload = New System.Windows.Forms.ProgressBar()
        Me.ButtonCancelUpload = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'TextBoxFileName
        '
        Me.TextBoxFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFileName.Location = New System.Drawing.Point(11, 32)
        Me.TextBoxFileName.Name = "TextBoxFileName"
        Me.TextBoxFileName.Size = New System.Drawing.Size(746, 20)
        Me.TextBoxFileName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Comment:"
        '
        'TextBoxComment
        '
        Me.TextBoxComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxComment.Location = New System.Drawing.Point(11, 87)
        Me.TextBoxComment.Multiline = True
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.TextBoxComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxComment.Size = New System.Drawing.Size(746, 176)
        Me.TextBoxComment.TabIndex = 1
        '
        'LabelFileSize
        '
        Me.LabelFileSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelFileSize.AutoSize = True
        Me.LabelFileSize.Location = New System.Drawing.Point(10, 280)
        Me.LabelFileSize.Name = "LabelFileSize"
        Me.LabelFileSize.Size = New System.Drawing.Size(47, 13)
        Me.LabelFileSize.TabIndex = 9
        Me.LabelFileSize.Text = "File size:"
        '
        'ButtonStartUpload
        '
        Me.ButtonStartUpload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonStartUpload.Location = New System.Drawing.Point(11, 345)
        Me.ButtonStartUpload.Name = "ButtonStartUpload"
        Me.ButtonStartUpload.Size = New System.Drawing.Size(109, 26)
        Me.ButtonStartUpload.TabIndex = 4
        Me.ButtonStartUpload.Text = "Upload..."
        Me.ButtonStartUpload.UseVisualStyleBackColor = True
        '
        'ButtonStartDownload
        '
        Me.ButtonStartDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonStartDownload.Location = New System.Drawing.Point(11, 309)
        Me.ButtonStartDownload.Name = "ButtonStartDownload"
        Me.ButtonStartDownload.Size = New System.Drawing.Size(109, 26)
        Me.ButtonStartDownload.TabIndex = 2
        Me.ButtonStartDownload.Text = "Download..."
        Me.ButtonStartDownload.UseVisualStyleBackColor = True
        '
        'ButtonCancelDownload
        '
        Me.ButtonCancelDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancelDownload.Image = Global.UserInterface.My.Resources.Resources.Cancel16x16
        Me.ButtonCancelDownload.Location = New System.Drawing.Point(725, 309)
        Me.ButtonCancelDownload.Name = "ButtonCancelDownload"
        Me.ButtonCancelDownload.Size = New System.Drawing.Size(33, 26)
        Me.ButtonCancelDownload.TabIndex = 3
        Me.ButtonCancelDownload.UseVisualStyleBackColor = True
        '
        'ProgressBarDownload
        '
        Me.ProgressBarDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarDownload.Location = New System.Drawing.Point(126, 309)
        Me.ProgressBarDownload.Name = "ProgressBarDownload"
        Me.ProgressBarDownload.Size = New System.Drawing.Size(593, 26)
        Me.ProgressBarDownload.TabIndex = 8
        '
        'ProgressBarUpload
        '
        Me.ProgressBarUpload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarUpload.Location = New System.Drawing.Point(126, 345)
        Me.ProgressBarUpload.Name = "ProgressBarUpload"
        Me.ProgressBarUpload.Size = New System.Drawing.Size(593, 26)
        Me.ProgressBarUpload.TabIndex = 11
        '
        'ButtonCancelUpload
        '
        Me.ButtonCancelUpload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancelUpload.Image = Global.UserInterface.My.Resources.Resources.Cancel16x16
        Me.ButtonCancelUpload.Location = New System.Drawing.Point(725, 345)
        Me.ButtonCancelUpload.Name = "ButtonCancelUpload"
        Me.ButtonCancelUpload.Size = New System.Drawing.Size(33, 26)
        Me.ButtonCancelUpload.TabIndex = 5
        Me.ButtonCancelUpload.UseVisualStyleBackColor = True
        '
        'DataFileControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.ProgressBarUpload)
        Me.Controls.Add(Me.ButtonCancelUpload)
        Me.Controls.Add(Me.LabelFileSize)
        Me.Controls.Add(Me.ProgressBarDownload)
        Me.Controls.Add(Me.ButtonCancelDownload)
        Me.Controls.Add(Me.ButtonStartDownload)
        Me.Controls.Add(Me.ButtonStartUpload)
        Me.Controls.Add(Me.TextBoxComment)
        Me.Controls.Add(Me.TextBoxFileName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "DataFileControl"
        Me.Size = New System.Drawing.Size(768, 389)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxComment As System.Windows.Forms.TextBox
    Friend WithEvents LabelFileSize As System.Windows.Forms.Label
    Friend WithEvents ButtonStartUpload As System.Windows.Forms.Button
    Friend WithEvents ButtonStartDownload As System.Windows.Forms.Button
    Friend WithEvents ButtonCancelDownload As System.Windows.Forms.Button
    Friend WithEvents ProgressBarDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBarUpload As System.Windows.Forms.ProgressBar
    Friend WithEvents ButtonCancelUpload As System.Windows.Forms.Button
End Class

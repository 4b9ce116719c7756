<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
        Me.ObsariaLogo = New System.Windows.Forms.PictureBox()
        Me.ELNOLORLogo = New System.Windows.Forms.PictureBox()
        Me.EldeRaLogo = New System.Windows.Forms.PictureBox()
        Me.PanelBackground = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelOtherLogos = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelProgressBar = New System.Windows.Forms.Panel()
        Me.ProgressBarSplash = New System.Windows.Forms.ProgressBar()
        Me.PanelMainLogo = New System.Windows.Forms.Panel()
        Me.SacEFTLogo = New System.Windows.Forms.PictureBox()
        CType(Me.ObsariaLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ELNOLORLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EldeRaLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBackground.SuspendLayout()
        Me.PanelOtherLogos.SuspendLayout()
        Me.PanelProgressBar.SuspendLayout()
        Me.PanelMainLogo.SuspendLayout()
        CType(Me.SacEFTLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ObsariaLogo
        '
        Me.ObsariaLogo.BackColor = System.Drawing.Color.White
        Me.ObsariaLogo.Image = My.Resources.Resources.obsaria
        Me.ObsariaLogo.InitialImage = My.Resources.Resources.obsaria
        Me.ObsariaLogo.Location = New System.Drawing.Point(283, 24)
        Me.ObsariaLogo.Name = "ObsariaLogo"
        Me.ObsariaLogo.Size = New System.Drawing.Size(163, 119)
        Me.ObsariaLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ObsariaLogo.TabIndex = 3
        Me.ObsariaLogo.TabStop = False
        Me.ObsariaLogo.UseWaitCursor = True
        '
        'ELNOLORLogo
        '
        Me.ELNOLORLogo.BackColor = System.Drawing.Color.White
        Me.ELNOLORLogo.Image = My.Resources.Resources.elnolor
        Me.ELNOLORLogo.Location = New System.Drawing.Point(18, 39)
        Me.ELNOLORLogo.Name = "ELNOLORLogo"
        Me.ELNOLORLogo.Size = New System.Drawing.Size(203, 85)
        Me.ELNOLORLogo.TabIndex = 5
        Me.ELNOLORLogo.TabStop = False
        Me.ELNOLORLogo.UseWaitCursor = True
        '
        'EldeRaLogo
        '
        Me.EldeRaLogo.BackColor = System.Drawing.Color.White
        Me.EldeRaLogo.Image = My.Resources.Resources.eldera_logo1
        Me.EldeRaLogo.Location = New System.Drawing.Point(503, 37)
        Me.EldeRaLogo.Name = "EldeRaLogo"
        Me.EldeRaLogo.Size = New System.Drawing.Size(229, 87)
        Me.EldeRaLogo.TabIndex = 11
        Me.EldeRaLogo.TabStop = False
        Me.EldeRaLogo.UseWaitCursor = True
        '
        'PanelBackground
        '
        Me.PanelBackground.BackColor = System.Drawing.Color.White
        Me.PanelBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelBackground.Controls.Add(Me.Label4)
        Me.PanelBackground.Controls.Add(Me.PanelOtherLogos)
        Me.PanelBackground.Controls.Add(Me.PanelProgressBar)
        Me.PanelBackground.Controls.Add(Me.PanelMainLogo)
        Me.PanelBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBackground.Location = New System.Drawing.Point(0, 0)
        Me.PanelBackground.Name = "PanelBackground"
        Me.PanelBackground.Size = New System.Drawing.Size(830, 448)
        Me.PanelBackground.TabIndex = 12
        Me.PanelBackground.UseWaitCursor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 379)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(213, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Please wait while the application initializes..."
        Me.Label4.UseWaitCursor = True
        '
        'PanelOtherLogos
        '
        Me.PanelOtherLogos.Controls.Add(Me.EldeRaLogo)
        Me.PanelOtherLogos.Controls.Add(Me.Label2)
        Me.PanelOtherLogos.Controls.Add(Me.ELNOLORLogo)
        Me.PanelOtherLogos.Controls.Add(Me.Label1)
        Me.PanelOtherLogos.Controls.Add(Me.Label3)
        Me.PanelOtherLogos.Controls.Add(Me.ObsariaLogo)
        Me.PanelOtherLogos.Location = New System.Drawing.Point(18, 215)
        Me.PanelOtherLogos.Name = "PanelOtherLogos"
        Me.PanelOtherLogos.Size = New System.Drawing.Size(749, 145)
        Me.PanelOtherLogos.TabIndex = 16
        Me.PanelOtherLogos.UseWaitCursor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(292, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Software Development"
        Me.Label2.UseWaitCursor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(204, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Project Design and Management"
        Me.Label1.UseWaitCursor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(560, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 16)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Project Funding"
        Me.Label3.UseWaitCursor = True
        '
        'PanelProgressBar
        '
        Me.PanelProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelProgressBar.BackColor = System.Drawing.SystemColors.Control
        Me.PanelProgressBar.Controls.Add(Me.ProgressBarSplash)
        Me.PanelProgressBar.Location = New System.Drawing.Point(18, 400)
        Me.PanelProgressBar.Name = "PanelProgressBar"
        Me.PanelProgressBar.Size = New System.Drawing.Size(790, 33)
        Me.PanelProgressBar.TabIndex = 16
        Me.PanelProgressBar.UseWaitCursor = True
        '
        'ProgressBarSplash
        '
        Me.ProgressBarSplash.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBarSplash.Location = New System.Drawing.Point(0, 0)
        Me.ProgressBarSplash.Name = "ProgressBarSplash"
        Me.ProgressBarSplash.Size = New System.Drawing.Size(790, 33)
        Me.ProgressBarSplash.Step = 1
        Me.ProgressBarSplash.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBarSplash.TabIndex = 15
        Me.ProgressBarSplash.UseWaitCursor = True
        '
        'PanelMainLogo
        '
        Me.PanelMainLogo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelMainLogo.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelMainLogo.Controls.Add(Me.SacEFTLogo)
        Me.PanelMainLogo.Location = New System.Drawing.Point(-1, -1)
        Me.PanelMainLogo.Name = "PanelMainLogo"
        Me.PanelMainLogo.Size = New System.Drawing.Size(830, 191)
        Me.PanelMainLogo.TabIndex = 16
        Me.PanelMainLogo.UseWaitCursor = True
        '
        'SacEFTLogo
        '
        Me.SacEFTLogo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SacEFTLogo.BackColor = System.Drawing.Color.LightSteelBlue
        Me.SacEFTLogo.Image = My.Resources.Resources.EFTLogo
        Me.SacEFTLogo.Location = New System.Drawing.Point(10, 9)
        Me.SacEFTLogo.Name = "SacEFTLogo"
        Me.SacEFTLogo.Padding = New System.Windows.Forms.Padding(4)
        Me.SacEFTLogo.Size = New System.Drawing.Size(805, 179)
        Me.SacEFTLogo.TabIndex = 6
        Me.SacEFTLogo.TabStop = False
        Me.SacEFTLogo.UseWaitCursor = True
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkGreen
        Me.ClientSize = New System.Drawing.Size(830, 448)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanelBackground)
        Me.Enabled = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.UseWaitCursor = True
        CType(Me.ObsariaLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ELNOLORLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EldeRaLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBackground.ResumeLayout(False)
        Me.PanelBackground.PerformLayout()
        Me.PanelOtherLogos.ResumeLayout(False)
        Me.PanelOtherLogos.PerformLayout()
        Me.PanelProgressBar.ResumeLayout(False)
        Me.PanelMainLogo.ResumeLayout(False)
        CType(Me.SacEFTLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ObsariaLogo As System.Windows.Forms.PictureBox
    Friend WithEvents ELNOLORLogo As System.Windows.Forms.PictureBox
    Friend WithEvents EldeRaLogo As System.Windows.Forms.PictureBox
    Friend WithEvents PanelBackground As System.Windows.Forms.Panel
    Friend WithEvents SacEFTLogo As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBarSplash As System.Windows.Forms.ProgressBar
    Friend WithEvents PanelProgressBar As System.Windows.Forms.Panel
    Friend WithEvents PanelMainLogo As System.Windows.Forms.Panel
    Friend WithEvents PanelOtherLogos As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class

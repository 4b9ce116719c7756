<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScenarioSummaryControl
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelSimEndDate = New System.Windows.Forms.Label()
        Me.TextBoxScenarioDescription = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxScenarioName = New System.Windows.Forms.TextBox()
        Me.LabelRunDateCompleted = New System.Windows.Forms.Label()
        Me.LabelRunDate = New System.Windows.Forms.Label()
        Me.LabelSimStartDate = New System.Windows.Forms.Label()
        Me.LabelCreatedDate = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelAuthor = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Description:"
        '
        'LabelSimEndDate
        '
        Me.LabelSimEndDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelSimEndDate.AutoSize = True
        Me.LabelSimEndDate.Location = New System.Drawing.Point(160, 405)
        Me.LabelSimEndDate.Name = "LabelSimEndDate"
        Me.LabelSimEndDate.Size = New System.Drawing.Size(103, 13)
        Me.LabelSimEndDate.TabIndex = 2
        Me.LabelSimEndDate.Text = "Simulation end date:"
        '
        'TextBoxScenarioDescription
        '
        Me.TextBoxScenarioDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxScenarioDescription.Location = New System.Drawing.Point(14, 79)
        Me.TextBoxScenarioDescription.Multiline = True
        Me.TextBoxScenarioDescription.Name = "TextBoxScenarioDescription"
        Me.TextBoxScenarioDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxScenarioDescription.Size = New System.Drawing.Size(591, 214)
        Me.TextBoxScenarioDescription.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Name:"
        '
        'TextBoxScenarioName
        '
        Me.TextBoxScenarioName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxScenarioName.Location = New System.Drawing.Point(14, 31)
        Me.TextBoxScenarioName.Name = "TextBoxScenarioName"
        Me.TextBoxScenarioName.Size = New System.Drawing.Size(591, 20)
        Me.TextBoxScenarioName.TabIndex = 0
        '
        'LabelRunDateCompleted
        '
        Me.LabelRunDateCompleted.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelRunDateCompleted.AutoSize = True
        Me.LabelRunDateCompleted.Location = New System.Drawing.Point(160, 430)
        Me.LabelRunDateCompleted.Name = "LabelRunDateCompleted"
        Me.LabelRunDateCompleted.Size = New System.Drawing.Size(106, 13)
        Me.LabelRunDateCompleted.TabIndex = 2
        Me.LabelRunDateCompleted.Text = "Run date completed:"
        '
        'LabelRunDate
        '
        Me.LabelRunDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelRunDate.AutoSize = True
        Me.LabelRunDate.Location = New System.Drawing.Point(160, 355)
        Me.LabelRunDate.Name = "LabelRunDate"
        Me.LabelRunDate.Size = New System.Drawing.Size(54, 13)
        Me.LabelRunDate.TabIndex = 2
        Me.LabelRunDate.Text = "Run date:"
        '
        'LabelSimStartDate
        '
        Me.LabelSimStartDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelSimStartDate.AutoSize = True
        Me.LabelSimStartDate.Location = New System.Drawing.Point(160, 380)
        Me.LabelSimStartDate.Name = "LabelSimStartDate"
        Me.LabelSimStartDate.Size = New System.Drawing.Size(105, 13)
        Me.LabelSimStartDate.TabIndex = 2
        Me.LabelSimStartDate.Text = "Simulation start date:"
        '
        'LabelCreatedDate
        '
        Me.LabelCreatedDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCreatedDate.AutoSize = True
        Me.LabelCreatedDate.Location = New System.Drawing.Point(160, 330)
        Me.LabelCreatedDate.Name = "LabelCreatedDate"
        Me.LabelCreatedDate.Size = New System.Drawing.Size(71, 13)
        Me.LabelCreatedDate.TabIndex = 2
        Me.LabelCreatedDate.Text = "Created date:"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(11, 380)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(127, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Simulation start date:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(11, 330)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Created date:"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(11, 430)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Run date completed:"
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(11, 355)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(63, 13)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "Run date:"
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(11, 405)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(123, 13)
        Me.Label12.TabIndex = 7
        Me.Label12.Text = "Simulation end date:"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 307)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Author:"
        '
        'LabelAuthor
        '
        Me.LabelAuthor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelAuthor.AutoSize = True
        Me.LabelAuthor.Location = New System.Drawing.Point(160, 307)
        Me.LabelAuthor.Name = "LabelAuthor"
        Me.LabelAuthor.Size = New System.Drawing.Size(41, 13)
        Me.LabelAuthor.TabIndex = 12
        Me.LabelAuthor.Text = "Author:"
        '
        'ScenarioSummaryControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelAuthor)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TextBoxScenarioName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxScenarioDescription)
        Me.Controls.Add(Me.LabelSimStartDate)
        Me.Controls.Add(Me.LabelCreatedDate)
        Me.Controls.Add(Me.LabelRunDateCompleted)
        Me.Controls.Add(Me.LabelRunDate)
        Me.Controls.Add(Me.LabelSimEndDate)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ScenarioSummaryControl"
        Me.Size = New System.Drawing.Size(619, 458)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelSimEndDate As System.Windows.Forms.Label
    Friend WithEvents TextBoxScenarioDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxScenarioName As System.Windows.Forms.TextBox
    Friend WithEvents LabelRunDateCompleted As System.Windows.Forms.Label
    Friend WithEvents LabelRunDate As System.Windows.Forms.Label
    Friend WithEvents LabelSimStartDate As System.Windows.Forms.Label
    Friend WithEvents LabelCreatedDate As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelAuthor As System.Windows.Forms.Label

End Class

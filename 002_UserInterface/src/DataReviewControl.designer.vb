<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataReviewControl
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
        Me.TextBoxSubject = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ComboBoxUsers = New System.Windows.Forms.ComboBox()
        Me.ComboBoxRigor = New System.Windows.Forms.ComboBox()
        Me.ComboBoxRelevance = New System.Windows.Forms.ComboBox()
        Me.ComboBoxApplicability = New System.Windows.Forms.ComboBox()
        Me.TextBoxComments = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelReviewDate = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ButtonNewReviewer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBoxSubject
        '
        Me.TextBoxSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSubject.Location = New System.Drawing.Point(16, 82)
        Me.TextBoxSubject.MaxLength = 500
        Me.TextBoxSubject.Name = "TextBoxSubject"
        Me.TextBoxSubject.Size = New System.Drawing.Size(523, 20)
        Me.TextBoxSubject.TabIndex = 2
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "Subject:"
        '
        'ComboBoxUsers
        '
        Me.ComboBoxUsers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxUsers.FormattingEnabled = True
        Me.ComboBoxUsers.Location = New System.Drawing.Point(16, 28)
        Me.ComboBoxUsers.Name = "ComboBoxUsers"
        Me.ComboBoxUsers.Size = New System.Drawing.Size(416, 21)
        Me.ComboBoxUsers.Sorted = True
        Me.ComboBoxUsers.TabIndex = 0
        '
        'ComboBoxRigor
        '
        Me.ComboBoxRigor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxRigor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRigor.FormattingEnabled = True
        Me.ComboBoxRigor.Location = New System.Drawing.Point(16, 504)
        Me.ComboBoxRigor.Name = "ComboBoxRigor"
        Me.ComboBoxRigor.Size = New System.Drawing.Size(523, 21)
        Me.ComboBoxRigor.TabIndex = 6
        '
        'ComboBoxRelevance
        '
        Me.ComboBoxRelevance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxRelevance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRelevance.FormattingEnabled = True
        Me.ComboBoxRelevance.Location = New System.Drawing.Point(16, 452)
        Me.ComboBoxRelevance.Name = "ComboBoxRelevance"
        Me.ComboBoxRelevance.Size = New System.Drawing.Size(523, 21)
        Me.ComboBoxRelevance.TabIndex = 5
        '
        'ComboBoxApplicability
        '
        Me.ComboBoxApplicability.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxApplicability.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxApplicability.FormattingEnabled = True
        Me.ComboBoxApplicability.Location = New System.Drawing.Point(16, 400)
        Me.ComboBoxApplicability.Name = "ComboBoxApplicability"
        Me.ComboBoxApplicability.Size = New System.Drawing.Size(523, 21)
        Me.ComboBoxApplicability.TabIndex = 4
        '
        'TextBoxComments
        '
        Me.TextBoxComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxComments.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxComments.Location = New System.Drawing.Point(16, 135)
        Me.TextBoxComments.Multiline = True
        Me.TextBoxComments.Name = "TextBoxComments"
        Me.TextBoxComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxComments.Size = New System.Drawing.Size(523, 233)
        Me.TextBoxComments.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 117)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 13)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Comments:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 485)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Rigor:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 434)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Relevance:"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 382)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Applicability:"
        '
        'LabelReviewDate
        '
        Me.LabelReviewDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelReviewDate.AutoSize = True
        Me.LabelReviewDate.Location = New System.Drawing.Point(15, 539)
        Me.LabelReviewDate.Name = "LabelReviewDate"
        Me.LabelReviewDate.Size = New System.Drawing.Size(72, 13)
        Me.LabelReviewDate.TabIndex = 23
        Me.LabelReviewDate.Text = "Review Date:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Reviewer:"
        '
        'ButtonNewReviewer
        '
        Me.ButtonNewReviewer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNewReviewer.Location = New System.Drawing.Point(438, 27)
        Me.ButtonNewReviewer.Name = "ButtonNewReviewer"
        Me.ButtonNewReviewer.Size = New System.Drawing.Size(101, 23)
        Me.ButtonNewReviewer.TabIndex = 1
        Me.ButtonNewReviewer.Text = "New Reviewer..."
        Me.ButtonNewReviewer.UseVisualStyleBackColor = True
        '
        'DataReviewControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.ButtonNewReviewer)
        Me.Controls.Add(Me.TextBoxSubject)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ComboBoxUsers)
        Me.Controls.Add(Me.ComboBoxRigor)
        Me.Controls.Add(Me.ComboBoxRelevance)
        Me.Controls.Add(Me.ComboBoxApplicability)
        Me.Controls.Add(Me.TextBoxComments)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LabelReviewDate)
        Me.Controls.Add(Me.Label2)
        Me.Name = "DataReviewControl"
        Me.Size = New System.Drawing.Size(557, 571)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxUsers As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxRigor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxRelevance As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxApplicability As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxComments As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LabelReviewDate As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonNewReviewer As System.Windows.Forms.Button

End Class

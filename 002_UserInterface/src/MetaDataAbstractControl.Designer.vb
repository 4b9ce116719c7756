<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MetaDataAbstractControl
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
        Me.CheckBoxAbstractIsDraft = New System.Windows.Forms.CheckBox()
        Me.TextBoxAbstractStudyFindings = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxAbstractStudyPurpose = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxAbstractKeywords = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxAbstractAbstract = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxAbstractTitle = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxAbstractIsDraft
        '
        Me.CheckBoxAbstractIsDraft.AutoSize = True
        Me.CheckBoxAbstractIsDraft.Location = New System.Drawing.Point(10, 760)
        Me.CheckBoxAbstractIsDraft.Name = "CheckBoxAbstractIsDraft"
        Me.CheckBoxAbstractIsDraft.Size = New System.Drawing.Size(58, 17)
        Me.CheckBoxAbstractIsDraft.TabIndex = 5
        Me.CheckBoxAbstractIsDraft.Text = "Is draft"
        Me.CheckBoxAbstractIsDraft.UseVisualStyleBackColor = True
        '
        'TextBoxAbstractStudyFindings
        '
        Me.TextBoxAbstractStudyFindings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAbstractStudyFindings.Location = New System.Drawing.Point(10, 647)
        Me.TextBoxAbstractStudyFindings.Multiline = True
        Me.TextBoxAbstractStudyFindings.Name = "TextBoxAbstractStudyFindings"
        Me.TextBoxAbstractStudyFindings.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxAbstractStudyFindings.Size = New System.Drawing.Size(335, 96)
        Me.TextBoxAbstractStudyFindings.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 627)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "Study findings:"
        '
        'TextBoxAbstractStudyPurpose
        '
        Me.TextBoxAbstractStudyPurpose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAbstractStudyPurpose.Location = New System.Drawing.Point(10, 518)
        Me.TextBoxAbstractStudyPurpose.Multiline = True
        Me.TextBoxAbstractStudyPurpose.Name = "TextBoxAbstractStudyPurpose"
        Me.TextBoxAbstractStudyPurpose.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxAbstractStudyPurpose.Size = New System.Drawing.Size(335, 96)
        Me.TextBoxAbstractStudyPurpose.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 498)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Study purpose:"
        '
        'TextBoxAbstractKeywords
        '
        Me.TextBoxAbstractKeywords.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAbstractKeywords.Location = New System.Drawing.Point(10, 386)
        Me.TextBoxAbstractKeywords.Multiline = True
        Me.TextBoxAbstractKeywords.Name = "TextBoxAbstractKeywords"
        Me.TextBoxAbstractKeywords.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxAbstractKeywords.Size = New System.Drawing.Size(335, 96)
        Me.TextBoxAbstractKeywords.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 367)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Keywords:"
        '
        'TextBoxAbstractAbstract
        '
        Me.TextBoxAbstractAbstract.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAbstractAbstract.Location = New System.Drawing.Point(10, 81)
        Me.TextBoxAbstractAbstract.Multiline = True
        Me.TextBoxAbstractAbstract.Name = "TextBoxAbstractAbstract"
        Me.TextBoxAbstractAbstract.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxAbstractAbstract.Size = New System.Drawing.Size(335, 272)
        Me.TextBoxAbstractAbstract.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Abstract:"
        '
        'TextBoxAbstractTitle
        '
        Me.TextBoxAbstractTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAbstractTitle.Location = New System.Drawing.Point(10, 29)
        Me.TextBoxAbstractTitle.Name = "TextBoxAbstractTitle"
        Me.TextBoxAbstractTitle.Size = New System.Drawing.Size(335, 20)
        Me.TextBoxAbstractTitle.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Title:"
        '
        'MetaDataAbstractControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CheckBoxAbstractIsDraft)
        Me.Controls.Add(Me.TextBoxAbstractStudyFindings)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxAbstractStudyPurpose)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBoxAbstractKeywords)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxAbstractAbstract)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxAbstractTitle)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MetaDataAbstractControl"
        Me.Size = New System.Drawing.Size(356, 790)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBoxAbstractIsDraft As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxAbstractStudyFindings As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAbstractStudyPurpose As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAbstractKeywords As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAbstractAbstract As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAbstractTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class

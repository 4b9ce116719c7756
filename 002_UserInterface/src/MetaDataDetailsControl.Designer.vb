<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MetaDataDetailsControl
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
    Me.TextBoxDetailsVersion = New System.Windows.Forms.TextBox()
    Me.TextBoxDetailsReferenceURL = New System.Windows.Forms.TextBox()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.TextBoxDetailsIsReferencedBy = New System.Windows.Forms.TextBox()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.TextBoxDetailsKeyAssumptions = New System.Windows.Forms.TextBox()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.TextBoxDetailsKeyUncertainties = New System.Windows.Forms.TextBox()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.TextBoxDetailsEmbeddedOptions = New System.Windows.Forms.TextBox()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.SuspendLayout()
    '
    'TextBoxDetailsVersion
    '
    Me.TextBoxDetailsVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsVersion.Location = New System.Drawing.Point(13, 519)
    Me.TextBoxDetailsVersion.Name = "TextBoxDetailsVersion"
    Me.TextBoxDetailsVersion.Size = New System.Drawing.Size(453, 20)
    Me.TextBoxDetailsVersion.TabIndex = 5
    '
    'TextBoxDetailsReferenceURL
    '
    Me.TextBoxDetailsReferenceURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsReferenceURL.Location = New System.Drawing.Point(13, 468)
    Me.TextBoxDetailsReferenceURL.Name = "TextBoxDetailsReferenceURL"
    Me.TextBoxDetailsReferenceURL.Size = New System.Drawing.Size(453, 20)
    Me.TextBoxDetailsReferenceURL.TabIndex = 4
    '
    'Label11
    '
    Me.Label11.AutoSize = True
    Me.Label11.Location = New System.Drawing.Point(8, 500)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(45, 13)
    Me.Label11.TabIndex = 28
    Me.Label11.Text = "Version:"
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.Location = New System.Drawing.Point(8, 449)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(85, 13)
    Me.Label10.TabIndex = 29
    Me.Label10.Text = "Reference URL:"
    '
    'TextBoxDetailsIsReferencedBy
    '
    Me.TextBoxDetailsIsReferencedBy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsIsReferencedBy.Location = New System.Drawing.Point(13, 419)
    Me.TextBoxDetailsIsReferencedBy.Name = "TextBoxDetailsIsReferencedBy"
    Me.TextBoxDetailsIsReferencedBy.Size = New System.Drawing.Size(453, 20)
    Me.TextBoxDetailsIsReferencedBy.TabIndex = 3
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Location = New System.Drawing.Point(8, 400)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(86, 13)
    Me.Label9.TabIndex = 26
    Me.Label9.Text = "Is referenced by:"
    '
    'TextBoxDetailsKeyAssumptions
    '
    Me.TextBoxDetailsKeyAssumptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsKeyAssumptions.Location = New System.Drawing.Point(13, 292)
    Me.TextBoxDetailsKeyAssumptions.Multiline = True
    Me.TextBoxDetailsKeyAssumptions.Name = "TextBoxDetailsKeyAssumptions"
    Me.TextBoxDetailsKeyAssumptions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.TextBoxDetailsKeyAssumptions.Size = New System.Drawing.Size(453, 96)
    Me.TextBoxDetailsKeyAssumptions.TabIndex = 2
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Location = New System.Drawing.Point(8, 272)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(89, 13)
    Me.Label6.TabIndex = 24
    Me.Label6.Text = "Key assumptions:"
    '
    'TextBoxDetailsKeyUncertainties
    '
    Me.TextBoxDetailsKeyUncertainties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsKeyUncertainties.Location = New System.Drawing.Point(13, 163)
    Me.TextBoxDetailsKeyUncertainties.Multiline = True
    Me.TextBoxDetailsKeyUncertainties.Name = "TextBoxDetailsKeyUncertainties"
    Me.TextBoxDetailsKeyUncertainties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.TextBoxDetailsKeyUncertainties.Size = New System.Drawing.Size(453, 96)
    Me.TextBoxDetailsKeyUncertainties.TabIndex = 1
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(8, 143)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(91, 13)
    Me.Label7.TabIndex = 22
    Me.Label7.Text = "Key uncertainties:"
    '
    'TextBoxDetailsEmbeddedOptions
    '
    Me.TextBoxDetailsEmbeddedOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TextBoxDetailsEmbeddedOptions.Location = New System.Drawing.Point(13, 31)
    Me.TextBoxDetailsEmbeddedOptions.Multiline = True
    Me.TextBoxDetailsEmbeddedOptions.Name = "TextBoxDetailsEmbeddedOptions"
    Me.TextBoxDetailsEmbeddedOptions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.TextBoxDetailsEmbeddedOptions.Size = New System.Drawing.Size(453, 96)
    Me.TextBoxDetailsEmbeddedOptions.TabIndex = 0
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.Location = New System.Drawing.Point(8, 12)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(100, 13)
    Me.Label8.TabIndex = 20
    Me.Label8.Text = "Embedded Options:"
    '
    'MetaDataDetailsControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.TextBoxDetailsVersion)
    Me.Controls.Add(Me.TextBoxDetailsReferenceURL)
    Me.Controls.Add(Me.Label11)
    Me.Controls.Add(Me.Label10)
    Me.Controls.Add(Me.TextBoxDetailsIsReferencedBy)
    Me.Controls.Add(Me.Label9)
    Me.Controls.Add(Me.TextBoxDetailsKeyAssumptions)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.TextBoxDetailsKeyUncertainties)
    Me.Controls.Add(Me.Label7)
    Me.Controls.Add(Me.TextBoxDetailsEmbeddedOptions)
    Me.Controls.Add(Me.Label8)
    Me.Name = "MetaDataDetailsControl"
    Me.Size = New System.Drawing.Size(477, 561)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TextBoxDetailsVersion As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxDetailsReferenceURL As System.Windows.Forms.TextBox
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents TextBoxDetailsIsReferencedBy As System.Windows.Forms.TextBox
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents TextBoxDetailsKeyAssumptions As System.Windows.Forms.TextBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents TextBoxDetailsKeyUncertainties As System.Windows.Forms.TextBox
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents TextBoxDetailsEmbeddedOptions As System.Windows.Forms.TextBox
  Friend WithEvents Label8 As System.Windows.Forms.Label

End Class

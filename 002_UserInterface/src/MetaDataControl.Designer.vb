<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MetaDataControl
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
        Me.MetaDataTabControl = New System.Windows.Forms.TabControl()
        Me.TabPageAbstract = New System.Windows.Forms.TabPage()
        Me.AbstractPanel = New UserInterface.DoubleBufferedPanel()
        Me.AbstractControl = New UserInterface.MetaDataAbstractControl()
        Me.TabPageDetails = New System.Windows.Forms.TabPage()
        Me.DoubleBufferedPanel1 = New UserInterface.DoubleBufferedPanel()
        Me.DetailsControl = New UserInterface.MetaDataDetailsControl()
        Me.TabPageContacts = New System.Windows.Forms.TabPage()
        Me.TextBoxContactsContactEmail = New System.Windows.Forms.TextBox()
        Me.TextBoxContactsContactName = New System.Windows.Forms.TextBox()
        Me.TextBoxContactsContactPhone = New System.Windows.Forms.TextBox()
        Me.TextBoxContactsLeadAgency = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextBoxContactsPrincipalInvestigator = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.MetaDataTabControl.SuspendLayout()
        Me.TabPageAbstract.SuspendLayout()
        Me.AbstractPanel.SuspendLayout()
        Me.TabPageDetails.SuspendLayout()
        Me.DoubleBufferedPanel1.SuspendLayout()
        Me.TabPageContacts.SuspendLayout()
        Me.SuspendLayout()
        '
        'MetaDataTabControl
        '
        Me.MetaDataTabControl.Controls.Add(Me.TabPageAbstract)
        Me.MetaDataTabControl.Controls.Add(Me.TabPageDetails)
        Me.MetaDataTabControl.Controls.Add(Me.TabPageContacts)
        Me.MetaDataTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MetaDataTabControl.Location = New System.Drawing.Point(0, 0)
        Me.MetaDataTabControl.Name = "MetaDataTabControl"
        Me.MetaDataTabControl.SelectedIndex = 0
        Me.MetaDataTabControl.Size = New System.Drawing.Size(524, 828)
        Me.MetaDataTabControl.TabIndex = 0
        '
        'TabPageAbstract
        '
        Me.TabPageAbstract.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageAbstract.Controls.Add(Me.AbstractPanel)
        Me.TabPageAbstract.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAbstract.Name = "TabPageAbstract"
        Me.TabPageAbstract.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAbstract.Size = New System.Drawing.Size(516, 802)
        Me.TabPageAbstract.TabIndex = 0
        Me.TabPageAbstract.Text = "Abstract"
        '
        'AbstractPanel
        '
        Me.AbstractPanel.AutoScroll = True
        Me.AbstractPanel.Controls.Add(Me.AbstractControl)
        Me.AbstractPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AbstractPanel.Location = New System.Drawing.Point(3, 3)
        Me.AbstractPanel.Name = "AbstractPanel"
        Me.AbstractPanel.Size = New System.Drawing.Size(510, 796)
        Me.AbstractPanel.TabIndex = 0
        '
        'AbstractControl
        '
        Me.AbstractControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AbstractControl.Location = New System.Drawing.Point(3, 3)
        Me.AbstractControl.Name = "AbstractControl"
        Me.AbstractControl.Size = New System.Drawing.Size(504, 790)
        Me.AbstractControl.TabIndex = 0
        '
        'TabPageDetails
        '
        Me.TabPageDetails.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageDetails.Controls.Add(Me.DoubleBufferedPanel1)
        Me.TabPageDetails.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDetails.Name = "TabPageDetails"
        Me.TabPageDetails.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDetails.Size = New System.Drawing.Size(516, 802)
        Me.TabPageDetails.TabIndex = 1
        Me.TabPageDetails.Text = "Details"
        '
        'DoubleBufferedPanel1
        '
        Me.DoubleBufferedPanel1.AutoScroll = True
        Me.DoubleBufferedPanel1.Controls.Add(Me.DetailsControl)
        Me.DoubleBufferedPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferedPanel1.Location = New System.Drawing.Point(3, 3)
        Me.DoubleBufferedPanel1.Name = "DoubleBufferedPanel1"
        Me.DoubleBufferedPanel1.Size = New System.Drawing.Size(510, 796)
        Me.DoubleBufferedPanel1.TabIndex = 0
        '
        'DetailsControl
        '
        Me.DetailsControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsControl.Location = New System.Drawing.Point(3, 3)
        Me.DetailsControl.Name = "DetailsControl"
        Me.DetailsControl.Size = New System.Drawing.Size(504, 566)
        Me.DetailsControl.TabIndex = 0
        '
        'TabPageContacts
        '
        Me.TabPageContacts.Controls.Add(Me.TextBoxContactsContactEmail)
        Me.TabPageContacts.Controls.Add(Me.TextBoxContactsContactName)
        Me.TabPageContacts.Controls.Add(Me.TextBoxContactsContactPhone)
        Me.TabPageContacts.Controls.Add(Me.TextBoxContactsLeadAgency)
        Me.TabPageContacts.Controls.Add(Me.Label16)
        Me.TabPageContacts.Controls.Add(Me.Label12)
        Me.TabPageContacts.Controls.Add(Me.Label15)
        Me.TabPageContacts.Controls.Add(Me.Label13)
        Me.TabPageContacts.Controls.Add(Me.TextBoxContactsPrincipalInvestigator)
        Me.TabPageContacts.Controls.Add(Me.Label14)
        Me.TabPageContacts.Location = New System.Drawing.Point(4, 22)
        Me.TabPageContacts.Name = "TabPageContacts"
        Me.TabPageContacts.Size = New System.Drawing.Size(516, 802)
        Me.TabPageContacts.TabIndex = 2
        Me.TabPageContacts.Text = "Contacts"
        '
        'TextBoxContactsContactEmail
        '
        Me.TextBoxContactsContactEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxContactsContactEmail.Location = New System.Drawing.Point(15, 235)
        Me.TextBoxContactsContactEmail.Name = "TextBoxContactsContactEmail"
        Me.TextBoxContactsContactEmail.Size = New System.Drawing.Size(494, 20)
        Me.TextBoxContactsContactEmail.TabIndex = 4
        '
        'TextBoxContactsContactName
        '
        Me.TextBoxContactsContactName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxContactsContactName.Location = New System.Drawing.Point(15, 133)
        Me.TextBoxContactsContactName.Name = "TextBoxContactsContactName"
        Me.TextBoxContactsContactName.Size = New System.Drawing.Size(494, 20)
        Me.TextBoxContactsContactName.TabIndex = 2
        '
        'TextBoxContactsContactPhone
        '
        Me.TextBoxContactsContactPhone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxContactsContactPhone.Location = New System.Drawing.Point(15, 184)
        Me.TextBoxContactsContactPhone.Name = "TextBoxContactsContactPhone"
        Me.TextBoxContactsContactPhone.Size = New System.Drawing.Size(494, 20)
        Me.TextBoxContactsContactPhone.TabIndex = 3
        '
        'TextBoxContactsLeadAgency
        '
        Me.TextBoxContactsLeadAgency.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxContactsLeadAgency.Location = New System.Drawing.Point(15, 82)
        Me.TextBoxContactsLeadAgency.Name = "TextBoxContactsLeadAgency"
        Me.TextBoxContactsLeadAgency.Size = New System.Drawing.Size(494, 20)
        Me.TextBoxContactsLeadAgency.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 216)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(74, 13)
        Me.Label16.TabIndex = 23
        Me.Label16.Text = "Contact email:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 114)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(76, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "Contact name:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 165)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 13)
        Me.Label15.TabIndex = 22
        Me.Label15.Text = "Contact phone:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 63)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(72, 13)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Lead agency:"
        '
        'TextBoxContactsPrincipalInvestigator
        '
        Me.TextBoxContactsPrincipalInvestigator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxContactsPrincipalInvestigator.Location = New System.Drawing.Point(15, 33)
        Me.TextBoxContactsPrincipalInvestigator.Name = "TextBoxContactsPrincipalInvestigator"
        Me.TextBoxContactsPrincipalInvestigator.Size = New System.Drawing.Size(494, 20)
        Me.TextBoxContactsPrincipalInvestigator.TabIndex = 0
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(12, 14)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(107, 13)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "Principal investigator:"
        '
        'MetaDataControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MetaDataTabControl)
        Me.Name = "MetaDataControl"
        Me.Size = New System.Drawing.Size(524, 828)
        Me.MetaDataTabControl.ResumeLayout(False)
        Me.TabPageAbstract.ResumeLayout(False)
        Me.AbstractPanel.ResumeLayout(False)
        Me.TabPageDetails.ResumeLayout(False)
        Me.DoubleBufferedPanel1.ResumeLayout(False)
        Me.TabPageContacts.ResumeLayout(False)
        Me.TabPageContacts.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MetaDataTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPageAbstract As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDetails As System.Windows.Forms.TabPage
    Friend WithEvents TabPageContacts As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxContactsContactEmail As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxContactsContactName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxContactsContactPhone As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxContactsLeadAgency As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TextBoxContactsPrincipalInvestigator As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents AbstractPanel As UserInterface.DoubleBufferedPanel
    Friend WithEvents AbstractControl As UserInterface.MetaDataAbstractControl
    Friend WithEvents DoubleBufferedPanel1 As UserInterface.DoubleBufferedPanel
    Friend WithEvents DetailsControl As UserInterface.MetaDataDetailsControl

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserManager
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.UsersGridPanel = New System.Windows.Forms.Panel()
        Me.UsersDataGrid = New System.Windows.Forms.DataGridView()
        Me.UserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FirstName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LastName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Affiliation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WorkPhone = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MobilePhone = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HomePhone = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Email = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.URL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WorkAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Comment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.UsersGridPanel.SuspendLayout()
        CType(Me.UsersDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UsersGridPanel
        '
        Me.UsersGridPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.UsersGridPanel.BackColor = System.Drawing.Color.White
        Me.UsersGridPanel.Controls.Add(Me.UsersDataGrid)
        Me.UsersGridPanel.Location = New System.Drawing.Point(12, 12)
        Me.UsersGridPanel.Name = "UsersGridPanel"
        Me.UsersGridPanel.Size = New System.Drawing.Size(1143, 272)
        Me.UsersGridPanel.TabIndex = 0
        '
        'UsersDataGrid
        '
        Me.UsersDataGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.UsersDataGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.UsersDataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.UsersDataGrid.BackgroundColor = System.Drawing.Color.White
        Me.UsersDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.UsersDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UserName, Me.FirstName, Me.LastName, Me.Affiliation, Me.WorkPhone, Me.MobilePhone, Me.HomePhone, Me.Email, Me.URL, Me.WorkAddress, Me.Comment})
        Me.UsersDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsersDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.UsersDataGrid.MultiSelect = False
        Me.UsersDataGrid.Name = "UsersDataGrid"
        Me.UsersDataGrid.Size = New System.Drawing.Size(1143, 272)
        Me.UsersDataGrid.TabIndex = 0
        '
        'UserName
        '
        Me.UserName.DataPropertyName = "UserName"
        Me.UserName.HeaderText = "User Name"
        Me.UserName.MaxInputLength = 100
        Me.UserName.Name = "UserName"
        '
        'FirstName
        '
        Me.FirstName.DataPropertyName = "FirstName"
        Me.FirstName.HeaderText = "First Name"
        Me.FirstName.MaxInputLength = 20
        Me.FirstName.Name = "FirstName"
        '
        'LastName
        '
        Me.LastName.DataPropertyName = "LastName"
        Me.LastName.HeaderText = "Last Name"
        Me.LastName.MaxInputLength = 30
        Me.LastName.Name = "LastName"
        '
        'Affiliation
        '
        Me.Affiliation.DataPropertyName = "Affiliation"
        Me.Affiliation.HeaderText = "Afiliation"
        Me.Affiliation.MaxInputLength = 100
        Me.Affiliation.Name = "Affiliation"
        '
        'WorkPhone
        '
        Me.WorkPhone.DataPropertyName = "PhoneWork"
        Me.WorkPhone.HeaderText = "Work Phone"
        Me.WorkPhone.MaxInputLength = 18
        Me.WorkPhone.Name = "WorkPhone"
        '
        'MobilePhone
        '
        Me.MobilePhone.DataPropertyName = "PhoneMobile"
        Me.MobilePhone.HeaderText = "Mobile Phone"
        Me.MobilePhone.MaxInputLength = 18
        Me.MobilePhone.Name = "MobilePhone"
        '
        'HomePhone
        '
        Me.HomePhone.DataPropertyName = "PhoneHome"
        Me.HomePhone.HeaderText = "Home Phone"
        Me.HomePhone.MaxInputLength = 18
        Me.HomePhone.Name = "HomePhone"
        '
        'Email
        '
        Me.Email.DataPropertyName = "Email"
        Me.Email.HeaderText = "Email"
        Me.Email.MaxInputLength = 50
        Me.Email.Name = "Email"
        '
        'URL
        '
        Me.URL.DataPropertyName = "URL"
        Me.URL.HeaderText = "URL"
        Me.URL.MaxInputLength = 100
        Me.URL.Name = "URL"
        '
        'WorkAddress
        '
        Me.WorkAddress.DataPropertyName = "AddressWork"
        Me.WorkAddress.HeaderText = "Work Address"
        Me.WorkAddress.MaxInputLength = 100
        Me.WorkAddress.Name = "WorkAddress"
        '
        'Comment
        '
        Me.Comment.DataPropertyName = "Comment"
        Me.Comment.HeaderText = "Comment"
        Me.Comment.MaxInputLength = 8000
        Me.Comment.Name = "Comment"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(977, 292)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(97, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "Save Changes"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(1080, 292)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Location = New System.Drawing.Point(12, 292)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(99, 23)
        Me.btnNew.TabIndex = 3
        Me.btnNew.Text = "New User"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Enabled = False
        Me.btnDelete.Location = New System.Drawing.Point(117, 292)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(99, 23)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Delete User"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'UserManager
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1167, 321)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.UsersGridPanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 300)
        Me.Name = "UserManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Manager"
        Me.UsersGridPanel.ResumeLayout(False)
        CType(Me.UsersDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UsersGridPanel As System.Windows.Forms.Panel
    Friend WithEvents UsersDataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents UserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FirstName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LastName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Affiliation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WorkPhone As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MobilePhone As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HomePhone As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Email As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents URL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WorkAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Comment As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChooseItemForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.DataGridViewItems = New System.Windows.Forms.DataGridView
        Me.ItemSelectedColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.ItemValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ItemNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.DataGridViewItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(564, 449)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(483, 449)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'DataGridViewItems
        '
        Me.DataGridViewItems.AllowUserToAddRows = False
        Me.DataGridViewItems.AllowUserToDeleteRows = False
        Me.DataGridViewItems.AllowUserToResizeColumns = False
        Me.DataGridViewItems.AllowUserToResizeRows = False
        Me.DataGridViewItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewItems.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewItems.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ItemSelectedColumn, Me.ItemValueColumn, Me.ItemNameColumn})
        Me.DataGridViewItems.Location = New System.Drawing.Point(13, 12)
        Me.DataGridViewItems.Name = "DataGridViewItems"
        Me.DataGridViewItems.RowHeadersVisible = False
        Me.DataGridViewItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewItems.Size = New System.Drawing.Size(626, 427)
        Me.DataGridViewItems.TabIndex = 4
        '
        'ItemSelectedColumn
        '
        Me.ItemSelectedColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ItemSelectedColumn.HeaderText = ""
        Me.ItemSelectedColumn.MinimumWidth = 60
        Me.ItemSelectedColumn.Name = "ItemSelectedColumn"
        Me.ItemSelectedColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemSelectedColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ItemSelectedColumn.Width = 60
        '
        'ItemValueColumn
        '
        Me.ItemValueColumn.HeaderText = "Item Value"
        Me.ItemValueColumn.Name = "ItemValueColumn"
        Me.ItemValueColumn.ReadOnly = True
        Me.ItemValueColumn.Visible = False
        '
        'ItemNameColumn
        '
        Me.ItemNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightGray
        Me.ItemNameColumn.DefaultCellStyle = DataGridViewCellStyle2
        Me.ItemNameColumn.HeaderText = "ItemName"
        Me.ItemNameColumn.Name = "ItemNameColumn"
        Me.ItemNameColumn.ReadOnly = True
        '
        'ChooseItemForm
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(651, 480)
        Me.Controls.Add(Me.DataGridViewItems)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChooseItemForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Associate"
        CType(Me.DataGridViewItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents DataGridViewItems As System.Windows.Forms.DataGridView
    Friend WithEvents ItemSelectedColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ItemValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ItemNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

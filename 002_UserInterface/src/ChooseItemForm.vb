' Shows a dialog grid of named integer items, each with a selected flag. Callers set the title and
' name header, fill rows with AddListItem, show the form, and on an OK result read the values of
' ticked rows with GetCheckedItems. Cells are reached by the column names ItemSelectedColumn,
' ItemValueColumn and ItemNameColumn.
Imports System.Windows.Forms

Public Class ChooseItemForm

    Public Sub SetTitle(ByVal title As String)
        Me.Text = title
    End Sub

    Public Sub SetItemHeaderText(ByVal headerText As String)
        Me.DataGridViewItems.Columns("ItemNameColumn").HeaderText = headerText
    End Sub

    Public Sub AddListItem(ByVal itemValue As Integer, ByVal itemName As String, ByVal isSelected As Boolean)
        ' Values must follow the grid's column order: selected flag, then value, then name.
        Me.DataGridViewItems.Rows.Add(New Object() {isSelected, itemValue, itemName})
    End Sub

    Public Function ListItemCount() As Integer
        Return Me.DataGridViewItems.Rows.Count
    End Function

    Public Function GetCheckedItems() As List(Of Integer)

        Dim checkedItems As List(Of Integer) = New List(Of Integer)
        Dim row As DataGridViewRow
        For Each row In Me.DataGridViewItems.Rows
            ' CBool turns a cell holding Nothing into False, so such a row is left out.
            If (CBool(row.Cells("ItemSelectedColumn").Value) = True) Then
                Dim itemValue As Integer = CInt(row.Cells("ItemValueColumn").Value)
                checkedItems.Add(itemValue)
            End If
        Next
        Return checkedItems
    End Function

    Private Sub OnOKButtonClicked()
        ' Setting DialogResult before Close lets a ShowDialog caller tell OK from Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnCancelButtonClicked()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        OnCancelButtonClicked()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        OnOKButtonClicked()
    End Sub
End Class

Public Class RowSelectDataGrid
    Inherits DoubleBufferedDataGrid

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

#End Region 'Constructor

#Region " Public Methods "
    ''' <summary>
    ''' Header clicks go to the base unchanged. A right-click moves the current cell only when
    ''' exactly one row is selected, so multi-row selections are kept.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim HTI As DataGridView.HitTestInfo = Me.HitTest(e.X, e.Y)
        ' Hand this off to the base, it knows what it's doing when it comes to header interaction with the mouse
        If HTI.Type = DataGridViewHitTestType.ColumnHeader Then
            MyBase.OnMouseDown(e)
            Exit Sub
        End If

        If e.Button = MouseButtons.Right Then
            ' For group selections, don't change the focus to what they clicked
            If (Me.SelectedRows.Count = 1) AndAlso (HTI.RowIndex >= 0 And HTI.RowIndex < Me.Rows.Count) AndAlso HTI.ColumnIndex >= 0 Then
                Me.CurrentCell = Me(HTI.ColumnIndex, HTI.RowIndex)
            End If
        End If        ' For single selections, set it as the focus before sending the mouse straight to the base
        MyBase.OnMouseDown(e)
    End Sub

    ' Mono commits a check box click only when the current cell moves: commit it at once, as the tick shows.
    Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellContentClick(e)
        If TypeOf Me.CurrentCell Is DataGridViewCheckBoxCell Then Me.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

#End Region 'Public Methods
End Class

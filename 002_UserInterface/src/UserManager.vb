Public Class UserManager

    '// Member variables
    '===================
    Private m_dtUsers As New DataTable                            '// User data
    Private m_daUsers As New SqlClient.SqlDataAdapter            '// Used for DB access
    ''' <summary>
    ''' Stored procedure whose result set defines the grid's extra columns and the generated save
    ''' commands.
    ''' </summary>
    Private mk_sQuery As String = "spUIGetUsers"                '// SQL stored procedure name
    Private m_sTableName As String = "User_Users"                '// Name of table being modified
    Private m_bModified As Boolean = False                      '// Specifies that changes have been made to DG
    Private m_bSaving As Boolean = False                        '// Indicates form is currently saving data to db
    Private m_bLoaded As Boolean = False                        '// Indicates that form has been loaded


    '// Functionality supporting form configuration and setup
    '========================================================
    Public Function Initialize() As Boolean

        Dim dbConnection As SqlClient.SqlConnection = g_AppState.DataMaster.oSQL.DBServer
        Dim bConnectionOpen As Boolean = False
        Initialize = True

        Try
            g_AppState.SetWaitState(True)

            '// Establish a connection to the db
            If dbConnection.State <> ConnectionState.Open Then
                dbConnection.Open()
                bConnectionOpen = True
            End If

            '// Configure data access objects
            m_daUsers.SelectCommand = New SqlClient.SqlCommand(mk_sQuery, dbConnection)
            m_daUsers.SelectCommand.CommandType = CommandType.StoredProcedure

            '// Load the data grid
            m_daUsers.Fill(m_dtUsers)

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
            Initialize = False
        Finally
            If bConnectionOpen Then
                dbConnection.Close()
            End If
            g_AppState.SetWaitState(False)
        End Try

    End Function

    Private Sub EnableControls()

        '// Disable editing capabilities if currently in read only mode
        '==========================================================
        If g_AppState.ReadOnlyMode Then
            Me.UsersDataGrid.ReadOnly = True
            Me.UsersDataGrid.AllowUserToDeleteRows = False
            Me.btnDelete.Enabled = False
            Me.btnNew.Enabled = False
            Me.btnOK.Enabled = False
        End If

    End Sub

    Private Sub OnUserManagerClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        '/ Handle control processing when the form is being closed by user
        '========================================================
        If m_bSaving Then Exit Sub

        If m_bModified Then
            If (UIUtils.ShowMessageBox(My.Resources.S_USERMGR_VERIFY_CANCEL, MsgBoxStyle.YesNo) = MsgBoxResult.No) Then
                e.Cancel = True
            Else
                ' Discards only the pending cell edit. The form is closing, so uncommitted table
                ' changes are not saved.
                Me.UsersDataGrid.CancelEdit()
            End If
        End If

    End Sub

    Private Sub OnUserManagerLoading()
        '/ Handle control processing when the form is loading
        '========================================================

        '// Configure the column / row status indicators
        UsersDataGrid.DataSource = m_dtUsers.DefaultView
        ' These columns are generated automatically from the result set, not by the designer. The
        ' stored procedure must return both.
        UsersDataGrid.Columns("ID").Visible = False
        UsersDataGrid.Columns("IdentityValue").Visible = False
        ' Starts with Save disabled until a real edit happens.
        Me.SetModified(False)

        '// Disable controls that should not be accessible while in read only mode
        Me.EnableControls()

    End Sub

    Private Sub OnCancelButtonClicked()
        '/ Handle control processing when the cancel button is clicked
        '========================================================
        Me.Close()
    End Sub

    Private Sub OnOKButtonClicked()
        '/ Handle control processing when the OK button is clicked
        '============================================================

        '// Move to next control in order to force updates of the last edit control
        Me.Validate()

        '// Set a flag variable to indicate save in progress
        m_bSaving = True

        '// Trim all leading/trailing spaces from string type values in the table
        For Each dr As DataGridViewRow In UsersDataGrid.Rows
            For Each dc As DataGridViewColumn In UsersDataGrid.Columns
                ' The last grid row is the placeholder for a new record and holds no data.
                If dr.Index <> UsersDataGrid.Rows.Count - 1 Then
                    ' DBNull cells are skipped so that nulls are not rewritten as empty strings,
                    ' which would also mark unchanged rows as modified.
                    If UsersDataGrid.Rows(dr.Index).Cells(dc.Index).Value IsNot System.DBNull.Value Then
                        Dim s As String = Trim(UsersDataGrid.Rows(dr.Index).Cells(dc.Index).Value.ToString)
                        UsersDataGrid.Rows(dr.Index).Cells(dc.Index).Value = s
                    End If
                End If
            Next
        Next

        '// Verify user input is valid before attempting to commit changes to db
        If Not InputIsValid() Then
            ' Clears the flag so that closing after a failed validation prompts again.
            m_bSaving = False
            Exit Sub
        End If

        '// Verify that we have a non-null db connection
        '==============================================
        Dim bException As Boolean = False
        Dim bConnectionOpen As Boolean = False
        Dim dbConnection As SqlClient.SqlConnection = g_AppState.DataMaster.oSQL.DBServer
        ' The builder generates the INSERT, UPDATE and DELETE commands from the select command's
        ' result schema. That result must include a key column, or updates and deletes cannot be
        ' generated.
        Dim bcb As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(m_daUsers)

        ' The connection is shared application-wide. It is opened only if closed and closed only
        ' if opened here, so it is left as it was found.
        Try
            If dbConnection.State <> ConnectionState.Open Then
                dbConnection.Open()
                bConnectionOpen = True
            End If

            ' Update stops at the first failing row. Rows sent before it stay saved, so a failed
            ' save can leave the database partly updated.
            m_daUsers.Update(m_dtUsers)
        Catch ex As SqlClient.SqlException
            bException = True
            ' SQL Server error 547 is a constraint conflict. Here it usually means a deleted
            ' user's ID is still referenced elsewhere, so the message explains that case instead
            ' of using the generic handler.
            If (ex.Number = 547) Then           '/ foreign key violation error ... 
                Dim sMsg As String = "The following error occurred while updating the users:" & ControlChars.CrLf & ControlChars.CrLf _
                                     & ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
                                     "Note that you cannot delete a user if the user's ID is in use elsewhere in the application - " & _
                                     "for example, if the user is the author of a data review."
                MsgBox(sMsg)
            Else
                ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
            End If
        Catch ex As Exception
            bException = True
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try

        If bConnectionOpen Then
            dbConnection.Close()
        End If

        ' The form stays open on failure so the user can correct the data. m_bSaving is still True
        ' during Close, so the closing handler skips the unsaved-changes prompt.
        If Not bException Then
            Me.Close()
        End If

        m_bSaving = False

    End Sub

    Private Sub OnCurrentCellDSChanged()
        '/ Handle control processing when the current grid cell data state changes
        '========================================================
        If m_bLoaded Then
            ClearNonUniqueColors()
            SetModified(True)
        End If
    End Sub

    Private Sub OnGridRowStateChanged(ByVal e As DataGridViewRowStateChangedEventArgs)
        '/ Handle enabling / disabling of controls upon selection changes
        '========================================================

        '/ First return if form is loading, or if control is to be read only
        If Not m_bLoaded Then : Exit Sub : End If
        If g_AppState.ReadOnlyMode Then : Exit Sub : End If
        ' A single row is only the new-record placeholder, so there is nothing to delete.
        If Me.UsersDataGrid.Rows.Count = 1 Then : Exit Sub : End If

        '// Determine if the current row has been selected by user
        If (e.StateChanged And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
            If e.Row.Selected Then

                '// Only enable the delete button if the row is not the "new user" row
                If e.Row.Index < UsersDataGrid.Rows.Count - 1 Then
                    Me.btnDelete.Enabled = True
                Else
                    Me.btnDelete.Enabled = False
                End If

            End If
        End If

    End Sub

    Private Sub OnUserManagerShown()
        '/ Handle control processing when form is shown
        '========================================================

        Me.m_bLoaded = True

    End Sub

    Private Sub SetModified(ByVal bModified As Boolean)
        '/ Handle all control processing related to determination of 
        '/ whether or not a change has been made requiring save to DB
        '========================================================

        If Not g_AppState.ReadOnlyMode Then
            '// If bModified is false, disable the OK button
            '// If bModified is true, and ReadOnly is false, enable the OK button
            Me.btnOK.Enabled = bModified
            m_bModified = bModified
        End If


    End Sub

    Private Sub OnUserDeletedRow()
        '/ Handle control processing when a row is deleted by the user
        '========================================================

        '// If user deletes his current entry, we still want to set modified to true
        '// otherwise the OK button never gets enabled
        SetModified(True)

        '// Clear any color indicators on the text boxes
        ClearNonUniqueColors()

        '// Disable the delete button
        Me.btnDelete.Enabled = False

    End Sub

    Private Sub OnNewButtonClicked()
        '/ Handle control processing when the user clicks the 
        '/ add new user button
        '========================================================

        '// Add the user's row to the table, then set the current cell to its user name (the row
        '// before the new-row placeholder) - this will have the effect of starting edit
        m_dtUsers.Rows.Add(m_dtUsers.NewRow())
        Me.UsersDataGrid.CurrentCell = UsersDataGrid.Rows(Me.UsersDataGrid.Rows.Count - 2).Cells("UserName")
        Me.UsersDataGrid.BeginEdit(False)

    End Sub

    Private Sub OnDeleteButtonClicked()
        '/ Handle control processing when the user clicks the 
        '/ delete user button
        '======================================================

        '// Delete the selected row's user from the table; the grid drops the row
        CType(Me.UsersDataGrid.SelectedRows(0).DataBoundItem, DataRowView).Delete()

        '// Clear any "not-unique" indicators
        Me.ClearNonUniqueColors()

        '// Now disable the delete button
        Me.btnDelete.Enabled = False

        '// Set modified property to true so that save button gets enabled.
        SetModified(True)

    End Sub

    Private Function InputIsValid() As Boolean
        '/ Verify that all user input is valid
        '========================================================

        '// Validate current row, then ensure all required columns have been filled out
        '// Also verify that user name value is unique
        For Each dr As DataGridViewRow In Me.UsersDataGrid.Rows
            If dr.Index <> UsersDataGrid.Rows.Count - 1 Then

                If ValueIsNullOrEmpty(dr.Index, "UserName") Then
                    UIUtils.ShowMessageBox(My.Resources.S_MUST_ENTER_USERNAME, MsgBoxStyle.OkOnly)
                    UsersDataGrid.CurrentCell = UsersDataGrid.Rows(dr.Index).Cells("UserName")
                    Return False
                End If

                If Not UserNameUnique(dr.Index) Then
                    UIUtils.ShowMessageBox(My.Resources.S_USERNAME_NOT_UNIQUE, MsgBoxStyle.OkOnly)
                    Return False
                End If

            End If
        Next

        '// If we made it this far, it's valid - return true
        Return True

    End Function

#Region "Utility Functions - Validation"

    Private Function ValueIsNullOrEmpty(ByVal nRowIndex As Integer, ByVal sColName As String) As Boolean
        '/ Verify that the input specified is not null or empty
        '========================================================
        If UsersDataGrid.Rows(nRowIndex).Cells(sColName).Value Is Nothing _
           OrElse Trim(UsersDataGrid.Rows(nRowIndex).Cells(sColName).Value.ToString) = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function UserNameUnique(ByVal nRowIndex As Integer) As Boolean
        '/ Verify that user name is unique among the rows of the grid
        '========================================================

        '// Get the current value
        Dim sValue As String = UsersDataGrid.Rows(nRowIndex).Cells("UserName").Value.ToString

        '// Now verify that none of the other rows have this name
        For Each row As DataGridViewRow In UsersDataGrid.Rows
            ' The comparison trims both names and ignores case, so " Admin" and "admin" clash.
            ' Both cells are marked red, and InputIsValid stops at the first duplicate pair.
            If row.Index <> nRowIndex Then
                If Not ValueIsNullOrEmpty(row.Index, "UserName") Then
                    Dim s1 As String = Trim(sValue)
                    Dim s2 As String = Trim(row.Cells("UserName").Value.ToString)
                    If String.Equals(s1, s2, StringComparison.InvariantCultureIgnoreCase) Then
                        UsersDataGrid.Rows(nRowIndex).Cells("UserName").Style.BackColor = Color.Red
                        UsersDataGrid.Rows(row.Index).Cells("UserName").Style.BackColor = Color.Red
                        UsersDataGrid.CurrentCell = Nothing
                        Return False
                    End If
                End If
            End If
        Next

        Return True

    End Function

    Private Sub ClearNonUniqueColors()

        '// Set all username text to same background color as all other columns
        For Each dr As DataGridViewRow In Me.UsersDataGrid.Rows
            ' Copies the FirstName cell's own style colour. While that colour is unset, the
            ' UserName cell falls back to the grid default.
            dr.Cells("UserName").Style.BackColor = dr.Cells("FirstName").Style.BackColor
        Next

    End Sub

#End Region

#Region "Control Initialization and Event Handlers"

    Private Sub UserManager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OnUserManagerClosing(e)
    End Sub

    Private Sub UserManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OnUserManagerLoading()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelButtonClicked()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOKButtonClicked()
    End Sub

    ' A committed cell value counts too: Mono's grid raises no dirty-state change for typed text.
    Private Sub UsersDataGrid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsersDataGrid.CurrentCellDirtyStateChanged, UsersDataGrid.CellValueChanged
        OnCurrentCellDSChanged()
    End Sub

    Private Sub UsersDataGrid_RowStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowStateChangedEventArgs) Handles UsersDataGrid.RowStateChanged
        OnGridRowStateChanged(e)
    End Sub

    Private Sub UsersDataGrid_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles UsersDataGrid.UserDeletedRow
        OnUserDeletedRow()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        OnDeleteButtonClicked()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        OnNewButtonClicked()
    End Sub

    Private Sub UserManager_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        OnUserManagerShown()
    End Sub

#End Region

End Class

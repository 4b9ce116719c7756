' A Windows Forms control that shows one hazard thresholds record, lets the user edit it, and
' writes it back through stored procedures. LoadData stores the record ID and calls RefreshData,
' which reads one row and lays its fields out as name/label/value rows in two grids plus four text
' boxes. SaveData finds each grid value again by its database column name and sends all fields to
' the update procedure. While the controls are being filled, m_IsLoading stops validation and
' change tracking. m_HasChanges is raised by user edits and cleared only by a completed save.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization

Public Class HazardThresholdControl
    ''' <summary>
    ''' True only while Initialize or RefreshData are filling the controls. The validation,
    ''' CellValidated and TextChanged handlers all check it, so filling the controls from code
    ''' neither prompts the user nor counts as an edit.
    ''' </summary>
    Private m_IsLoading As Boolean = False
    ''' <summary>
    ''' Set by any user text change or accepted grid edit. Only SaveData clears it, after the update
    ''' has run; Initialize and RefreshData leave it as it is.
    ''' </summary>
    Private m_HasChanges As Boolean = False
    ''' <summary>
    ''' Key of the record being shown. RefreshData passes it to the query, and SaveData uses it as
    ''' the update key and in the change announcement.
    ''' </summary>
    Private m_HazardThresholdsID As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return m_HasChanges
        End Get
    End Property

    Public ReadOnly Property HazardThresholdsID As Integer
        Get
            Return m_HazardThresholdsID
        End Get
    End Property

    ''' <summary>
    ''' Empties both grids and all four text boxes under the loading flag, so clearing fires no
    ''' change tracking; the stored ID and m_HasChanges are kept.
    ''' </summary>
    Public Sub Initialize()
        m_IsLoading = True

        Me.DataGridViewTransitionInfo.Rows.Clear()
        Me.DataGridViewRollupInfo.Rows.Clear()

        Me.TextBoxNote.Text = Nothing
        Me.TextBoxPrecedenceDescription.Text = Nothing
        Me.TextBoxGoodYears.Text = Nothing
        Me.TextBoxBadYears.Text = Nothing

        m_IsLoading = False
    End Sub

    ''' <summary>
    ''' Only the four text boxes and the two value columns are toggled; the name and label columns
    ''' are left as they are. The back colour gives editable cells white and locked cells light
    ''' gray.
    ''' </summary>
    Public Sub SetEditMode(ByVal editModeOn As Boolean)
        Me.TextBoxNote.ReadOnly = Not editModeOn
        Me.TextBoxPrecedenceDescription.ReadOnly = Not editModeOn
        Me.TextBoxGoodYears.ReadOnly = Not editModeOn
        Me.TextBoxBadYears.ReadOnly = Not editModeOn

        If editModeOn Then
            Me.AnnualRollupCountValueColumn.ReadOnly = False
            Me.AnnualRollupCountValueColumn.DefaultCellStyle.BackColor = Color.White
            Me.TransitionInformationUnitValueColumn.ReadOnly = False
            Me.TransitionInformationUnitValueColumn.DefaultCellStyle.BackColor = Color.White
        Else
            Me.AnnualRollupCountValueColumn.ReadOnly = True
            Me.AnnualRollupCountValueColumn.DefaultCellStyle.BackColor = Color.LightGray
            Me.TransitionInformationUnitValueColumn.ReadOnly = True
            Me.TransitionInformationUnitValueColumn.DefaultCellStyle.BackColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Must run before SaveData so that m_HazardThresholdsID names a real record.
    ''' </summary>
    Public Sub LoadData(ByVal hazardThresholdsID As Integer)
        Me.m_HazardThresholdsID = hazardThresholdsID
        RefreshData()
    End Sub

    ''' <summary>
    ''' Rows are cleared first so that repeated refreshes do not stack duplicate rows. The Finally
    ''' resets the loading flag even if the query or a missing column throws.
    ''' </summary>
    Public Sub RefreshData()
        m_IsLoading = True
        Try
            Me.DataGridViewTransitionInfo.Rows.Clear()
            Me.DataGridViewRollupInfo.Rows.Clear()

            Dim tbl As DataTable = Nothing
            Dim dr As DataRow

            ' The parameter is passed as one string joining name and value with a caret, e.g.
            ' "@InHazardThresholdsID^42" for ID 42.
            tbl = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, _
                                             "spUIGetHazardThresholdsData", "HazardThresholds", _
                                             "@InHazardThresholdsID^" + Me.m_HazardThresholdsID.ToString)

            ' Only the first row is used; an empty result makes Rows(0) throw, leaving the already
            ' cleared grids empty.
            dr = tbl.Rows(0)

            ' The first cell of each row keeps the database column name. Validation and
            ' GetTransitionInfoGridRowValue match rows by that name, not by position, so these
            ' strings must stay identical to the ones used in OnTransitionInfoCellValidating and
            ' SaveData.
            AddGridRow(Me.DataGridViewTransitionInfo, dr, "DayGoodOk", "Daily good to OK transition value")
            AddGridRow(Me.DataGridViewTransitionInfo, dr, "DayOkBad", "Daily OK to bad transition value")
            AddGridRow(Me.DataGridViewTransitionInfo, dr, "GoodOkTransValue", "Good to OK transition value")
            AddGridRow(Me.DataGridViewTransitionInfo, dr, "OkBadTransValue", "OK to bad transition value")
            AddGridRow(Me.DataGridViewTransitionInfo, dr, "TransNumStDev", "Standard deviation")

            ' Nine integer count rows, one for each pair of source and assigned state, followed by
            ' three real-valued rows starting below.
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollGoodCountAssignGood", "Number of good counts to assign good")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollGoodCountAssignOK", "Number of good counts to assign OK")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollGoodCountAssignBad", "Number of good counts to assign bad")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollOKCountAssignGood", "Number of OK counts to assign good")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollOKCountAssignOK", "Number of OK counts to assign OK")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollOKCountAssignBad", "Number of OK counts to assign bad")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollBadCountAssignGood", "Number of bad counts to assign good")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollBadCountAssignOK", "Number of bad counts to assign OK")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollBadCountAssignBad", "Number of bad counts to assign bad")

            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollGoodOkTransValue", "Good to OK transition value")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollOkBadTransValue", "OK to bad transition value")
            AddGridRow(Me.DataGridViewRollupInfo, dr, "ARollNumStDev", "Standard deviation")

            ' Still inside the loading window, so the TextChanged handlers these assignments fire
            ' do not set m_HasChanges.
            UIUtils.SetTextboxText(Me.TextBoxNote, dr, "Note")
            UIUtils.SetTextboxText(Me.TextBoxPrecedenceDescription, dr, "PrecedenceDescr")
            UIUtils.SetTextboxText(Me.TextBoxGoodYears, dr, "GoodYearsWere")
            UIUtils.SetTextboxText(Me.TextBoxBadYears, dr, "BadYearsWere")

        Finally
            m_IsLoading = False
        End Try
    End Sub


    ''' <summary>
    ''' Uses the shared connection, opening it if needed, and always closes it in Finally, even if
    ''' it was already open on entry. If the update throws, the exception propagates, nothing is
    ''' announced and m_HasChanges stays True.
    ''' </summary>
    Public Sub SaveData()
        Dim myConn As SqlConnection = g_AppState.DataMaster.oSQL.DBServer

        ' Open sits outside the Try, so a failed Open skips the Finally close.
        If (myConn.State <> ConnectionState.Open) Then
            myConn.Open()
        End If

        Try
            Dim cmdUpdate As New SqlCommand("spUIUpdateHazardThresholds", myConn)
            cmdUpdate.CommandType = CommandType.StoredProcedure

            ' Grid getters return DBNull for blank cells, so an emptied grid value is sent as SQL
            ' NULL and any other value as its trimmed text.
            cmdUpdate.Parameters.Add(New SqlParameter("@InHazardThresholdsID", m_HazardThresholdsID))

            cmdUpdate.Parameters.Add(New SqlParameter("@InDayGoodOk", GetTransitionInfoGridRowValue("DayGoodOk")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InDayOkBad", GetTransitionInfoGridRowValue("DayOkBad")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InGoodOkTransValue", GetTransitionInfoGridRowValue("GoodOkTransValue")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InOkBadTransValue", GetTransitionInfoGridRowValue("OkBadTransValue")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InTransNumStDev", GetTransitionInfoGridRowValue("TransNumStDev")))

            cmdUpdate.Parameters.Add(New SqlParameter("@InARollGoodCountAssignGood", GetAnnualRollupGridRowValue("ARollGoodCountAssignGood")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollGoodCountAssignOK", GetAnnualRollupGridRowValue("ARollGoodCountAssignOK")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollGoodCountAssignBad", GetAnnualRollupGridRowValue("ARollGoodCountAssignBad")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollOKCountAssignGood", GetAnnualRollupGridRowValue("ARollOKCountAssignGood")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollOKCountAssignOK", GetAnnualRollupGridRowValue("ARollOKCountAssignOK")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollOKCountAssignBad", GetAnnualRollupGridRowValue("ARollOKCountAssignBad")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollBadCountAssignGood", GetAnnualRollupGridRowValue("ARollBadCountAssignGood")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollBadCountAssignOK", GetAnnualRollupGridRowValue("ARollBadCountAssignOK")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollBadCountAssignBad", GetAnnualRollupGridRowValue("ARollBadCountAssignBad")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollGoodOkTransValue", GetAnnualRollupGridRowValue("ARollGoodOkTransValue")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollOkBadTransValue", GetAnnualRollupGridRowValue("ARollOkBadTransValue")))
            cmdUpdate.Parameters.Add(New SqlParameter("@InARollNumStDev", GetAnnualRollupGridRowValue("ARollNumStDev")))

            ' Text boxes are sent as raw text, so an empty box is sent as an empty string rather
            ' than NULL, unlike grid cells.
            cmdUpdate.Parameters.Add(New SqlParameter("@InPrecedenceDescr", TextBoxPrecedenceDescription.Text))
            cmdUpdate.Parameters.Add(New SqlParameter("@InGoodYearsWere", TextBoxGoodYears.Text))
            cmdUpdate.Parameters.Add(New SqlParameter("@InBadYearsWere", TextBoxBadYears.Text))
            cmdUpdate.Parameters.Add(New SqlParameter("@InNote", TextBoxNote.Text))
            cmdUpdate.ExecuteNonQuery()

            ' Announced only after ExecuteNonQuery returns, so listeners that reload see the saved
            ' values.
            g_AppState.AnnounceHazardThresholdsChanged(m_HazardThresholdsID)
            m_HasChanges = False
        Finally
            If (myConn IsNot Nothing) Then
                myConn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Skips checks during loading. It also skips them when the proposed text is the cell's value
    ''' (no edit), so tabbing through an unedited cell never shows a message. (Mono's grid reports
    ''' the row as clean by the time it validates, so the edit is told from the value.)
    ''' </summary>
    Private Function ShouldAttemptValidation(ByVal grid As DataGridView, _
                                             ByVal e As DataGridViewCellValidatingEventArgs) As Boolean
        If (m_IsLoading) Then
            Return False
        End If

        If (e.FormattedValue Is Nothing) Then
            Return False
        End If

        ' Compares the proposed text with the stored value. With stored "0.5" and proposed "0.5",
        ' no check runs. CStr(Nothing) is "", so leaving an empty cell empty is also skipped.
        If (CStr(e.FormattedValue) = CStr(grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' NumberStyles.Any with the invariant culture takes "." as the decimal point whatever the
    ''' user's locale, and also accepts signs, exponents, currency symbols and group separators,
    ''' e.g. "1,5" parses as 15. The parsed value is discarded: only pass or fail matters, and the
    ''' trimmed text is what gets saved.
    ''' </summary>
    Private Function ValidateSingle(ByVal proposedValue As String) As Boolean
        Dim value As Single = 0.0

        If (Single.TryParse(proposedValue, NumberStyles.Any, CultureInfo.InvariantCulture, value) = False) Then
            UIUtils.ShowMessageBox("This value must be a number.", MsgBoxStyle.OkOnly)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same checks as ValidateSingle, but parsed into the Double range; used for the two non-rollup
    ''' transition values.
    ''' </summary>
    Private Function ValidateFloat(ByVal proposedValue As String) As Boolean
        Dim value As Double = 0.0

        If (Double.TryParse(proposedValue, NumberStyles.Any, CultureInfo.InvariantCulture, value) = False) Then
            UIUtils.ShowMessageBox("This value must be a number.", MsgBoxStyle.OkOnly)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' NumberStyles.Any includes AllowDecimalPoint, so "3.0" passes as 3 while "3.5" fails, because
    ''' the fraction is not zero. The text "3.0" is then what SaveData sends.
    ''' </summary>
    Private Function ValidateInteger(ByVal proposedValue As String) As Boolean
        Dim value As Integer = 0
        If (Integer.TryParse(proposedValue, NumberStyles.Any, CultureInfo.InvariantCulture, value) = False) Then
            UIUtils.ShowMessageBox("This value must be an integer.", MsgBoxStyle.OkOnly)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Chooses a parser from the row's database column name. Setting e.Cancel keeps focus in the
    ''' cell until the text parses. A row whose name matches no branch leaves Cancel False and is
    ''' accepted as a change.
    ''' </summary>
    Private Sub OnTransitionInfoCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        If ShouldAttemptValidation(Me.DataGridViewTransitionInfo, e) = False Then
            Return
        End If

        Dim dbColumnName As String = CStr(Me.DataGridViewTransitionInfo.Rows(e.RowIndex).Cells("TransitionInfoDBColumnName").Value)
        ' Trimmed before parsing, so " 2.5 " passes; the save getters trim the same way.
        Dim value As String = CStr(e.FormattedValue).Trim()

        If (dbColumnName = "DayGoodOk") Then
            e.Cancel = Not ValidateSingle(value)
        ElseIf (dbColumnName = "DayOkBad") Then
            e.Cancel = Not ValidateSingle(value)
        ElseIf (dbColumnName = "GoodOkTransValue") Then
            e.Cancel = Not ValidateFloat(value)
        ElseIf (dbColumnName = "OkBadTransValue") Then
            e.Cancel = Not ValidateFloat(value)
        ElseIf (dbColumnName = "TransNumStDev") Then
            e.Cancel = Not ValidateSingle(value)
        End If
        ' An accepted edit is a change here: under Mono the row no longer reads dirty in CellValidated.
        If Not e.Cancel Then m_HasChanges = True
    End Sub

    ''' <summary>
    ''' A second route to marking changes, for platforms where the grid still reports the current
    ''' row as dirty after validation.
    ''' </summary>
    Private Sub OnTransitionInfoCellValidated()
        If (m_IsLoading) Then
            Return
        End If

        If (Me.DataGridViewTransitionInfo.IsCurrentRowDirty) Then
            m_HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' The nine count rows must be integers, and the last three rows must be Single-range numbers;
    ''' any other name is accepted unchecked.
    ''' </summary>
    Private Sub OnAnnualRollupCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        If ShouldAttemptValidation(Me.DataGridViewRollupInfo, e) = False Then
            Return
        End If

        Dim dbColumnName As String = CStr(Me.DataGridViewRollupInfo.Rows(e.RowIndex).Cells("AnnualRollupDBColumnName").Value)
        Dim value As String = CStr(e.FormattedValue).Trim()

        If (dbColumnName = "ARollGoodCountAssignGood") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollGoodCountAssignOK") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollGoodCountAssignBad") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollOKCountAssignGood") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollOKCountAssignOK") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollOKCountAssignBad") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollBadCountAssignGood") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollBadCountAssignOK") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollBadCountAssignBad") Then
            e.Cancel = Not ValidateInteger(value)
        ElseIf (dbColumnName = "ARollGoodOkTransValue") Then
            e.Cancel = Not ValidateSingle(value)
        ElseIf (dbColumnName = "ARollOkBadTransValue") Then
            e.Cancel = Not ValidateSingle(value)
        ElseIf (dbColumnName = "ARollNumStDev") Then
            e.Cancel = Not ValidateSingle(value)
        End If
        ' An accepted edit is a change here: under Mono the row no longer reads dirty in CellValidated.
        If Not e.Cancel Then m_HasChanges = True
    End Sub

    ''' <summary>
    ''' Mirrors OnTransitionInfoCellValidated for the rollup grid.
    ''' </summary>
    Private Sub OnAnnualRollupCellValidated()
        If (m_IsLoading) Then
            Return
        End If

        If (Me.DataGridViewRollupInfo.IsCurrentRowDirty) Then
            m_HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' The argument order in Rows.Add matches the grid's column order: database name, display
    ''' label, value. A DBNull field becomes Nothing, so the cell shows empty, and anything else is
    ''' shown as its CStr text.
    ''' </summary>
    Private Sub AddGridRow(ByVal grid As DataGridView, _
                           ByVal dr As DataRow, _
                           ByVal columnName As String, _
                           ByVal columnDisplayName As String)
        Dim data As String = Nothing

        If (dr.Item(columnName) IsNot DBNull.Value) Then
            data = CStr(dr.Item(columnName))
        End If

        grid.Rows.Add(columnName, columnDisplayName, data)
    End Sub

    ''' <summary>
    ''' Linear search by the hidden database name. A cell that is Nothing or only whitespace gives
    ''' DBNull, any other cell gives its trimmed text, and an unknown name gives Nothing.
    ''' </summary>
    Private Function GetTransitionInfoGridRowValue(ByVal dbColumnName As String) As Object
        For Each row As DataGridViewRow In Me.DataGridViewTransitionInfo.Rows
            If (CStr(row.Cells("TransitionInfoDBColumnName").Value) = dbColumnName) Then
                Dim cell As DataGridViewTextBoxCell = DirectCast(row.Cells("TransitionInformationUnitValueColumn"), DataGridViewTextBoxCell)

                If (cell.Value Is Nothing OrElse String.IsNullOrEmpty(CStr(cell.Value).Trim())) Then
                    Return DBNull.Value
                Else
                    Return CStr(row.Cells("TransitionInformationUnitValueColumn").Value).Trim()
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup as GetTransitionInfoGridRowValue, run against the rollup grid's name and value
    ''' columns.
    ''' </summary>
    Private Function GetAnnualRollupGridRowValue(ByVal dbColumnName As String) As Object
        For Each row As DataGridViewRow In Me.DataGridViewRollupInfo.Rows
            If (CStr(row.Cells("AnnualRollupDBColumnName").Value) = dbColumnName) Then
                Dim cell As DataGridViewTextBoxCell = DirectCast(row.Cells("AnnualRollupCountValueColumn"), DataGridViewTextBoxCell)

                If (cell.Value Is Nothing OrElse String.IsNullOrEmpty(CStr(cell.Value).Trim())) Then
                    Return DBNull.Value
                Else
                    Return CStr(row.Cells("AnnualRollupCountValueColumn").Value).Trim()
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Shared by the four TextChanged handlers below. Any text change outside loading marks the
    ''' control as changed, even if the text is later typed back to its original value.
    ''' </summary>
    Private Sub OnTextboxTextChanged()
        If (m_IsLoading) Then
            Return
        End If

        m_HasChanges = True
    End Sub

    ''' <summary>
    ''' The event handlers from here on only forward to the shared methods above, so the logic for
    ''' each grid sits in one place.
    ''' </summary>
    Private Sub DataGridViewTransitionInfo_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles DataGridViewTransitionInfo.CellValidating
        OnTransitionInfoCellValidating(e)
    End Sub

    Private Sub DataGridViewRollupInfo_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles DataGridViewRollupInfo.CellValidating
        OnAnnualRollupCellValidating(e)
    End Sub

    Private Sub DataGridViewTransitionInfo_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewTransitionInfo.CellValidated
        OnTransitionInfoCellValidated()
    End Sub

    Private Sub DataGridViewRollupInfo_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewRollupInfo.CellValidated
        OnAnnualRollupCellValidated()
    End Sub

    Private Sub TextBoxNote_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxNote.TextChanged
        OnTextboxTextChanged()
    End Sub

    Private Sub TextBoxPrecedenceDescription_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxPrecedenceDescription.TextChanged
        OnTextboxTextChanged()
    End Sub

    Private Sub TextBoxGoodYears_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxGoodYears.TextChanged
        OnTextboxTextChanged()
    End Sub

    Private Sub TextBoxBadYears_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxBadYears.TextChanged
        OnTextboxTextChanged()
    End Sub
End Class

''' <summary>
''' Shows one scenario's name and description for editing, with labels for the author and dates.
''' LoadData records the run and scenario IDs and fills the controls from the application's scenario
''' row. After that, user edits to either text box mark the control as changed. SaveData writes both
''' texts through a stored procedure, announces the change across the application and clears that
''' mark. The name box will not give up focus while it is blank.
''' </summary>
Public Class ScenarioSummaryControl
    Private m_RunID As Integer
    Private m_ScenarioID As Integer
    ''' <summary>
    ''' Set while the control fills its own text boxes, so the TextChanged events this causes are
    ''' not counted as user edits.
    ''' </summary>
    Private m_IsLoading As Boolean = False
    Private m_HasChanges As Boolean = False

    Public ReadOnly Property ScenarioID() As Integer
        Get
            Return m_ScenarioID
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean
        Get
            Return m_HasChanges
        End Get
    End Property

    Public Sub Initialize()
        m_IsLoading = True

        Me.TextBoxScenarioName.MaxLength = 255
        Me.TextBoxScenarioDescription.MaxLength = 8000

        Me.TextBoxScenarioName.Text = Nothing
        Me.TextBoxScenarioDescription.Text = Nothing

        Me.LabelAuthor.Text = Nothing
        Me.LabelRunDate.Text = Nothing
        Me.LabelCreatedDate.Text = Nothing
        Me.LabelSimStartDate.Text = Nothing
        Me.LabelSimEndDate.Text = Nothing
        Me.LabelRunDateCompleted.Text = Nothing

        m_IsLoading = False
    End Sub

    ''' <summary>
    ''' Only switches the text boxes between editable and read-only and greys out or enables the
    ''' information labels. It leaves m_HasChanges untouched.
    ''' </summary>
    Public Sub SetEditMode(ByVal editModeOn As Boolean)
        Me.TextBoxScenarioName.ReadOnly = Not editModeOn
        Me.TextBoxScenarioDescription.ReadOnly = Not editModeOn

        Me.LabelAuthor.Enabled = editModeOn
        Me.LabelRunDate.Enabled = editModeOn
        Me.LabelCreatedDate.Enabled = editModeOn
        Me.LabelSimStartDate.Enabled = editModeOn
        Me.LabelSimEndDate.Enabled = editModeOn
        Me.LabelRunDateCompleted.Enabled = editModeOn
    End Sub

    Public Sub LoadData(ByVal runID As Integer, ByVal scenarioID As Integer)
        m_RunID = runID
        m_ScenarioID = scenarioID

        Me.RefreshData()
    End Sub

    Public Sub SaveData()
        ' All parameters travel as one string of name^value pairs separated by the | character.
        InternalGlobals.g_AppState.DataMaster.oSQL.DoGeneralCommand(CommandType.StoredProcedure, "spUIUpdateScenarioDetails", _
                                                                    "@InScenarioID^" & m_ScenarioID.ToString & _
                                                                    "|@InScenarioName^" & Me.TextBoxScenarioName.Text & _
                                                                    "|@InScenarioDescription^" & Me.TextBoxScenarioDescription.Text, _
                                                                    True, False, Nothing, False)

        ' Listeners are told the new name and description only after the database write. The
        ' change flag is cleared last, so an exception in either step leaves HasChanges true.
        InternalGlobals.g_AppState.AnnounceScenarioSummaryChanged(m_ScenarioID, Me.TextBoxScenarioName.Text, Me.TextBoxScenarioDescription.Text)

        m_HasChanges = False
    End Sub

    Public Sub RefreshData()
        ' The Finally block resets m_IsLoading even if the row lookup or a column read throws.
        ' Without it, later user edits would never mark the control as changed.
        m_IsLoading = True
        Try
            Dim scenarioRow As DataRow = g_AppState.GetScenarioRow(m_ScenarioID)
            SetTextboxText(Me.TextBoxScenarioName, scenarioRow, "ScenarioName")
            SetTextboxText(Me.TextBoxScenarioDescription, scenarioRow, "ScenarioDescription")
            ' The author label is set only when both name parts are present; otherwise it is
            ' cleared.
            If Not (scenarioRow("UserFirstName") Is System.DBNull.Value) And Not (scenarioRow("UserLastName") Is System.DBNull.Value) Then
                Me.LabelAuthor.Text = String.Format("{0} {1}", CStr(scenarioRow("UserFirstName")), CStr(scenarioRow("UserLastName")))
            Else
                Me.LabelAuthor.Text = Nothing
            End If
            ' Each date label is filled from its own column of the same scenario row.
            SetLabelLongDate(Me.LabelRunDate, scenarioRow, "RunDate")
            SetLabelLongDate(Me.LabelCreatedDate, scenarioRow, "CreatedDate")
            SetLabelLongDate(Me.LabelSimStartDate, scenarioRow, "SimStart")
            SetLabelLongDate(Me.LabelSimEndDate, scenarioRow, "SimEnd")
            SetLabelLongDate(Me.LabelRunDateCompleted, scenarioRow, "RunDateCompleted")
        Finally
            m_IsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Both text boxes' TextChanged handlers call this. Once the flag is set, it stays true until
    ''' SaveData clears it; reloading or refreshing does not reset it.
    ''' </summary>
    Private Sub OnTextboxTextChanged()
        If Not m_IsLoading Then
            m_HasChanges = True
        End If
    End Sub

    Private Sub OnScenarioNameTextBoxValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' The text is trimmed first, so a name made only of spaces is rejected too. Cancelling the
        ' event keeps focus in the box until a real name is entered.
        If [String].IsNullOrEmpty(Me.TextBoxScenarioName.Text.Trim()) Then
            ShowMessageBox("You must enter a valid scenario name.", MsgBoxStyle.OkOnly)
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBoxScenarioName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxScenarioName.TextChanged
        Me.OnTextboxTextChanged()
    End Sub

    Private Sub TextBoxScenarioDescription_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxScenarioDescription.TextChanged
        Me.OnTextboxTextChanged()
    End Sub

    Private Sub TextBoxScenarioName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxScenarioName.Validating
        Me.OnScenarioNameTextBoxValidating(e)
    End Sub

End Class

' Hosts one scenario's details in an MDI child window: a tree of indicator nodes beside a panel
' that shows one of five long-lived editor controls. Selecting a node first saves the pending
' changes of the editor being left. It then docks the matching editor in the panel, loads it with
' the node's IDs and records it as the current editor, which the save, close and change checks
' consult. Context menu commands create, delete and associate reviews and data files through
' stored procedures, re-query the caches held by g_AppState and then have every open form refresh
' its nodes. Public Refresh methods let other windows push saved changes in, so every window on
' the same records stays in step. Initialize must run before the form is used, and edit mode
' decides which editors may save and which menu items show.
Imports System.Data.SqlClient
Imports RunController

Public Class ScenarioDetailsForm

#Region "Private members"
    ''' <summary>
    ''' Scenario context is set once by Initialize. The summary editor loads from it, and
    ''' RefreshScenarioSummaryControls compares incoming scenario IDs against m_ScenarioID.
    ''' </summary>
    Private m_RunID As Integer
    Private m_ScenarioID As Integer

    ''' <summary>
    ''' The five editors are created once with the form and reused for every selection. Only one
    ''' sits in PanelDataPane at a time, and identity checks against these fields decide which
    ''' editor is current.
    ''' </summary>
    Private m_ScenarioSummaryControl As New ScenarioSummaryControl
    Private m_MetaDataControl As New MetaDataControl
    Private m_HazardThresholdsControl As New HazardThresholdControl
    Private m_DataFileControl As New DataFileControl
    Private m_DataReviewControl As New DataReviewControl

    ''' <summary>
    ''' Holds whichever of the five editors was loaded last. It is Nothing before any node is
    ''' selected, and then change checks report no changes and saves do nothing.
    ''' </summary>
    Private m_CurrentEditor As UserControl
    ''' <summary>
    ''' Mirrors the state pushed into every editor by SetEditMode. SaveCurrentEditor writes nothing
    ''' while it is False.
    ''' </summary>
    Private m_EditMode As Boolean = False
    ''' <summary>
    ''' Set only by CloseNoPrompt, so the FormClosing handler returns at once without checking
    ''' transfers or unsaved changes.
    ''' </summary>
    Private m_CloseNoPrompt As Boolean = False

#End Region

#Region "Public properties and methods"

    ''' <summary>
    ''' Stores the IDs, initializes all five editors, builds the tree and then forces view mode. Any
    ''' indicatorID of -1 or lower reaches the tree as -1, so -5 behaves like the default. Returns
    ''' True on success; an exception goes to ErrorHandling and the function returns False.
    ''' </summary>
    Public Function Initialize(ByVal runID As Integer, ByVal scenarioID As Integer, Optional ByVal indicatorID As Integer = -1) As Boolean
        Try
            m_RunID = runID
            m_ScenarioID = scenarioID

            ' Editors are prepared before the tree is built, so any node selected from then on
            ' finds its editor ready to load.
            InitializeControls()

            If indicatorID > -1 Then
                TreeViewIndicators.Initialize(runID, scenarioID, indicatorID)
            Else
                TreeViewIndicators.Initialize(runID, scenarioID, -1)
            End If

            ' Puts all editors into view mode by calling the private method directly, which leaves
            ' m_EditMode at its current value.
            SetEditMode(False)

            Return True
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try

        Return False
    End Function

    Public ReadOnly Property RunID() As Integer
        Get
            Return m_RunID
        End Get
    End Property

    Public ReadOnly Property ScenarioID() As Integer
        Get
            Return m_ScenarioID
        End Get
    End Property

    ''' <summary>
    ''' Setting the property both records the flag and pushes it to all five editors; assigning the
    ''' field alone would leave the editors out of step.
    ''' </summary>
    Public Property EditMode() As Boolean
        Get
            Return m_EditMode
        End Get
        Set(ByVal value As Boolean)
            m_EditMode = value
            SetEditMode(m_EditMode)
        End Set
    End Property

    ''' <summary>
    ''' Decides whether the form may close. A running file transfer always blocks. Unsaved changes
    ''' lead to a Yes/No/Cancel prompt: Cancel blocks, Yes saves through SaveCurrentEditor and No
    ''' discards. Activate brings this window forward so the user sees which form is asking.
    ''' </summary>
    Public Function CanClose() As Boolean
        Dim rtn As Boolean = True

        If FileTransferInProgress() Then
            Me.Activate()
            UIUtils.ShowMessageBox("You must cancel the current file transfer or wait for it to complete.", MsgBoxStyle.OkOnly)
            Return False
        End If

        If CurrentEditorHasChanges() Then
            Me.Activate()
            Select Case UIUtils.ShowMessageBox("Do you want to save your changes to scenario details and reviews?", _
                                               MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Cancel
                    Return False

                Case MsgBoxResult.Yes
                    ' SaveCurrentEditor writes only in edit mode, so answering Yes while in view
                    ' mode saves nothing.
                    SaveCurrentEditor()
            End Select
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Sets the Close No Prompt flag to true in anticipation of this form closing programatically.
    ''' This will cause the prompting loop at the Closing event to be skipped.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseNoPrompt()
        m_CloseNoPrompt = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' These public wrappers let other forms and g_AppState push refreshes in. Each one forwards to
    ''' the private method that knows which nodes or editor are affected.
    ''' </summary>
    Public Sub RefreshAllDataFileNodes()
        InternalRefreshAllDataFileNodes()
    End Sub

    Public Sub RefreshAllReviewNodes()
        RefreshReviewControls()
    End Sub

    Public Sub RefreshScenarioSummary(ByVal scenarioID As Integer, ByVal scenarioName As String)
        RefreshScenarioSummaryControls(scenarioID, scenarioName)
    End Sub

    Public Sub RefreshDataFiles(ByVal fileID As Integer)
        RefreshFileControls(fileID)
    End Sub

    Public Sub RefreshDataReviews(ByVal reviewID As Integer)
        RefreshReviewControls(reviewID)
    End Sub

    Public Sub RefreshMetaData(ByVal metaDataID As Integer)
        RefreshMetaDataControl(metaDataID)
    End Sub

    Public Sub RefreshHazardThresholds(ByVal hazardThresholdsID As Integer)
        RefreshHazardThresholdControl(hazardThresholdsID)
    End Sub

    Public Sub RefreshUsers()
        m_DataReviewControl.RefreshUsers()
    End Sub

    ''' <summary>
    ''' The wait state is set for the save and cleared in Finally, so it is restored even when the
    ''' save throws and the error is handed to ErrorHandling.
    ''' </summary>
    Public Sub SaveCurrentChanges()
        Try
            g_AppState.SetWaitState(True)

            If CurrentEditorHasChanges() Then
                SaveCurrentEditor()
            End If
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first root node. The selection raises AfterSelect, which saves the current
    ''' editor's pending changes and loads the editor for that node. An empty tree is left alone.
    ''' </summary>
    Public Sub SelectSummaryNode()
        If Me.TreeViewIndicators.Nodes.Count > 0 Then
            Me.TreeViewIndicators.SelectedNode = Me.TreeViewIndicators.Nodes(0)
        End If
    End Sub

#End Region

#Region "Private functions"

    ''' <summary>
    ''' A right-button press on the title bar or border opens the form menu at the cursor's screen
    ''' position. This does not happen in read-only mode. The message is always passed on to the
    ''' base class afterwards.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If Not g_AppState.ReadOnlyMode Then
            If m.Msg = WM_NCRBUTTONDOWN Then
                Me.Activate()
                ' The save item is enabled only when the current editor reports unsaved changes at
                ' the moment of the click.
                Me.CtxMenuItemSaveCurrentChanges.Enabled = CurrentEditorHasChanges()
                Me.CtxMenuMainForm.Show(Cursor.Position.X, Cursor.Position.Y)
            End If
        End If

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Called only from Initialize, so each editor's Initialize runs once per form.
    ''' </summary>
    Private Sub InitializeControls()
        m_ScenarioSummaryControl.Initialize()
        m_MetaDataControl.Initialize()
        m_DataFileControl.Initialize()
        m_DataReviewControl.Initialize()
        m_HazardThresholdsControl.Initialize()
    End Sub

    ''' <summary>
    ''' Sends one flag to all five editors, including those not in the panel, so a later switch
    ''' shows an editor that is already in the right mode.
    ''' </summary>
    Private Sub SetEditMode(ByVal editModeOn As Boolean)
        m_ScenarioSummaryControl.SetEditMode(editModeOn)
        m_MetaDataControl.SetEditMode(editModeOn)
        m_DataFileControl.SetEditMode(editModeOn)
        m_DataReviewControl.SetEditMode(editModeOn)
        m_HazardThresholdsControl.SetEditMode(editModeOn)
    End Sub

    ''' <summary>
    ''' Only the data file editor can report a transfer, and only while it is the control docked in
    ''' the panel. Any other editor, or an empty panel, gives False.
    ''' </summary>
    Private Function FileTransferInProgress() As Boolean
        If (Me.PanelDataPane.Controls.Count > 0) AndAlso TypeOf (Me.PanelDataPane.Controls(0)) Is DataFileControl Then
            With DirectCast(Me.PanelDataPane.Controls(0), DataFileControl)
                If .FileTransferInProgress Then
                    Return True
                End If
            End With
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the panel is empty or holds a different control. In the second case it
    ''' clears the panel first, so the panel never holds more than one editor. Returns False when c
    ''' is already shown, which stops a reselection from adding it again. Cleared editors stay alive
    ''' in their fields for reuse.
    ''' </summary>
    Private Function NeedToAddControl(ByVal c As Control) As Boolean
        If Me.PanelDataPane.Controls.Count = 0 Then
            Return True
        Else
            If Me.PanelDataPane.Controls(0) IsNot c Then
                Me.PanelDataPane.Controls.Clear()
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Sub AddControlIfNecessary(ByVal c As Control)
        If NeedToAddControl(c) Then
            ' Fill docking makes the editor take the whole panel.
            c.Dock = DockStyle.Fill
            Me.PanelDataPane.Controls.Add(c)
        End If
    End Sub

    ''' <summary>
    ''' Loads the summary for the stored run and scenario rather than from the node, and copies the
    ''' loaded scenario name into the window title.
    ''' </summary>
    Private Sub LoadScenarioSummaryControl(ByVal e As TreeViewEventArgs)
        AddControlIfNecessary(m_ScenarioSummaryControl)
        m_ScenarioSummaryControl.LoadData(m_RunID, m_ScenarioID)
        Me.Text = m_ScenarioSummaryControl.TextBoxScenarioName.Text
        m_CurrentEditor = m_ScenarioSummaryControl
    End Sub

    ''' <summary>
    ''' Each Save method writes only when its editor reports changes, so calling one on an untouched
    ''' editor does no database work.
    ''' </summary>
    Private Sub SaveScenarioSummaryControl()
        If (m_ScenarioSummaryControl.HasChanges) Then
            m_ScenarioSummaryControl.SaveData()
        End If
    End Sub

    Private Sub LoadMetaDataControl(ByVal e As TreeViewEventArgs)
        AddControlIfNecessary(m_MetaDataControl)

        Dim mdid As Integer
        ' The node is converted implicitly to BaseIndicatorTreeNode. LoadNewEditor routes only
        ' physical data set, general indicator and input assumptions nodes here.
        Dim bitn As BaseIndicatorTreeNode = e.Node

        ' The metadata ID is looked up from the node's data instance ID, and the editor receives
        ' both IDs.
        mdid = g_AppState.GetMetaDataIDForDataInstanceID(bitn.DataInstanceID)

        m_MetaDataControl.LoadData(bitn.DataInstanceID, mdid)

        m_CurrentEditor = m_MetaDataControl
    End Sub

    Private Sub SaveMetaDataControl()
        If (m_MetaDataControl.HasChanges) Then
            m_MetaDataControl.SaveData()
        End If
    End Sub

    Private Sub LoadHazardThresholdsControl(ByVal e As TreeViewEventArgs)
        AddControlIfNecessary(m_HazardThresholdsControl)
        ' LoadNewEditor calls this only for a HazardThresholdsTreeNode, so the conversion from
        ' e.Node holds.
        Dim htn As HazardThresholdsTreeNode = e.Node
        m_HazardThresholdsControl.LoadData(htn.DataInstanceID)
        m_CurrentEditor = m_HazardThresholdsControl
    End Sub

    Private Sub SaveHazardThresholdsControl()
        If (m_HazardThresholdsControl.HasChanges) Then
            m_HazardThresholdsControl.SaveData()
        End If
    End Sub

    Private Sub LoadDataFileControl(ByVal e As TreeViewEventArgs)
        AddControlIfNecessary(m_DataFileControl)
        Dim dftn As DataFileTreeNode = e.Node
        ' The file editor needs both the owning data instance ID and the file ID from the node.
        m_DataFileControl.LoadData(dftn.DataInstanceID, dftn.FileID)
        m_CurrentEditor = m_DataFileControl
    End Sub

    Private Sub SaveDataFileControl()
        If (m_DataFileControl.HasChanges) Then
            m_DataFileControl.SaveData()
        End If
    End Sub

    ''' <summary>
    ''' Re-queries users on each review selection. When any required lookup table is empty, a
    ''' message is shown and the panel and current editor stay as they were.
    ''' </summary>
    Private Sub LoadDataReviewControl(ByVal e As TreeViewEventArgs)
        Dim rtn As ReviewTreeNode
        Dim users As DataTable = GetUsers()

        If CanLoadDataReview(users) Then

            AddControlIfNecessary(m_DataReviewControl)
            rtn = e.Node
            ' The editor receives the data instance and review IDs, plus whether the review
            ' belongs to hazard thresholds.
            m_DataReviewControl.LoadData(rtn.DataInstanceID, rtn.ReviewID, rtn.IsHazardThresholdsReview)
            m_CurrentEditor = m_DataReviewControl

        End If

    End Sub

    Private Sub SaveDataReviewControl()
        If (m_DataReviewControl.HasChanges) Then
            m_DataReviewControl.SaveData()
        End If
    End Sub

    ''' <summary>
    ''' Identity checks, not type checks, pick the editor, so each cast always matches its field.
    ''' Nothing or any other control returns False.
    ''' </summary>
    Private Function CurrentEditorHasChanges() As Boolean
        If m_CurrentEditor Is m_ScenarioSummaryControl Then
            Return CType(m_CurrentEditor, ScenarioSummaryControl).HasChanges
        ElseIf m_CurrentEditor Is m_DataFileControl Then
            Return CType(m_CurrentEditor, DataFileControl).HasChanges
        ElseIf m_CurrentEditor Is m_DataReviewControl Then
            Return CType(m_CurrentEditor, DataReviewControl).HasChanges
        ElseIf m_CurrentEditor Is m_MetaDataControl Then
            Return CType(m_CurrentEditor, MetaDataControl).HasChanges
        ElseIf m_CurrentEditor Is m_HazardThresholdsControl Then
            Return CType(m_CurrentEditor, HazardThresholdControl).HasChanges
        End If

        Return False
    End Function

    ''' <summary>
    ''' Mirrors CurrentEditorHasChanges but does nothing outside edit mode, so view mode never
    ''' writes to the database even when an editor reports changes.
    ''' </summary>
    Private Sub SaveCurrentEditor()
        If m_EditMode Then
            If m_CurrentEditor Is m_ScenarioSummaryControl Then
                SaveScenarioSummaryControl()
            ElseIf m_CurrentEditor Is m_DataFileControl Then
                SaveDataFileControl()
            ElseIf m_CurrentEditor Is m_DataReviewControl Then
                SaveDataReviewControl()
            ElseIf m_CurrentEditor Is m_HazardThresholdsControl Then
                SaveHazardThresholdsControl()
            ElseIf m_CurrentEditor Is m_MetaDataControl Then
                SaveMetaDataControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the editor from the node's runtime type, and three indicator node types share the
    ''' metadata editor. Group nodes and any other type load nothing, so the previous editor stays
    ''' current and on screen.
    ''' </summary>
    Private Sub LoadNewEditor(ByVal e As TreeViewEventArgs)
        If TypeOf e.Node Is ScenarioSummaryTreeNode Then
            LoadScenarioSummaryControl(e)
        ElseIf TypeOf e.Node Is PhysicalDataSetTreeNode Then
            LoadMetaDataControl(e)
        ElseIf TypeOf e.Node Is GeneralIndicatorTreeNode Then
            LoadMetaDataControl(e)
        ElseIf TypeOf e.Node Is InputAssumptionsTreeNode Then
            LoadMetaDataControl(e)
        ElseIf TypeOf e.Node Is DataFileTreeNode Then
            LoadDataFileControl(e)
        ElseIf TypeOf e.Node Is HazardThresholdsTreeNode Then
            LoadHazardThresholdsControl(e)
        ElseIf TypeOf e.Node Is ReviewTreeNode Then
            LoadDataReviewControl(e)
        End If
    End Sub

    ''' <summary>
    ''' Saving before loading matters because the editors are reused: loading a new node into the
    ''' same editor would replace its unsaved values. For example, editing review 4 and then
    ''' clicking review 9 first saves review 4, then loads review 9 into the same review editor.
    ''' </summary>
    Private Sub OnAfterSelectTreeNode(ByVal e As TreeViewEventArgs)
        Try
            g_AppState.SetWaitState(True)

            If CurrentEditorHasChanges() Then
                SaveCurrentEditor()
            End If

            LoadNewEditor(e)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Notifies application state on every activation of this window.
    ''' </summary>
    Private Sub OnFormActivated()
        g_AppState.BroadcastScenarioDetailsFormActivated()
    End Sub

    ''' <summary>
    ''' Mirrors CanClose for the FormClosing event. Only a user-initiated close prompts; other close
    ''' reasons skip both checks. Setting e.Cancel to True keeps the form open.
    ''' </summary>
    Private Sub OnScenarioDetailsFormClosing(ByVal e As FormClosingEventArgs)
        If m_CloseNoPrompt Then
            Return
        End If

        If e.CloseReason = CloseReason.UserClosing Then
            If FileTransferInProgress() Then
                UIUtils.ShowMessageBox("You must cancel the current file transfer or wait for it to complete.", MsgBoxStyle.OkOnly)
                e.Cancel = True
                Return
            End If

            If CurrentEditorHasChanges() Then
                Select Case UIUtils.ShowMessageBox("Do you want to save your changes to scenario details and reviews?", _
                                                   MsgBoxStyle.YesNoCancel)
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                        Return

                    Case MsgBoxResult.Yes
                        SaveCurrentEditor()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves every other open ScenarioDetailsForm to its first node. Through AfterSelect, each one
    ''' saves its pending edits and stops showing the item about to be deleted.
    ''' </summary>
    Private Sub SelectSummaryNodeInAllOtherForms()
        For Each frm As Form In g_AppState.MainWindow.MdiChildren
            If frm IsNot Me Then
                If TypeOf (frm) Is ScenarioDetailsForm Then
                    CType(frm, ScenarioDetailsForm).SelectSummaryNode()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs spUIGetUsers on every call; the result is only used to check whether any users exist.
    ''' </summary>
    Private Function GetUsers() As DataTable
        Dim users As DataTable

        users = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetUsers", "Users", "")

        Return users
    End Function

    ''' <summary>
    ''' Checks the four lookups in a fixed order and stops at the first empty one, showing its
    ''' message. Returns True only when users and the applicability, relevance and rigor choices all
    ''' have rows.
    ''' </summary>
    Private Function CanLoadDataReview(ByVal usersTable As DataTable) As Boolean
        Dim msg As String

        If usersTable.Rows.Count = 0 Then
            msg = "Cannot create a review because there are no users."

            UIUtils.ShowMessageBox(msg, MsgBoxStyle.Exclamation)

            Return False
        End If

        If g_AppState.ReviewApplicabilityData.Rows.Count = 0 Then
            msg = "Cannot create a review because there are no review applicablility choices."

            UIUtils.ShowMessageBox(msg, MsgBoxStyle.Exclamation)

            Return False
        End If

        If g_AppState.ReviewRelevanceData.Rows.Count = 0 Then
            msg = "Cannot create a review because there are no relevance choices."

            UIUtils.ShowMessageBox(msg, MsgBoxStyle.Exclamation)

            Return False
        End If

        If g_AppState.ReviewRigorData.Rows.Count = 0 Then
            msg = "Cannot create a review because there are no rigor choices."

            UIUtils.ShowMessageBox(msg, MsgBoxStyle.Exclamation)

            Return False
        End If

        Return True
    End Function

    Private Function CreateNewDataFileInDatabase() As Integer
        Dim dataFileID As Integer

        ' Inserts a file row with no parameters and takes the returned value as the new FileID.
        dataFileID = g_AppState.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spUICreateDataFile", Nothing, True, False, Nothing, False)

        Return dataFileID
    End Function

    ''' <summary>
    ''' Opens the shared connection when needed and leaves it open afterwards. Field values come
    ''' from the dialog's review control, the review date is the client clock at insert, and the
    ''' scalar result of the procedure is the new review ID.
    ''' </summary>
    Private Function CreateNewDataReviewInDatabase(ByVal dataInstanceID As Integer, ByVal ed As DataReviewControl) As Integer
        Dim cmd As SqlCommand
        Dim conn As SqlConnection = g_AppState.DataMaster.oSQL.DBServer
        Dim newID As Integer

        If conn.State <> ConnectionState.Open Then conn.Open()

        cmd = New SqlCommand("spUICreateDataReview", conn)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add(New SqlParameter("@InReviewerID", ed.ReviewerID))
        cmd.Parameters.Add(New SqlParameter("@InReviewDate", Date.Now))
        cmd.Parameters.Add(New SqlParameter("@InApplicability", ed.ApplicabilityID))
        cmd.Parameters.Add(New SqlParameter("@InRelevance", ed.RelevanceID))
        cmd.Parameters.Add(New SqlParameter("@InRigor", ed.RigorID))
        cmd.Parameters.Add(New SqlParameter("@InComments", ed.Comments))
        cmd.Parameters.Add(New SqlParameter("@InSubject", ed.Subject))

        newID = CInt(cmd.ExecuteScalar())

        Return newID
    End Function

    Private Sub AddDataReviewAssociation(ByVal dataInstanceID As Integer, ByVal reviewID As Integer)
        ' Parameters travel as one string: name and value joined by ^, and pairs joined by |. Data
        ' instance 12 and review 5 give @InDataInstanceID^12|@InReviewID^5.
        Dim params As String = "@InDataInstanceID^" & dataInstanceID.ToString & "|@InReviewID^" & reviewID.ToString
        g_AppState.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spUIAddDataReviewAssociation", params, False, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Removes every review link of one data instance. ChooseAssociatedReviews calls it before
    ''' adding back the checked reviews.
    ''' </summary>
    Private Sub RemoveAllDataReviewAssociations(ByVal dataInstanceID As Integer)
        Dim params As String = "@InDataInstanceID^" & dataInstanceID.ToString
        g_AppState.DataMaster.oSQL.DoGeneralCommand(CommandType.StoredProcedure, "spUIRemoveDataReviewAssociations", params, True, False, Nothing, False)
    End Sub

    Private Sub AddThresholdReviewAssociation(ByVal thresholdID As Integer, ByVal reviewID As Integer)
        Dim params As String = "@InThresholdID^" & thresholdID.ToString & "|@InReviewID^" & reviewID.ToString
        g_AppState.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spUIAddThresholdReviewAssociation", params, False, False, Nothing, False)
    End Sub

    Private Sub RemoveAllThresholdReviewAssociations(ByVal thresholdID As Integer)
        Dim params As String = "@InThresholdID^" & thresholdID.ToString
        g_AppState.DataMaster.oSQL.DoGeneralCommand(CommandType.StoredProcedure, "spUIRemoveThresholdReviewAssociations", params, True, False, Nothing, False)
    End Sub

    Private Sub AddDataFileAssociation(ByVal dataInstanceID As Integer, ByVal fileID As Integer)
        Dim params As String = "@InDataInstanceID^" & dataInstanceID.ToString & "|@InFileID^" & fileID.ToString
        g_AppState.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spUIAddDataFileAssociation", params, False, False, Nothing, False)
    End Sub

    Private Sub RemoveAllDataFileAssociations(ByVal dataInstanceID As Integer)
        Dim params As String = "@InDataInstanceID^" & dataInstanceID.ToString
        g_AppState.DataMaster.oSQL.DoGeneralCommand(CommandType.StoredProcedure, "spUIRemoveDataFileAssociations", params, True, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Shows the new review dialog before touching the database, so cancelling, or a missing
    ''' lookup, leaves nothing written. On OK it inserts the review, links it to the nearest
    ''' indicator node, reloads the caches, refreshes every form and selects the new review node.
    ''' </summary>
    Private Sub CreateNewReview()
        Dim users As DataTable = GetUsers()
        Dim reviewID As Integer
        Dim frm As DataReviewForm
        Dim bitn As BaseIndicatorTreeNode
        Dim isThresholdReview As Boolean

        If Not CanLoadDataReview(users) Then Return

        frm = New DataReviewForm
        frm.DataReviewControlMain.Initialize()

        If frm.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            frm.Dispose()
            Return
        End If

        Try
            g_AppState.SetWaitState(True)

            bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)
            ' This flag decides which link table and which cache receive the new review.
            isThresholdReview = bitn.DescendsFromType(GetType(HazardThresholdsTreeNode))

            reviewID = CreateNewDataReviewInDatabase(bitn.DataInstanceID, frm.DataReviewControlMain)

            If isThresholdReview Then
                AddThresholdReviewAssociation(bitn.DataInstanceID, reviewID)
                g_AppState.QueryThresholdReviewAssociations()
            Else
                AddDataReviewAssociation(bitn.DataInstanceID, reviewID)
                g_AppState.QueryDataReviewAssociations()
            End If

            ' The review list, users and review nodes are reloaded in every form only after the
            ' link cache is refreshed, so every window can list the new review.
            g_AppState.QueryAllReviews()
            g_AppState.RefreshUsersInAllForms()
            g_AppState.RefreshReviewNodesInAllForms()

            bitn.SelectReview(reviewID)
            frm.DataReviewControlMain.HasChanges = False
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
        End Try

        ' The dialog is disposed on both paths: by the early return on cancel, or here after the
        ' save or after an error has been handled.
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Captures the selected review and its nearest indicator node first, because SelectedNode
    ''' changes below. Other forms and then this one move off the review, saving pending edits
    ''' through AfterSelect. Only then is the review deleted and all caches and review nodes
    ''' reloaded.
    ''' </summary>
    Private Sub DeleteSelectedReview()
        Dim Params As String
        Dim Trans As System.Data.SqlClient.SqlTransaction = Nothing
        Dim rtn As ReviewTreeNode
        Dim bitn As BaseIndicatorTreeNode

        bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)
        rtn = TreeViewIndicators.SelectedNode

        SelectSummaryNodeInAllOtherForms()

        Me.TreeViewIndicators.SelectedNode = bitn

        Params = "@InReviewID^" & rtn.ReviewID.ToString

        g_AppState.DataMaster.oSQL.DoDelete(CommandType.StoredProcedure, "spUIDeleteReview", _
            Params, False, Trans, False)

        ' Both link caches are reloaded because the deleted review may have been linked to data
        ' instances or to thresholds.
        g_AppState.QueryAllReviews()
        g_AppState.QueryDataReviewAssociations()
        g_AppState.QueryThresholdReviewAssociations()
        g_AppState.RefreshReviewNodesInAllForms()
    End Sub

    ''' <summary>
    ''' Replaces the links of the nearest indicator node with exactly the reviews checked in the
    ''' dialog. For example, with links to reviews 1 and 2 and reviews 2 and 3 checked, both links
    ''' are removed and then 2 and 3 are added. Checking nothing leaves no links.
    ''' </summary>
    Private Sub ChooseAssociatedReviews()
        If g_AppState.AllReviews.Rows.Count = 0 Then
            UIUtils.ShowMessageBox("There are no reviews to associate.", MsgBoxStyle.OkOnly)
            Return
        End If


        Dim bitn As BaseIndicatorTreeNode
        bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)

        Dim isThresholdsReview As Boolean = bitn.DescendsFromType(GetType(HazardThresholdsTreeNode))

        ' Lists all reviews sorted by Subject, and each item's checked state comes from the cached
        ' link tables for the selected node.
        Dim dv As New DataView(g_AppState.AllReviews, Nothing, "Subject", DataViewRowState.CurrentRows)

        Dim reviewsFrm As New ChooseItemForm
        For Each drv As DataRowView In dv
            Dim dr As DataRow = drv.Row
            Dim reviewID As Integer = CInt(dr("ReviewID"))
            Dim reviewName As String = CStr(dr("Subject"))
            Dim isAssociated As Boolean = IsReviewAssociated(reviewID)
            reviewsFrm.AddListItem(reviewID, reviewName, isAssociated)
        Next

        reviewsFrm.SetTitle("Associate Review")
        reviewsFrm.SetItemHeaderText("Review Name")

        If reviewsFrm.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            reviewsFrm.Dispose()
            Return
        End If

        Try
            g_AppState.SetWaitState(True)

            ' Threshold nodes use the threshold link procedures and cache; all other nodes use the
            ' data review ones.
            If isThresholdsReview Then
                'Remove all threshold associations for this metadata
                RemoveAllThresholdReviewAssociations(bitn.DataInstanceID)

                Dim checkedReviewIDs As List(Of Integer) = reviewsFrm.GetCheckedItems()

                'Add the checked reviews
                For Each reviewID As Integer In checkedReviewIDs
                    AddThresholdReviewAssociation(bitn.DataInstanceID, reviewID)
                Next

                g_AppState.QueryThresholdReviewAssociations()
            Else
                'Remove all associations for this metadata
                RemoveAllDataReviewAssociations(bitn.DataInstanceID)

                Dim checkedReviewIDs As List(Of Integer) = reviewsFrm.GetCheckedItems()

                'Add the checked reviews
                For Each reviewID As Integer In checkedReviewIDs
                    AddDataReviewAssociation(bitn.DataInstanceID, reviewID)
                Next

                g_AppState.QueryDataReviewAssociations()
            End If

            g_AppState.RefreshReviewNodesInAllForms()

            ' After the refresh, the node shows its review nodes and is reselected so the panel
            ' reflects it.
            bitn.ShowDataReviews()

            Me.TreeViewIndicators.SelectedNode = bitn

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
            ' The chooser is disposed here on the OK path, and by the early return on cancel.
            reviewsFrm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty file row without a dialog and links it to the nearest indicator node. It
    ''' then reloads both file caches, refreshes every form and selects the new file node so its
    ''' editor opens.
    ''' </summary>
    Private Sub CreateNewDataFile()
        Dim bitn As BaseIndicatorTreeNode
        Dim newFileID As Integer

        Try
            g_AppState.SetWaitState(True)

            bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)

            newFileID = CreateNewDataFileInDatabase()

            AddDataFileAssociation(bitn.DataInstanceID, newFileID)

            g_AppState.QueryAllDataFiles()
            g_AppState.QueryDataFileAssociations()

            g_AppState.RefreshDataFileNodesInAllForms()

            bitn.SelectDataFile(newFileID)

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same order as DeleteSelectedReview: capture the nodes, move all forms off the
    ''' file, delete, then reload. The delete is keyed by FileID alone, not by data instance, so
    ''' every indicator sharing the file loses it.
    ''' </summary>
    Private Sub DeleteSelectedDataFile()
        Dim Params As String
        Dim Trans As System.Data.SqlClient.SqlTransaction = Nothing
        Dim dftn As DataFileTreeNode
        Dim bitn As BaseIndicatorTreeNode

        bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)
        dftn = TreeViewIndicators.SelectedNode

        SelectSummaryNodeInAllOtherForms()

        Me.TreeViewIndicators.SelectedNode = bitn

        Params = "@InFileID^" & dftn.FileID.ToString

        g_AppState.DataMaster.oSQL.DoDelete(CommandType.StoredProcedure, "spUIDeleteDataInstanceFile", _
            Params, False, Trans, False)

        g_AppState.QueryAllDataFiles()
        g_AppState.QueryDataFileAssociations()
        g_AppState.RefreshDataFileNodesInAllForms()

    End Sub

    ''' <summary>
    ''' Uses the same replace-all pattern as ChooseAssociatedReviews, for files sorted by Filename.
    ''' Only the data file link table is involved, so there is no threshold branch.
    ''' </summary>
    Private Sub ChooseAssociatedDataFiles()
        If g_AppState.AllDataFiles.Rows.Count = 0 Then
            UIUtils.ShowMessageBox("There are no data files to associate.", MsgBoxStyle.OkOnly)
            Return
        End If

        Dim bitn As BaseIndicatorTreeNode
        bitn = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)

        Dim dv As New DataView(g_AppState.AllDataFiles, Nothing, "Filename", DataViewRowState.CurrentRows)

        Dim filesFrm As New ChooseItemForm
        For Each drv As DataRowView In dv
            Dim dr As DataRow = drv.Row
            Dim fileID As Integer = CInt(dr("FileID"))
            Dim fileName As String = CStr(dr("Filename"))

            Dim isAssociated As Boolean = IsFileAssociated(fileID)
            filesFrm.AddListItem(fileID, fileName, isAssociated)
        Next

        filesFrm.SetTitle("Associate Files")
        filesFrm.SetItemHeaderText("File Name")

        If filesFrm.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            filesFrm.Dispose()
            Return
        End If

        Try
            g_AppState.SetWaitState(True)

            'Remove all associations for this metadata
            RemoveAllDataFileAssociations(bitn.DataInstanceID)

            Dim checkedFileIDs As List(Of Integer) = filesFrm.GetCheckedItems()

            'Add the checked files
            For Each fileID As Integer In checkedFileIDs
                AddDataFileAssociation(bitn.DataInstanceID, fileID)
            Next

            ' Only the link cache is reloaded, since associating does not change the file list
            ' itself.
            g_AppState.QueryDataFileAssociations()

            g_AppState.RefreshDataFileNodesInAllForms()

            bitn.ShowDataFiles()

            Me.TreeViewIndicators.SelectedNode = bitn

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
            filesFrm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when a file or review node is selected; any other selection skips
    ''' both the prompt and the delete. Declining returns before the wait state is set.
    ''' </summary>
    Private Sub DeleteSelectedItem()
        'confirm
        If TypeOf TreeViewIndicators.SelectedNode Is DataFileTreeNode Then
            If UIUtils.ShowMessageBox("Are you sure you want to delete the selected file?  Note that a data file can be shared " & _
            "between two or more indicators.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then _
            Return
        ElseIf TypeOf TreeViewIndicators.SelectedNode Is ReviewTreeNode Then
            If UIUtils.ShowMessageBox("Are you sure you want to delete the selected review?  Note that a review can be shared " & _
            "between two or more indicators.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then _
            Return
        End If

        Try
            g_AppState.SetWaitState(True)

            If TypeOf TreeViewIndicators.SelectedNode Is DataFileTreeNode Then
                DeleteSelectedDataFile()
            ElseIf TypeOf TreeViewIndicators.SelectedNode Is ReviewTreeNode Then
                DeleteSelectedReview()
            End If

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            g_AppState.SetWaitState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Only the three indicator node types are refreshed for files. Hazard threshold nodes are left
    ''' out, matching CanCreateDataFile, which never offers files there.
    ''' </summary>
    Private Sub InternalRefreshAllDataFileNodes()
        Dim nodesCollection As List(Of BaseTreeNode) = Me.TreeViewIndicators.GetAllNodesCollection
        Dim btn As BaseTreeNode

        For Each btn In nodesCollection
            If (TypeOf (btn) Is PhysicalDataSetTreeNode) Or _
            (TypeOf (btn) Is GeneralIndicatorTreeNode) Or _
            (TypeOf (btn) Is InputAssumptionsTreeNode) Then
                DirectCast(btn, BaseIndicatorTreeNode).RefreshDataFileNodes()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the file refresh, hazard threshold nodes are included here, since they carry
    ''' threshold reviews.
    ''' </summary>
    Private Sub RefreshReviewControls()
        Dim nodesCollection As List(Of BaseTreeNode) = Me.TreeViewIndicators.GetAllNodesCollection
        Dim btn As BaseTreeNode

        For Each btn In nodesCollection
            If (TypeOf (btn) Is PhysicalDataSetTreeNode) Or _
            (TypeOf (btn) Is GeneralIndicatorTreeNode) Or _
            (TypeOf (btn) Is InputAssumptionsTreeNode) Or _
            (TypeOf (btn) Is HazardThresholdsTreeNode) Then
                DirectCast(btn, BaseIndicatorTreeNode).RefreshDataReviewNodes()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every form may receive this call, but only the one showing the same scenario updates its
    ''' title and summary editor.
    ''' </summary>
    Private Sub RefreshScenarioSummaryControls(ByVal scenarioID As Integer, ByVal scenarioName As String)
        If Me.m_ScenarioID = scenarioID Then
            Me.Text = scenarioName 'Title of this form

            m_ScenarioSummaryControl.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Renames every node for the file, since a shared file can appear under several indicators. It
    ''' then reloads the editor only if the editor currently holds that file.
    ''' </summary>
    Private Sub RefreshFileControls(ByVal fileID As Integer)
        Dim nodesCollection As List(Of BaseTreeNode) = Me.TreeViewIndicators.GetAllNodesCollection
        Dim btn As BaseTreeNode
        Dim dftn As DataFileTreeNode

        Dim dr As DataRow = g_AppState.GetDataFileRow(fileID)

        For Each btn In nodesCollection
            If TypeOf (btn) Is DataFileTreeNode Then
                dftn = btn
                If dftn.FileID = fileID Then
                    dftn.Text = CStr(dr("Filename")) 'Update the displayed name of the data file
                End If
            End If
        Next

        If m_DataFileControl.FileID = fileID Then
            m_DataFileControl.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Works like the file refresh: every review node with this ID gets the new subject, and the
    ''' editor reloads only if it holds this review.
    ''' </summary>
    Private Sub RefreshReviewControls(ByVal reviewID As Integer)

        Dim nodesCollection As List(Of BaseTreeNode) = Me.TreeViewIndicators.GetAllNodesCollection
        Dim btn As BaseTreeNode
        Dim rtn As ReviewTreeNode

        Dim dr As DataRow = g_AppState.GetDataReviewRow(reviewID)

        For Each btn In nodesCollection
            If TypeOf (btn) Is ReviewTreeNode Then
                rtn = btn
                If rtn.ReviewID = reviewID Then
                    rtn.Text = CStr(dr("Subject")) 'Update the displayed name of the review
                End If
            End If
        Next

        If m_DataReviewControl.ReviewID = reviewID Then
            m_DataReviewControl.RefreshData()
        End If

    End Sub

    ''' <summary>
    ''' Reloads the metadata editor only when it holds the given ID; any other ID is ignored. The
    ''' hazard threshold refresh below follows the same rule.
    ''' </summary>
    Private Sub RefreshMetaDataControl(ByVal metaDataID As Integer)
        If m_MetaDataControl.MetaDataID = metaDataID Then
            m_MetaDataControl.RefreshData()
        End If
    End Sub

    Private Sub RefreshHazardThresholdControl(ByVal hazardThresholdsID As Integer)
        If m_HazardThresholdsControl.HazardThresholdsID = hazardThresholdsID Then
            m_HazardThresholdsControl.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' EnsureVisible on each node expands its parents and scrolls to it. The horizontal scroll is
    ''' removed once, after all nodes are shown.
    ''' </summary>
    Private Sub ShowNodesInList(ByVal NodesList As List(Of BaseTreeNode))
        Dim btn As BaseTreeNode
        For Each btn In NodesList
            btn.EnsureVisible()
        Next
        Me.TreeViewIndicators.RemoveHorizontalScroll()
    End Sub

    Private Sub ShowNodesOfType(ByVal t As Type)
        Dim NodesList As New List(Of BaseTreeNode)

        TreeViewIndicators.GetNodeCollection(TreeViewIndicators.Nodes, t, NodesList)

        ShowNodesInList(NodesList)
    End Sub

    Private Sub OnShowAllDataFiles()
        ShowNodesOfType(GetType(DataFileTreeNode))
    End Sub

    ''' <summary>
    ''' Collects all review nodes and reveals only those not under hazard thresholds.
    ''' OnShowAllThresholdReviews reveals the other half of the same IsHazardThresholdsReview split.
    ''' </summary>
    Private Sub OnShowAllDataReviews()
        Dim NodesList As New List(Of BaseTreeNode)
        Dim rtn As ReviewTreeNode

        TreeViewIndicators.GetNodeCollection(GetType(ReviewTreeNode), NodesList)

        For Each btn As BaseTreeNode In NodesList
            rtn = btn
            If Not rtn.IsHazardThresholdsReview Then
                rtn.EnsureVisible()
            End If
        Next
        Me.TreeViewIndicators.RemoveHorizontalScroll()
    End Sub

    Private Sub OnShowAllThresholdReviews()
        Dim btn As BaseTreeNode
        Dim NodesList As New List(Of BaseTreeNode)
        Dim rtn As ReviewTreeNode

        TreeViewIndicators.GetNodeCollection(GetType(ReviewTreeNode), NodesList)

        For Each btn In NodesList
            rtn = btn
            If rtn.IsHazardThresholdsReview Then
                rtn.EnsureVisible()
            End If
        Next
        Me.TreeViewIndicators.RemoveHorizontalScroll()
    End Sub

    ''' <summary>
    ''' Review items are always visible and are enabled for indicator, hazard threshold, review
    ''' group and review nodes. File items show only in edit mode and are enabled for the three
    ''' indicator types, file group and file nodes. Delete starts hidden: file nodes show it only in
    ''' edit mode, and review nodes show it always.
    ''' </summary>
    Private Sub OnTreeViewContextMenuOpening(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim canCreateReview, canCreateDataFile As Boolean

        canCreateReview = Me.CanCreateReview()
        canCreateDataFile = Me.CanCreateDataFile()

        Me.CtxMenuItemNewReview.Visible = True
        Me.CtxMenuItemAssociateReview.Visible = True
        Me.ToolStripSeparatorReviews.Visible = True

        Me.CtxMenuItemNewReview.Enabled = canCreateReview
        Me.CtxMenuItemAssociateReview.Enabled = canCreateReview

        Me.CtxMenuItemNewDataFile.Visible = m_EditMode
        Me.CtxMenuItemAssociateDataFile.Visible = m_EditMode
        Me.ToolStripSeparatorDataFiles.Visible = m_EditMode

        Me.CtxMenuItemNewDataFile.Enabled = canCreateDataFile
        Me.CtxMenuItemAssociateDataFile.Enabled = canCreateDataFile

        Me.CtxMenuItemDelete.Visible = False
        Me.ToolStripSeparatorDelete.Visible = False
        Me.CtxMenuItemDelete.Enabled = False

        If TypeOf Me.TreeViewIndicators.SelectedNode Is DataFileTreeNode Then
            Me.CtxMenuItemDelete.Visible = m_EditMode
            Me.ToolStripSeparatorDelete.Visible = m_EditMode
            CtxMenuItemDelete.Enabled = True
        Else
            If TypeOf Me.TreeViewIndicators.SelectedNode Is ReviewTreeNode Then
                Me.CtxMenuItemDelete.Visible = True
                Me.ToolStripSeparatorDelete.Visible = True
                CtxMenuItemDelete.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The edit mode toggle is disabled in read-only mode, and the save item needs both a writable
    ''' mode and pending changes.
    ''' </summary>
    Private Sub OnMainFormCtxMenuOpening()
        Me.CtxMenuItemEditMode.Enabled = Not g_AppState.ReadOnlyMode
        Me.CtxMenuItemEditMode.Checked = m_EditMode
        Me.CtxMenuItemSaveCurrentChanges.Enabled = (Not g_AppState.ReadOnlyMode) And CurrentEditorHasChanges()
    End Sub

    Private Function CanCreateReview() As Boolean
        If (TypeOf (TreeViewIndicators.SelectedNode) Is PhysicalDataSetTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is GeneralIndicatorTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is InputAssumptionsTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is HazardThresholdsTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is ReviewGroupTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is ReviewTreeNode) Then
            Return True
        End If

        Return False
    End Function

    Private Function CanCreateDataFile() As Boolean
        If (TypeOf (TreeViewIndicators.SelectedNode) Is PhysicalDataSetTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is GeneralIndicatorTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is InputAssumptionsTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is DataFileGroupTreeNode) Or _
            (TypeOf (TreeViewIndicators.SelectedNode) Is DataFileTreeNode) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Walks from the given node up through its parents and returns the first indicator or hazard
    ''' threshold node, counting the start node itself. Returns Nothing when the start is Nothing or
    ''' no ancestor matches. For example, starting at a review node whose parent is a review group
    ''' under a general indicator, the walk returns the indicator.
    ''' </summary>
    Private Function GetNearestMetaDataTreeNode(ByVal Node As TreeNode) As BaseIndicatorTreeNode
        Dim N As TreeNode

        N = Node

        While Not N Is Nothing
            If (TypeOf (N) Is PhysicalDataSetTreeNode) Or _
            (TypeOf (N) Is GeneralIndicatorTreeNode) Or _
            (TypeOf (N) Is InputAssumptionsTreeNode) Or _
            (TypeOf (N) Is HazardThresholdsTreeNode) Then
                Return N
            End If

            N = N.Parent
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Called once per listed review. Builds a filter such as ThresholdID=7 AND ReviewID=3 and
    ''' reports whether any cached link row matches.
    ''' </summary>
    Private Function IsReviewAssociated(ByVal reviewID As Integer) As Boolean
        Dim bitn As BaseIndicatorTreeNode = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)
        Dim isThresholdsReview As Boolean = bitn.DescendsFromType(GetType(HazardThresholdsTreeNode))

        'threshold review has different associations
        If (isThresholdsReview) Then
            Dim thSel As String = String.Format("ThresholdID={0} AND ReviewID={1}", bitn.DataInstanceID, reviewID)
            Dim thDr() As DataRow = g_AppState.ThresholdReviewAssociations.Select(thSel)
            Return (thDr.Length > 0)
        Else
            Dim sel As String = String.Format("DataInstanceID={0} AND ReviewID={1}", bitn.DataInstanceID, reviewID)
            Dim dr() As DataRow = g_AppState.DataReviewAssociations.Select(sel)
            Return (dr.Length > 0)
        End If
    End Function

    ''' <summary>
    ''' Has no threshold branch, because file links exist only per data instance.
    ''' </summary>
    Private Function IsFileAssociated(ByVal fileID As Integer) As Boolean
        Dim bitn As BaseIndicatorTreeNode = GetNearestMetaDataTreeNode(TreeViewIndicators.SelectedNode)
        Dim sel As String = String.Format("DataInstanceID={0} AND FileID={1}", bitn.DataInstanceID, fileID)
        Dim dr() As DataRow = g_AppState.DataFileAssociations.Select(sel)
        Return (dr.Length > 0)
    End Function

#End Region


#Region "UI event handlers"
    ''' <summary>
    ''' The event handlers below only forward to the private methods above, keeping the logic out of
    ''' the designer-wired subs.
    ''' </summary>
    Private Sub TreeViewCriteria_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewIndicators.AfterSelect
        OnAfterSelectTreeNode(e)
    End Sub

    Private Sub ScenarioDetailsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        OnFormActivated()
    End Sub

    Private Sub CtxMenuItemShowAllDataFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemShowAllDataFiles.Click
        OnShowAllDataFiles()
    End Sub

    Private Sub CtxMenuItemShowAllDataReviews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemShowAllDataReviews.Click
        OnShowAllDataReviews()
    End Sub

    Private Sub CtxMenuItemShowAllThresholdReviews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemShowAllThresholdReviews.Click
        OnShowAllThresholdReviews()
    End Sub

    Private Sub ScenarioDetailsForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OnScenarioDetailsFormClosing(e)
    End Sub

    Private Sub CtxMenuItemNewReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemNewReview.Click
        CreateNewReview()
    End Sub

    Private Sub CtxMenuItemNewDataFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemNewDataFile.Click
        CreateNewDataFile()
    End Sub

    Private Sub CtxMenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemDelete.Click
        DeleteSelectedItem()
    End Sub

    Private Sub CtxMenuIndicatorsTree_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtxMenuIndicatorsTree.Opening
        OnTreeViewContextMenuOpening(e)
    End Sub

    Private Sub CtxMenuItemEditMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemEditMode.Click
        ' Toggles through the property, so the new state also reaches all five editors.
        EditMode = Not EditMode
    End Sub

    Private Sub CtxMenuItemAssociateReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemAssociateReview.Click
        ChooseAssociatedReviews()
    End Sub

    Private Sub CtxMenuItemAssociateDataFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemAssociateDataFile.Click
        ChooseAssociatedDataFiles()
    End Sub

    Private Sub CtxMenuItemSaveCurrentChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuItemSaveCurrentChanges.Click
        SaveCurrentChanges()
    End Sub

    Private Sub CtxMenuMainForm_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtxMenuMainForm.Opening
        OnMainFormCtxMenuOpening()
    End Sub

    Private Sub ScenarioDetailsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region

End Class

' A user control for viewing and editing one review record. Initialize must run first: it fills
' the reviewer combo from the database and the three rating combos from tables held in g_AppState.
' LoadData then stores the review ID and calls RefreshData, which reads the review through
' spUIGetReviewInfo into the text boxes, combos and date label. The m_IsLoading flag is set while
' code fills controls, so the change events that filling raises do not count as edits. SaveData
' writes the current values through spUIUpdateReview, asks g_AppState to reload review data and
' announce the change, then clears HasChanges.
Option Strict On
Public Class DataReviewControl

#Region "Members and Accessors"

    ''' <summary>
    ''' While True, OnChildControlDataChanged ignores TextChanged and SelectedIndexChanged events,
    ''' because those come from code filling the controls and not from the user.
    ''' </summary>
    Private m_IsLoading As Boolean = False

    ''' <summary>
    ''' Set by any edit made while m_IsLoading is False. It is cleared only by a successful SaveData
    ''' or through the setter.
    ''' </summary>
    Private m_HasChanges As Boolean = False
    Public Property HasChanges() As Boolean
        Get
            Return m_HasChanges
        End Get

        Set(ByVal value As Boolean)
            m_HasChanges = value
        End Set
    End Property

    Private m_DataInstanceID As Integer
    Private m_ReviewID As Integer
    Public ReadOnly Property ReviewID() As Integer
        Get
            Return m_ReviewID
        End Get
    End Property

    Private m_IsHazardThresholdsReview As Boolean = False

    Public ReadOnly Property Subject() As String
        Get
            Return Me.TextBoxSubject.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property Comments() As String
        Get
            Return Me.TextBoxComments.Text
        End Get
    End Property

    Public ReadOnly Property ApplicabilityID() As Integer
        Get
            ' Each ID property casts the selected item, so it throws if the combo has no
            ' selection. FillCombo selects index 0, so after a fill there is always a selection.
            Return DirectCast(Me.ComboBoxApplicability.SelectedItem, ValueNameComboItem).m_ID
        End Get
    End Property

    Public ReadOnly Property RelevanceID() As Integer
        Get
            Return DirectCast(Me.ComboBoxRelevance.SelectedItem, ValueNameComboItem).m_ID
        End Get
    End Property

    Public ReadOnly Property RigorID() As Integer
        Get
            Return DirectCast(Me.ComboBoxRigor.SelectedItem, ValueNameComboItem).m_ID
        End Get
    End Property

    Public ReadOnly Property ReviewerID() As Integer
        Get
            Return DirectCast(Me.ComboBoxUsers.SelectedItem, ValueNameComboItem).m_ID
        End Get
    End Property

    Private m_ValidateSubject As Boolean = True
    Public Property ValidateSubject() As Boolean
        Get
            Return m_ValidateSubject
        End Get

        Set(ByVal value As Boolean)
            m_ValidateSubject = value
        End Set
    End Property

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub Initialize()

        Me.m_IsLoading = True

        ' Caps what the user can type. Text loaded by RefreshData is not cut to this length.
        Me.TextBoxSubject.MaxLength = 500
        ' Assigning Nothing leaves an empty box and raises TextChanged, which m_IsLoading
        ' suppresses.
        Me.TextBoxSubject.Text = Nothing
        Me.TextBoxComments.Text = Nothing

        FillCombo(Me.ComboBoxUsers, GetUsers(), "ID", "FullName")
        FillCombo(Me.ComboBoxApplicability, g_AppState.ReviewApplicabilityData, "ID", "ApplicabilityRating")
        FillCombo(Me.ComboBoxRelevance, g_AppState.ReviewRelevanceData, "ID", "RelevanceRating")
        FillCombo(Me.ComboBoxRigor, g_AppState.ReviewRigorData, "ID", "RigorRating")

        ' Shows today's date until RefreshData replaces it with the date stored for the review.
        Me.LabelReviewDate.Text = String.Format("Review date: {0}", DateTime.Now.ToLongDateString())

        Me.m_IsLoading = False

    End Sub

    ''' <summary>
    ''' Text boxes become read-only rather than disabled, so their text can still be selected and
    ''' copied. The combos and the new-reviewer button are disabled outright.
    ''' </summary>
    Public Sub SetEditMode(ByVal editModeOn As Boolean)

        Me.TextBoxSubject.ReadOnly = Not editModeOn
        Me.TextBoxComments.ReadOnly = Not editModeOn

        Me.ComboBoxApplicability.Enabled = editModeOn
        Me.ComboBoxRelevance.Enabled = editModeOn
        Me.ComboBoxRigor.Enabled = editModeOn
        Me.ComboBoxUsers.Enabled = editModeOn
        Me.ButtonNewReviewer.Enabled = editModeOn

    End Sub

    ''' <summary>
    ''' Needs Initialize to have filled the combos first, otherwise RefreshData finds no items to
    ''' select.
    ''' </summary>
    Public Sub LoadData( _
        ByVal dataInstanceID As Integer, _
        ByVal dataReviewID As Integer, _
        ByVal isHazardThresholdsReview As Boolean)

        m_DataInstanceID = dataInstanceID
        m_ReviewID = dataReviewID
        m_IsHazardThresholdsReview = isHazardThresholdsReview

        RefreshData()
    End Sub

    Public Sub SaveData()

        Dim oConect As SqlClient.SqlConnection

        ' The connection object belongs to DataMaster.oSQL and is shared. It is opened here if
        ' needed, and the Finally block closes it whether or not it was open on entry.
        oConect = g_AppState.DataMaster.oSQL.DBServer
        If oConect.State <> ConnectionState.Open Then

            oConect.Open()
        End If

        Try
            Dim cmd As New SqlClient.SqlCommand("spUIUpdateReview", oConect)
            cmd.CommandType = System.Data.CommandType.StoredProcedure

            cmd.Parameters.Add(New SqlClient.SqlParameter("@InReviewID", Me.ReviewID))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InReviewerID", Me.ReviewerID))
            ' The review date sent is the moment of saving, not the date that RefreshData loaded.
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InReviewDate", Date.Now))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InApplicability", Me.ApplicabilityID))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InRelevance", Me.RelevanceID))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InRigor", Me.RigorID))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InComments", Me.TextBoxComments.Text))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@InSubject", Me.TextBoxSubject.Text))

            cmd.ExecuteNonQuery()

            ' These calls run only after ExecuteNonQuery succeeds. If the procedure throws, they
            ' are skipped, the connection is still closed, and HasChanges stays True.
            g_AppState.QueryAllReviews()
            g_AppState.QueryDataReviewAssociations()
            g_AppState.RefreshUsersInAllForms()
            g_AppState.AnnounceReviewChanged(Me.ReviewID)

            Me.m_HasChanges = False

        Finally
            If oConect IsNot Nothing Then
                oConect.Close()
            End If
        End Try

    End Sub

    Public Sub RefreshData()

        Me.m_IsLoading = True
        Try

            Dim dtReviewInfo As Data.DataTable

            ' Parameters are passed as "name^value" text. For review 42 the string is
            ' "@InReviewID^42".
            dtReviewInfo = g_AppState.DataMaster.oSQL.MakeDataTable(Data.CommandType.StoredProcedure, _
                                                                "spUIGetReviewInfo", "ReviewInfo", _
                                                                "@InReviewID^" + Me.m_ReviewID.ToString())

            ' Throws if the procedure returns no row. The Finally block still resets m_IsLoading.
            Dim mainData As DataRow = dtReviewInfo.Rows(0)

            SetTextboxText(Me.TextBoxSubject, mainData, "Subject")
            SetTextboxText(Me.TextBoxComments, mainData, "Comments")

            ' CInt throws on a DBNull column. If an ID is not among the combo's items, that combo
            ' keeps its current selection.
            SelectComboItemByID(Me.ComboBoxApplicability, CInt(mainData.Item("Applicability")))
            SelectComboItemByID(Me.ComboBoxRelevance, CInt(mainData.Item("Relevance")))
            SelectComboItemByID(Me.ComboBoxRigor, CInt(mainData.Item("Rigor")))
            SelectComboItemByID(Me.ComboBoxUsers, CInt(mainData.Item("ReviewerID")))

            Dim reviewDate As DateTime = CDate(mainData.Item("ReviewDate"))
            Me.LabelReviewDate.Text = String.Format("Last edited: {0} at {1}", reviewDate.ToLongDateString(), reviewDate.ToLongTimeString())

        Finally
            Me.m_IsLoading = False
        End Try

    End Sub


    ''' <summary>
    ''' Keeps the chosen reviewer across a reload. For example, if reviewer 7 is selected and still
    ''' in the new list, it is selected again; if not, the first item chosen by FillCombo stays
    ''' selected.
    ''' </summary>
    Public Sub RefreshUsers()

        Me.m_IsLoading = True

        Dim userID = Me.ReviewerID
        FillCombo(Me.ComboBoxUsers, GetUsers(), "ID", "FullName")
        SelectComboItemByID(Me.ComboBoxUsers, userID)

        Me.m_IsLoading = False

    End Sub


    Private Function GetUsers() As DataTable
        Return g_AppState.DataMaster.oSQL.MakeDataTable(Data.CommandType.StoredProcedure, "spUIGetUsers", "Users", "")
    End Function

    ''' <summary>
    ''' Linear scan where the first matching ID wins. Because the loop variable is typed, every item
    ''' in the combo must be a ValueNameComboItem or the loop throws.
    ''' </summary>
    Private Sub SelectComboItemByID(ByVal cmb As ComboBox, ByVal id As Integer)
        For Each vnItem As ValueNameComboItem In cmb.Items
            If (vnItem.m_ID = id) Then
                cmb.SelectedItem = vnItem
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the items from the table, pairing each value column with its display
    ''' text.
    ''' </summary>
    Private Sub FillCombo(ByVal cmb As ComboBox, ByVal dt As DataTable, ByVal valueColumn As String, ByVal displayColumn As String)

        cmb.Items.Clear()
        For Each aRow As DataRow In dt.Rows
            cmb.Items.Add(New ValueNameComboItem(CInt(aRow(valueColumn)), CStr(aRow(displayColumn))))
        Next

        ' Selecting the first row keeps the ID properties from reading Nothing. An empty table
        ' makes this assignment throw, since index 0 does not exist.
        cmb.SelectedIndex = 0

    End Sub

#Region "Event handlers, validators"
    Private Sub OnTextBoxSubjectTextboxValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' A subject of only spaces fails the check. Cancelling the event keeps focus in the box
        ' until a subject is entered. Setting ValidateSubject to False turns the check off.
        If Me.m_ValidateSubject AndAlso String.IsNullOrEmpty(Me.TextBoxSubject.Text.Trim()) Then
            ShowMessageBox("You must enter a valid subject.", MsgBoxStyle.OkOnly)
            e.Cancel = True
        End If
    End Sub

    Private Sub OnChildControlDataChanged()
        If Not Me.m_IsLoading Then

            Me.m_HasChanges = True

        End If

    End Sub

    ''' <summary>
    ''' Shows the new-reviewer dialog and inserts the user only if it returns OK. The user name sent
    ''' is a fresh GUID string. The scalar result is taken as the new user's ID and selected in the
    ''' combo. Errors go to UIHandleException instead of being rethrown. The Finally block closes
    ''' the shared connection even when the dialog was cancelled and nothing opened it.
    ''' </summary>
    Private Sub OnNewReviewer()

        Dim oConect As SqlClient.SqlConnection

        oConect = g_AppState.DataMaster.oSQL.DBServer

        Try
            Dim newUserForm As New NewReviewerForm()

            ' The dialog receives the current users table.
            newUserForm.Initialize(Me.GetUsers())

            If newUserForm.ShowDialog() = DialogResult.OK Then

                If oConect.State <> ConnectionState.Open Then

                    oConect.Open()

                End If

                Dim cmd As New SqlClient.SqlCommand("spUIAddUser", oConect)
                cmd.CommandType = System.Data.CommandType.StoredProcedure

                cmd.Parameters.Add(New SqlClient.SqlParameter("@InUserName", System.Guid.NewGuid.ToString()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InFirstName", newUserForm.TextBoxFirstName.Text.Trim()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InLastName", newUserForm.TextBoxLastName.Text.Trim()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InAffiliation", newUserForm.TextBoxAffiliation.Text.Trim()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InPhoneWork", newUserForm.TextBoxPhone.Text.Trim()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InPhoneMobile", DBNull.Value))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InPhoneHome", DBNull.Value))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InEmail", newUserForm.TextBoxEmail.Text.Trim()))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InURL", DBNull.Value))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InAddressWork", DBNull.Value))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InComment", DBNull.Value))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@InIdentityValue", DBNull.Value))

                Dim newUserID As Integer = CInt(cmd.ExecuteScalar())

                ' m_IsLoading is not set here, so refilling and selecting raises
                ' SelectedIndexChanged as a user edit, and adding a reviewer sets HasChanges to
                ' True.
                FillCombo(Me.ComboBoxUsers, GetUsers(), "ID", "FullName")
                SelectComboItemByID(Me.ComboBoxUsers, newUserID)

            End If
            newUserForm.Dispose()

        Catch ex As Exception
            UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        Finally
            If oConect IsNot Nothing Then
                oConect.Close()
            End If
        End Try

    End Sub


#Region "Change event handlers"
    ''' <summary>
    ''' Every change handler in this region funnels into OnChildControlDataChanged, so edit tracking
    ''' is decided in one place.
    ''' </summary>
    Private Sub TextBoxSubject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSubject.TextChanged
        OnChildControlDataChanged()
    End Sub
    ''' <summary>
    ''' Delegates to the subject check, which can cancel the focus change.
    ''' </summary>
    Private Sub TextBoxSubject_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxSubject.Validating
        OnTextBoxSubjectTextboxValidating(e)
    End Sub

    Private Sub TextBoxComments_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxComments.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub ComboBoxApplicability_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxApplicability.SelectedIndexChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub ComboBoxRelevance_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxRelevance.SelectedIndexChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub ComboBoxRigor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxRigor.SelectedIndexChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub ComboBoxUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxUsers.SelectedIndexChanged
        OnChildControlDataChanged()
    End Sub

    ''' <summary>
    ''' Button clicks go to OnNewReviewer, which catches its own exceptions.
    ''' </summary>
    Private Sub ButtonNewReviewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNewReviewer.Click
        OnNewReviewer()
    End Sub

#End Region

#End Region

End Class

' The control edits one metadata record through three groups of fields: abstract fields on
' AbstractControl, detail fields on DetailsControl, and contact textboxes held directly on this
' control. Initialize sizes and clears the fields. LoadData stores the two IDs and calls
' RefreshData, which reads one row through a stored procedure and fills every field. SaveData
' sends every field's text to a second stored procedure, announces the change and clears all
' change flags. While fields are being filled in code, a loading flag is raised here and on both
' child controls, and the textbox handlers below ignore text changes while it is up.
Imports System.Data.SqlClient

Public Class MetaDataControl

    ' Private storage
    Private m_IsLoading As Boolean = False
    ''' <summary>
    ''' Tracks edits to this control's own contact textboxes only; the abstract and detail fields
    ''' are tracked by the child controls' own HasChanges.
    ''' </summary>
    Private m_HasChanges As Boolean = False
    ''' <summary>
    ''' m_DataInstanceID selects the row that RefreshData reads, and m_MetaDataID identifies the
    ''' record that SaveData writes and announces; both stay 0 until LoadData runs.
    ''' </summary>
    Private m_DataInstanceID, m_MetaDataID As Integer

    Public Property HasChanges() As Boolean
        Get
            ' Comparisons bind tighter than Or, so this is true if any one of the three flags is
            ' true; for example, own flag False and AbstractControl True gives True.
            Return m_HasChanges = True Or AbstractControl.HasChanges = True Or DetailsControl.HasChanges
        End Get
        Set(ByVal value As Boolean)
            ' Pushes the same value to all three flags, so setting False after a save clears the
            ' combined getter completely.
            m_HasChanges = value
            AbstractControl.HasChanges = value
            DetailsControl.HasChanges = value
        End Set
    End Property
    Public ReadOnly Property MetaDataID() As Integer
        Get 
            Return m_MetaDataID
        End Get
    End Property

    ' Initialization, etc.
    Public Sub Initialize()

        ' The flags go up before any text is touched, so the clears below do not mark the control
        ' as changed; m_HasChanges keeps whatever value it had before.
        m_IsLoading = True
        AbstractControl.IsLoading = True
        DetailsControl.IsLoading = True

        ' Set max lengths (DB field lengths)
        AbstractControl.TextBoxAbstractTitle.MaxLength = 500
        AbstractControl.TextBoxAbstractKeywords.MaxLength = 500

        ' Initialize all of the textboxes
        AbstractControl.TextBoxAbstractTitle.Text = Nothing
        AbstractControl.TextBoxAbstractAbstract.Text = Nothing
        AbstractControl.TextBoxAbstractKeywords.Text = Nothing
        AbstractControl.TextBoxAbstractStudyPurpose.Text = Nothing
        AbstractControl.TextBoxAbstractStudyFindings.Text = Nothing
        AbstractControl.CheckBoxAbstractIsDraft.Checked = False

        ' Set max lengths (DB field lengths)
        DetailsControl.TextBoxDetailsIsReferencedBy.MaxLength = 500
        ' Only the referenced-by, URL and version boxes get limits here; the other detail boxes
        ' keep the TextBox default.
        DetailsControl.TextBoxDetailsReferenceURL.MaxLength = 200
        DetailsControl.TextBoxDetailsVersion.MaxLength = 20
        DetailsControl.TextBoxDetailsEmbeddedOptions.Text = Nothing
        DetailsControl.TextBoxDetailsKeyUncertainties.Text = Nothing
        DetailsControl.TextBoxDetailsKeyAssumptions.Text = Nothing
        DetailsControl.TextBoxDetailsIsReferencedBy.Text = Nothing
        DetailsControl.TextBoxDetailsReferenceURL.Text = Nothing
        DetailsControl.TextBoxDetailsVersion.Text = Nothing

        ' Set max lengths
        TextBoxContactsPrincipalInvestigator.MaxLength = 100
        TextBoxContactsLeadAgency.MaxLength = 100
        TextBoxContactsContactName.MaxLength = 100
        ' MaxLength limits only what the user types; text assigned in code, as in RefreshData, is
        ' not cut to these lengths.
        TextBoxContactsContactPhone.MaxLength = 18
        TextBoxContactsContactEmail.MaxLength = 50

        ' Initialize all of the textboxes
        TextBoxContactsPrincipalInvestigator.Text = Nothing
        TextBoxContactsLeadAgency.Text = Nothing
        TextBoxContactsContactName.Text = Nothing
        TextBoxContactsContactPhone.Text = Nothing
        TextBoxContactsContactEmail.Text = Nothing

        ' From here on, user edits to the contact boxes set m_HasChanges again.
        AbstractControl.IsLoading = False
        DetailsControl.IsLoading = False
        m_IsLoading = False
    End Sub
    ''' <summary>
    ''' CheckBox has no ReadOnly, so the draft box is locked through Enabled, while every textbox
    ''' stays enabled and only becomes read-only.
    ''' </summary>
    Public Sub SetEditMode(ByVal editModeOn As Boolean)
        ' The first = assigns and the second compares, so ReadOnly becomes the opposite of
        ' editModeOn: passing False gives ReadOnly True.
        AbstractControl.TextBoxAbstractTitle.ReadOnly = editModeOn = False
        AbstractControl.TextBoxAbstractAbstract.ReadOnly = editModeOn = False
        AbstractControl.TextBoxAbstractKeywords.ReadOnly = editModeOn = False
        AbstractControl.TextBoxAbstractStudyPurpose.ReadOnly = editModeOn = False
        AbstractControl.TextBoxAbstractStudyFindings.ReadOnly = editModeOn = False
        AbstractControl.CheckBoxAbstractIsDraft.Enabled = editModeOn

        DetailsControl.TextBoxDetailsEmbeddedOptions.ReadOnly = editModeOn = False
        DetailsControl.TextBoxDetailsKeyUncertainties.ReadOnly = editModeOn = False
        DetailsControl.TextBoxDetailsKeyAssumptions.ReadOnly = editModeOn = False
        DetailsControl.TextBoxDetailsIsReferencedBy.ReadOnly = editModeOn = False
        DetailsControl.TextBoxDetailsReferenceURL.ReadOnly = editModeOn = False
        DetailsControl.TextBoxDetailsVersion.ReadOnly = editModeOn = False

        TextBoxContactsPrincipalInvestigator.ReadOnly = editModeOn = False
        TextBoxContactsLeadAgency.ReadOnly = editModeOn = False
        TextBoxContactsContactName.ReadOnly = editModeOn = False
        TextBoxContactsContactPhone.ReadOnly = editModeOn = False
        TextBoxContactsContactEmail.ReadOnly = editModeOn = False
    End Sub

    ' Data loading (from the DB)
    Public Sub LoadData(ByVal dataInstanceID As Integer, ByVal metaDataID As Integer)
        ' Both IDs are stored before the refresh because RefreshData reads m_DataInstanceID;
        ' m_MetaDataID is not used when loading, only when saving.
        m_DataInstanceID = dataInstanceID
        m_MetaDataID = metaDataID
        RefreshData()
    End Sub
    ''' <summary>
    ''' Can be called again on its own to reload the fields from the database with the stored IDs,
    ''' and that overwrites any unsaved text.
    ''' </summary>
    Public Sub RefreshData()

        AbstractControl.IsLoading = True
        DetailsControl.IsLoading = True
        m_IsLoading = True
        Try

            ' Retrieve info from database for this metadata
            Dim oDataTable As DataTable = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetMetaData", "MetaData", "@InDataInstanceID^" + m_DataInstanceID.ToString())
            ' Only the first row is used; an empty result throws here, and the Finally block still
            ' lowers the loading flags.
            Dim oRow As DataRow = oDataTable.Rows(0)

            ' Set the data into the textboxes
            UIUtils.SetTextboxText(AbstractControl.TextBoxAbstractTitle, oRow, "Title")
            UIUtils.SetTextboxText(AbstractControl.TextBoxAbstractAbstract, oRow, "Abstract")
            UIUtils.SetTextboxText(AbstractControl.TextBoxAbstractKeywords, oRow, "Keywords")
            UIUtils.SetTextboxText(AbstractControl.TextBoxAbstractStudyPurpose, oRow, "StudyPurpose")
            UIUtils.SetTextboxText(AbstractControl.TextBoxAbstractStudyFindings, oRow, "StudyFindings")
            UIUtils.SetCheckboxValue(AbstractControl.CheckBoxAbstractIsDraft, oRow, "IsDraft")

            ' Column names do not all match the box names: "EmbeddedOperations" fills the
            ' EmbeddedOptions box and "HasVersion" fills the version box, and SaveData uses the
            ' same pairing for its parameters.
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsEmbeddedOptions, oRow, "EmbeddedOperations")
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsKeyUncertainties, oRow, "KeyUncertainties")
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsKeyAssumptions, oRow, "KeyAssumptions")
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsIsReferencedBy, oRow, "IsReferencedBy")
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsReferenceURL, oRow, "ReferenceURL")
            UIUtils.SetTextboxText(DetailsControl.TextBoxDetailsVersion, oRow, "HasVersion")

            UIUtils.SetTextboxText(TextBoxContactsPrincipalInvestigator, oRow, "PrincipalInvestigator")
            UIUtils.SetTextboxText(TextBoxContactsLeadAgency, oRow, "LeadAgency")
            UIUtils.SetTextboxText(TextBoxContactsContactName, oRow, "ContactName")
            UIUtils.SetTextboxText(TextBoxContactsContactPhone, oRow, "ContactPhone")
            UIUtils.SetTextboxText(TextBoxContactsContactEmail, oRow, "ContactEmail")

        Finally
            ' Runs whether or not the query or a field assignment threw, so later user edits are
            ' still tracked after a failed load.
            AbstractControl.IsLoading = False
            DetailsControl.IsLoading = False
            m_IsLoading = False
        End Try
    End Sub

    ' Data saving
    Public Sub SaveData()

        ' The shared connection from DataMaster is used and is opened only when it is not already
        ' open.
        Dim oSqlConnection As SqlConnection = g_AppState.DataMaster.oSQL.DBServer           ' Get the connection

        If oSqlConnection.State <> ConnectionState.Open Then
            oSqlConnection.Open()
        End If

        ' The Try starts after Open, so a failed Open throws without reaching the Finally.
        Try

            ' Make the DB command that will do all of the inserts/updates to the db
            Dim oCommand As SqlCommand = New SqlCommand("spUIUpdateMetaData", oSqlConnection)
            oCommand.CommandType = CommandType.StoredProcedure

            ' Get some additional values
            Dim isDraft = 0
            ' The stored procedure receives the checkbox as the integer 1 when checked and 0
            ' otherwise.
            If AbstractControl.CheckBoxAbstractIsDraft.Checked = True Then isDraft = 1

            ' Pass in the params
            oCommand.Parameters.Add(New SqlParameter("@InMetaDataID", m_MetaDataID))
            ' A TextBox returns an empty string rather than Nothing, so a cleared field is sent as
            ' an empty string, not as a database null.
            oCommand.Parameters.Add(New SqlParameter("@InTitle", AbstractControl.TextBoxAbstractTitle.Text))
            oCommand.Parameters.Add(New SqlParameter("@InAbstract", AbstractControl.TextBoxAbstractAbstract.Text))
            oCommand.Parameters.Add(New SqlParameter("@InKeywords", AbstractControl.TextBoxAbstractKeywords.Text))
            oCommand.Parameters.Add(New SqlParameter("@InIsDraft", isDraft))
            oCommand.Parameters.Add(New SqlParameter("@InStudyPurpose", AbstractControl.TextBoxAbstractStudyPurpose.Text))
            oCommand.Parameters.Add(New SqlParameter("@InStudyFindings", AbstractControl.TextBoxAbstractStudyFindings.Text))

            ' Parameters of a stored procedure command are matched by name, so their order in this
            ' list does not matter.
            oCommand.Parameters.Add(New SqlParameter("@InPrincipalInvestigator", TextBoxContactsPrincipalInvestigator.Text))
            oCommand.Parameters.Add(New SqlParameter("@InEmbeddedOperations", DetailsControl.TextBoxDetailsEmbeddedOptions.Text))
            oCommand.Parameters.Add(New SqlParameter("@InKeyAssumptions", DetailsControl.TextBoxDetailsKeyAssumptions.Text))
            oCommand.Parameters.Add(New SqlParameter("@InKeyUncertainties", DetailsControl.TextBoxDetailsKeyUncertainties.Text))
            oCommand.Parameters.Add(New SqlParameter("@InIsReferencedBy", DetailsControl.TextBoxDetailsIsReferencedBy.Text))
            oCommand.Parameters.Add(New SqlParameter("@InReferenceURL", DetailsControl.TextBoxDetailsReferenceURL.Text))
            oCommand.Parameters.Add(New SqlParameter("@InHasVersion", DetailsControl.TextBoxDetailsVersion.Text))

            oCommand.Parameters.Add(New SqlParameter("@InLeadAgency", TextBoxContactsLeadAgency.Text))
            oCommand.Parameters.Add(New SqlParameter("@InContactName", TextBoxContactsContactName.Text))
            oCommand.Parameters.Add(New SqlParameter("@InContactPhone", TextBoxContactsContactPhone.Text))
            oCommand.Parameters.Add(New SqlParameter("@InContactEmail", TextBoxContactsContactEmail.Text))

            ' Execute the insert
            oCommand.ExecuteNonQuery()

            ' Announce that the metadata has changed
            g_AppState.AnnounceMetaDataChanged(m_MetaDataID)

            ' Then reset the change flag on all controls
            Me.HasChanges = False

        Finally

            ' The shared connection is closed after every save, even when it was already open
            ' before SaveData ran, so later users of DBServer may find it closed.
            If Not oSqlConnection Is Nothing Then
                oSqlConnection.Close()
            End If

        End Try

    End Sub

    ' Subroutines
    Private Sub OnChildControlDataChanged()
        ' Text written in code while loading must not count as a user edit.
        If m_IsLoading = True Then Exit Sub
        ' Sets only this control's flag; the child controls' flags are left alone and still feed
        ' the HasChanges getter.
        m_HasChanges = True
    End Sub
    ''' <summary>
    ''' Each of the five contact textboxes routes its TextChanged event to the same check, so every
    ''' contact edit made outside loading marks the control as changed.
    ''' </summary>
    Private Sub TextBoxContactsPrincipalInvestigator_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxContactsPrincipalInvestigator.TextChanged
        OnChildControlDataChanged()
    End Sub
    Private Sub TextBoxContactsLeadAgency_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxContactsLeadAgency.TextChanged
        OnChildControlDataChanged()
    End Sub
    Private Sub TextBoxContactsContactName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxContactsContactName.TextChanged
        OnChildControlDataChanged()
    End Sub
    Private Sub TextBoxContactsContactPhone_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxContactsContactPhone.TextChanged
        OnChildControlDataChanged()
    End Sub
    Private Sub TextBoxContactsContactEmail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxContactsContactEmail.TextChanged
        OnChildControlDataChanged()
    End Sub
End Class

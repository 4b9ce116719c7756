' Lets the user edit one stored data file's name and comment, and move its binary content between
' a local file and the database. LoadData records the IDs and calls RefreshData, which fills the
' text boxes and the size label; SaveData writes the name and comment back and then asks the
' application state to re-query and announce the change. Downloads and uploads run in chunked
' loops on the UI thread, calling Application.DoEvents so that the cancel buttons can set a shared
' flag. EnableControls is called at each state change to keep the buttons consistent with the
' transfer flags and the stored size.
Imports system.IO
Imports System.Data.SqlClient

Public Class DataFileControl

    ''' <summary>
    ''' Set while RefreshData fills the text boxes, so their TextChanged events do not mark the
    ''' control as changed.
    ''' </summary>
    Private m_IsLoading As Boolean = False
    ''' <summary>
    ''' Set by user edits and by a finished upload, and cleared by SaveData.
    ''' </summary>
    Private m_HasChanges As Boolean = False
    Private m_DataInstanceID As Integer
    Private m_FileID As Integer

    Private m_DownloadInProgress As Boolean = False
    Private m_UploadInProgress As Boolean = False
    ''' <summary>
    ''' Shared by both the download and upload cancel buttons. The running loop reads it after each
    ''' DoEvents call, and the Finally block of that transfer clears it.
    ''' </summary>
    Private m_CancelButtonClicked As Boolean = False

    ''' <summary>
    ''' True when the stored size is null or zero. It disables downloading and skips the overwrite
    ''' prompt on upload.
    ''' </summary>
    Private m_CurrentFileSizeIsNull As Boolean = False

    ''' <summary>
    ''' Upload chunks hold exactly this many bytes. The download buffer holds one more, because a
    ''' Visual Basic array bound is the upper index.
    ''' </summary>
    Private Const FILE_TRANSFER_BUFFER_SIZE As Integer = 32160

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub Initialize()
        ' Set the edit controls to the maximum allowed size

        TextBoxFileName.MaxLength = 128
        TextBoxFileName.Text = Nothing
        TextBoxComment.Text = Nothing
        LabelFileSize.Text = Nothing
    End Sub

    Public ReadOnly Property FileID() As Integer
        Get
            Return m_FileID
        End Get
    End Property

    Public ReadOnly Property FileTransferInProgress() As Boolean
        Get
            Return m_DownloadInProgress Or m_UploadInProgress
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean
        Get
            Return m_HasChanges
        End Get
    End Property

    ''' <summary>
    ''' Only the file name, the comment and the upload controls follow edit mode. Downloading stays
    ''' available while the control is read-only.
    ''' </summary>
    Public Sub SetEditMode(ByVal editModeOn As Boolean)
        TextBoxFileName.ReadOnly = Not editModeOn
        TextBoxComment.ReadOnly = Not editModeOn
        ButtonStartUpload.Visible = editModeOn
        ProgressBarUpload.Visible = editModeOn
        ButtonCancelUpload.Visible = editModeOn
    End Sub

    ''' <summary>
    ''' The IDs must be set before RefreshData, because the info query uses m_FileID.
    ''' </summary>
    Public Sub LoadData(ByVal dataInstanceID As Integer, ByVal fileID As Integer)
        m_DataInstanceID = dataInstanceID
        m_FileID = fileID
        RefreshData()
    End Sub

    Public Sub SaveData()
        Dim fileName As String

        ' Keeps only the last path segment, so "C:\docs\a.txt" is saved as "a.txt".
        fileName = System.IO.Path.GetFileName(TextBoxFileName.Text)

        ' Save the data

        g_AppState.DataMaster.oSQL.DoGeneralCommand( _
            CommandType.StoredProcedure, _
            "spUISaveDataFileInfo", _
            "@InFileID^" & m_FileID.ToString() & "|" & _
            "@InFileName^" & fileName & "|" & _
            "@InComment^" & TextBoxComment.Text, _
            True, False, Nothing, False)

        ' Reload data file query
        ' Tell everyone that the file has changed

        g_AppState.QueryAllDataFiles()
        ' Reloading both queries before the announcement means listeners see the updated data.
        g_AppState.QueryDataFileAssociations()
        g_AppState.AnnounceDataFileChanged(FileID)

        m_HasChanges = False
    End Sub

    Public Sub RefreshData()
        ' The Finally block resets the loading flag even if the query or the first-row access
        ' throws.
        m_IsLoading = True
        Try

            ' Load the data editor controls

            ' Get the data table to load the data from

            Dim dt As DataTable = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetDataFileInfo", "DataFileInfo", "@InFileID^" & m_FileID.ToString())
            ' Only the first row of the result is read.
            Dim dr As DataRow = dt.Rows(0)

            UIUtils.SetTextboxText(TextBoxFileName, dr, "Filename")
            UIUtils.SetTextboxText(TextBoxComment, dr, "Comment")

            ' Populate the file size information (we update this later if upload or download are in progress)
            If dr("FileSize") IsNot DBNull.Value Then
                ' A null size in the database takes the same path as zero, which shows "No data".
                UpdateFileSizeLabel(CLng(dr("FileSize")))
            Else
                UpdateFileSizeLabel(0)
            End If

            EnableControls()

        Finally
            m_IsLoading = False
        End Try
    End Sub

    Private Sub UpdateFileSizeLabel(ByVal fileSize As Long)
        ' Zero counts as no data. For example, 1234567 is shown as "File size: 1,234,567 bytes"
        ' under a culture that groups digits with commas.
        If fileSize = 0 Then
            m_CurrentFileSizeIsNull = True
            LabelFileSize.Text = "File size: No data"
        Else
            LabelFileSize.Text = String.Format("File size: {0:#,##0} bytes", fileSize)
            m_CurrentFileSizeIsNull = False
        End If
    End Sub

    Private Sub EnableControls()
        ' Download needs stored data and no transfer already running.
        ButtonStartDownload.Enabled = Not m_DownloadInProgress And Not m_UploadInProgress And Not m_CurrentFileSizeIsNull
        ButtonCancelDownload.Enabled = m_DownloadInProgress

        ' Upload needs no stored data, only that neither transfer is running.
        ButtonStartUpload.Enabled = Not m_DownloadInProgress And Not m_UploadInProgress

        ButtonCancelUpload.Enabled = m_UploadInProgress
    End Sub

    ' File transfer code 

    Private Function GetOpenedDatabaseConnection() As SqlConnection

        Dim conn As SqlConnection

        ' Reuses the single shared connection and opens it only when it is not already open. Each
        ' transfer method closes it in its Finally block.
        conn = g_AppState.DataMaster.oSQL.DBServer

        If conn.State <> ConnectionState.Open Then
            conn.Open()
        End If

        Return conn

    End Function

    Private Function CreateFileDownloadCommand(ByVal dbconn As SqlConnection, ByVal fileID As Integer) As SqlCommand

        Dim cmd As SqlCommand
        ' The command is built on the shared DBServer connection, which is the same object that
        ' GetOpenedDatabaseConnection returns.
        cmd = New SqlCommand("spUIFileDownloadByID", g_AppState.DataMaster.oSQL.DBServer)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add(New SqlParameter("ID", fileID))

        Return cmd
    End Function

    Private Function CreateWriteUpdateCommand(ByVal dbconn As SqlConnection) As SqlCommand

        Dim cmd As SqlCommand
        Dim sSql As String

        ' Update Data_files, setting FileObject data to be @Bytes, written at the current @Offset, starting at @Offset, and writing @Length bytes
        sSql = String.Format("UPDATE Data_Files SET FileObject .WRITE(@Bytes, @Offset, @Length) " & _
                                "WHERE ID={0}", m_FileID)

        cmd = New SqlCommand(sSql, dbconn)
        cmd.CommandType = CommandType.Text
        cmd.Parameters.Add("@Bytes", SqlDbType.Image)
        cmd.Parameters.Add("@Offset", SqlDbType.BigInt)
        cmd.Parameters.Add("@Length", SqlDbType.BigInt)

        Return cmd
    End Function

    ''' <summary>
    ''' Runs before an upload's chunk writes start, so that they begin from a reset column.
    ''' </summary>
    Private Sub SetDataFileZero()
        ' Clear the data file
        g_AppState.DataMaster.oSQL.DoGeneralCommand( _
            CommandType.StoredProcedure, _
            "spUISetDataFileZero", _
            "@InFileID^" & m_FileID.ToString(), _
            True, False, Nothing, False)
    End Sub


    ''' <summary>
    ''' Called when an upload is cancelled, so that the partly written content is discarded.
    ''' </summary>
    Private Sub SetDataFileNull()
        ' Clear the data file
        g_AppState.DataMaster.oSQL.DoGeneralCommand( _
            CommandType.StoredProcedure, _
            "spUISetDataFileNull", _
            "@InFileID^" & m_FileID.ToString(), _
            True, False, Nothing, False)
    End Sub

    Private Sub DownloadFile()

        Dim saveFileDialog As New SaveFileDialog()
        saveFileDialog.Title = "Download File Name"
        ' Offers the stored file name as the default name in the save dialog.
        saveFileDialog.FileName = TextBoxFileName.Text

        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            DownloadFile(saveFileDialog.FileName)
        End If

    End Sub

    Private Sub DownloadFile(ByVal fileName As String)

        ' Download the file

        Dim dbconn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim fs As FileStream = Nothing

        Dim bytes() As Byte
        Dim inByteCount As Long
        Dim offset As Long
        Dim percentComplete As Double

        Dim success As Boolean = False

        m_DownloadInProgress = True
        EnableControls()

        ButtonCancelDownload.Focus()

        Try
            dbconn = GetOpenedDatabaseConnection()

            cmd = CreateFileDownloadCommand(dbconn, m_FileID)
            ' SequentialAccess streams the column instead of buffering the whole row, so the
            ' content is read in order through GetBytes.
            dr = cmd.ExecuteReader(CommandBehavior.SequentialAccess)
            dr.Read()

            ' Receive a file!
            Dim fileSize As Long = dr.GetBytes(0, 0, Nothing, 0, 0)
            percentComplete = 0

            fs = New System.IO.FileStream(fileName, FileMode.Create, FileAccess.Write)
            ' This buffer holds FILE_TRANSFER_BUFFER_SIZE + 1 bytes.
            bytes = New [Byte](FILE_TRANSFER_BUFFER_SIZE) {}
            inByteCount = 0
            offset = 0

            ' Define the minimum/maximum/value of the progress bar
            ProgressBarDownload.Minimum = 0
            ProgressBarDownload.Value = 0
            ProgressBarDownload.Maximum = 100

            While (offset < fileSize)
                ' Lets pending UI messages run, including a cancel click, before the next chunk is
                ' read.
                Application.DoEvents()
                If m_CancelButtonClicked Then
                    Exit While
                End If

                ' GetBytes may return fewer bytes than the buffer holds on the last chunk. The
                ' offset advances by the actual count, so the loop ends exactly at fileSize.
                inByteCount = dr.GetBytes(0, offset, bytes, 0, bytes.Length)
                fs.Write(bytes, 0, CInt(inByteCount))
                fs.Flush()
                offset += inByteCount

                ' For example, with a 100000-byte file and a first read of 32161 bytes, the bar
                ' shows 32.
                percentComplete = offset / fileSize * 100
                ProgressBarDownload.Value = CInt(percentComplete)

            End While

            If m_CancelButtonClicked Then
                UIUtils.ShowMessageBox("File download cancelled.", MsgBoxStyle.OkOnly)
            Else

                ' The file is only marked as successful, and so opened, when the loop ended
                ' without a cancel.
                UIUtils.WaitForProgressBar()

                success = True

            End If

        Catch exAll As System.Exception
            ErrorHandling.UIHandleException(exAll, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Fullname, Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            ' Cleanup runs on success, on cancel and on error. It closes the connection and
            ' reader, releases the file, clears the cancel flag and resets the controls.
            If dbconn IsNot Nothing Then dbconn.Close()
            If dr IsNot Nothing Then dr.Close()

            If fs IsNot Nothing Then
                ' Flush the data, Close, and Dispose of the FileStream object
                fs.Flush()
                fs.Dispose()
                fs.Close()
            End If

            m_CancelButtonClicked = False
            m_DownloadInProgress = False

            ' Reset the progress bar
            ProgressBarDownload.Value = 0

            ' Update the enabled status of the controls
            EnableControls()
        End Try

        ' If we didn't error out, launch the file
        If success Then
            ' Opens the downloaded file with the application that Windows associates with it. This
            ' happens outside the Try, after the cleanup is done.
            Process.Start(fileName)
        End If
    End Sub

    Private Sub UploadFile()

        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Title = "Upload File Name"

        If openFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim fi As New FileInfo(openFileDialog.FileName)

        ' An empty local file is rejected before anything in the database is touched.
        If fi.Length = 0 Then
            UIUtils.ShowMessageBox("The file cannot be uploaded because it has no data.", MsgBoxStyle.Exclamation)
        Else
            ' AndAlso means the overwrite question is only asked when stored data already exists.
            ' Any answer other than Yes aborts the upload.
            If Not m_CurrentFileSizeIsNull AndAlso Not (UIUtils.ShowMessageBox("If you continue, the existing data for this file will be overwritten.  Are you sure you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes) Then Exit Sub
            UploadFile(openFileDialog.FileName, fi.Length)
        End If
    End Sub

    Private Sub UploadFile(ByVal fileName As String, ByVal fileSize As Long)

        Dim dbconn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing

        m_UploadInProgress = True
        EnableControls()

        ButtonCancelUpload.Focus()

        Try
            ' Resets the stored content before any chunk is written, so a shorter new file leaves
            ' no trailing bytes from the old one.
            SetDataFileZero()

            dbconn = GetOpenedDatabaseConnection()
            cmd = CreateWriteUpdateCommand(dbconn)
            fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            br = New BinaryReader(fs)

            Dim offset As Long = 0
            Dim bytes() As Byte
            ' ReadBytes returns a short array at the end of the file and an empty array once it is
            ' exhausted, which ends the loop.
            bytes = br.ReadBytes(FILE_TRANSFER_BUFFER_SIZE)

            Dim percentComplete As Double = 0

            While bytes.Length > 0
                Application.DoEvents()
                If m_CancelButtonClicked Then
                    Exit While
                End If

                cmd.Parameters("@Bytes").Value = bytes
                cmd.Parameters("@Offset").Value = offset
                cmd.Parameters("@Length").Value = CLng(bytes.Length)
                ' Each call writes one chunk at its byte offset. For example, a 70000-byte file is
                ' sent as 32160 bytes at 0, 32160 at 32160 and 5680 at 64320, and the bar shows 46
                ' after the first chunk.
                cmd.ExecuteScalar()

                offset += bytes.Length
                percentComplete = offset / fileSize * 100
                ProgressBarUpload.Value = CInt(percentComplete)

                bytes = br.ReadBytes(FILE_TRANSFER_BUFFER_SIZE)
            End While

            If m_CancelButtonClicked Then
                ' After a cancel the stored content is set to null, and the label is set to no
                ' data, which disables download.
                SetDataFileNull()
                UpdateFileSizeLabel(0)
                UIUtils.ShowMessageBox("File upload cancelled.", MsgBoxStyle.OkOnly)
            Else
                UIUtils.WaitForProgressBar()

                ' The uploaded file's name replaces the stored name.
                TextBoxFileName.Text = Path.GetFileName(fileName)
                ' Marked as changed just before SaveData, which saves the new name and comment,
                ' announces the change and clears the flag again.
                m_HasChanges = True
                SaveData()

                UIUtils.ShowMessageBox("File upload complete.", MsgBoxStyle.OkOnly)
            End If
        Catch exAll As System.Exception
            ErrorHandling.UIHandleException(exAll, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Fullname, Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally

            ' The same cleanup runs on success, cancel or error, so neither transfer flag stays
            ' set.
            If dbconn IsNot Nothing Then dbconn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If br IsNot Nothing Then br.Close()

            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If

            m_CancelButtonClicked = False
            m_UploadInProgress = False

            ' Reset the progress bar
            ProgressBarUpload.Value = 0

            ' Update the enabled status of the controls
            EnableControls()

        End Try
    End Sub

    ''' <summary>
    ''' Only sets the flag. The transfer loop that is running notices it after its next DoEvents
    ''' call.
    ''' </summary>
    Private Sub OnCancelButtonClicked()
        m_CancelButtonClicked = True
    End Sub

    Private Sub OnTextboxTextChanged()
        ' Programmatic loads in RefreshData do not count as user edits.
        If m_IsLoading Then Exit Sub
        m_HasChanges = True
    End Sub

    Private Sub OnFileNameTextBoxValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' A name that is empty or only whitespace fails validation. Setting e.Cancel keeps focus
        ' in the box until the name is corrected.
        If String.IsNullOrEmpty(TextBoxFileName.Text.Trim()) Then
            UIUtils.ShowMessageBox("You must enter a valid file name.", MsgBoxStyle.OkOnly)
            e.Cancel = True
        End If
    End Sub

    Private Sub ButtonStartDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonStartDownload.Click

        DownloadFile()

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancelDownload.Click

        OnCancelButtonClicked()

    End Sub

    Private Sub ButtonStartUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStartUpload.Click

        UploadFile()

    End Sub

    Private Sub ButtonCancelUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancelUpload.Click

        OnCancelButtonClicked()

    End Sub

    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFileName.TextChanged

        OnTextboxTextChanged()

    End Sub

    Private Sub TextBoxComment_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxComment.TextChanged

        OnTextboxTextChanged()

    End Sub

    Private Sub TextBoxFileName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxFileName.Validating

        OnFileNameTextBoxValidating(e)

    End Sub
End Class

Public Module UIUtils

    ''' <summary>
    ''' Build the "WHERE" string from properties of class so variables from dialog making this call
    ''' </summary>
    ''' <returns>The WHERE clause to attach to SQL statement</returns>
    ''' <remarks></remarks>
    Public Function CreateRunsUIFilter() As String
        'Create query based on filters of scenario details and runs
        If My.Settings.DB_UseHosted Then
            ' Builds, for example, "IsCompleted=1 AND IsArchive=0 AND
            ' HasScenarioDetailsData=True", since String.Format writes the Boolean as True. Only
            ' the hosted database adds the IsArchive test.
            Return String.Format("{0}={1} AND {2}={3} AND {4}={5}", _
                 "IsCompleted", 1, _
                 "IsArchive", 0, _
                 "HasScenarioDetailsData", True)
        Else
            Return String.Format("{0}={1} AND {2}={3}", _
                 "IsCompleted", 1, _
                 "HasScenarioDetailsData", True)
        End If
    End Function

    ''' <summary>
    ''' This function is used to sleep the process and allow the progress bar to update.
    ''' It should be implemented in code as many splash screens as needed are displayed.
    ''' Implemented verbatim from BDAT.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WaitForProgressBar()
        ' sleep for 1 sec (in .25 sec increments) to allow the progress bar to update.
        For x As Integer = 0 To 3
            ' Four 250 ms slices make one second in all. DoEvents between them lets the splash
            ' repaint, which one long Sleep on this UI thread would block.
            System.Threading.Thread.Sleep(250)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Sets the value of checkbox ctrl from 0 or 1 to False or True based on value from db (contained in datarow)
    ''' </summary>
    ''' <param name="cb"></param>
    ''' <param name="dr"></param>
    ''' <param name="columnName"></param>
    ''' <remarks></remarks>
    Public Sub SetCheckboxValue(ByVal cb As CheckBox, ByVal dr As DataRow, ByVal columnName As String)
        If dr(columnName) IsNot DBNull.Value Then
            ' Any nonzero value counts as checked, so a Boolean True (CInt gives -1) checks the
            ' box. A non-numeric value makes CInt throw.
            Dim isChecked As Integer = CInt(dr(columnName))
            If isChecked = 0 Then
                cb.Checked = False
            Else
                cb.Checked = True
            End If
        Else
            'assume unchecked if null
            cb.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the text of textbox ctrl to string based on value from db (column value is contained in datarow)
    ''' </summary>
    ''' <param name="tb"></param>
    ''' <param name="dr"></param>
    ''' <param name="columnName"></param>
    ''' <remarks></remarks>
    Public Sub SetTextboxText(ByVal tb As TextBox, ByVal dr As DataRow, ByVal columnName As String)
        ' A null column leaves the existing text unchanged rather than clearing it.
        If dr(columnName) IsNot DBNull.Value Then
            tb.Text = CStr(dr(columnName))
        End If
    End Sub

    ''' <summary>
    ''' Sets the text of label ctrl to string based on value from db (column value is contained in datarow)
    ''' </summary>
    ''' <param name="lb"></param>
    ''' <param name="dr"></param>
    ''' <param name="columnName"></param>
    ''' <remarks></remarks>
    Public Sub SetLabelText(ByVal lb As Label, ByVal dr As DataRow, ByVal columnName As String)
        ' As with SetTextboxText, null keeps the previous label text.
        If dr(columnName) IsNot DBNull.Value Then
            lb.Text = CStr(dr(columnName))
        End If
    End Sub

    ''' <summary>
    ''' Sets the text of label ctrl to a long format string based on value from db (column value is contained in datarow)
    ''' </summary>
    ''' <param name="lb"></param>
    ''' <param name="dr"></param>
    ''' <param name="columnName"></param>
    ''' <remarks></remarks>
    Public Sub SetLabelLongDate(ByVal lb As Label, ByVal dr As DataRow, ByVal columnName As String)
        If dr(columnName) IsNot DBNull.Value Then
            ' ToLongDateString uses the current culture's long date pattern, and CDate throws if
            ' the value is not a date.
            Dim d As Date = CDate(dr(columnName))
            lb.Text = d.ToLongDateString
        End If
    End Sub

    ''' <summary>
    ''' Place message box call in here to handle the title and reduce repetitive code  
    ''' </summary>
    ''' <param name="sMsg"></param>
    ''' <param name="mbStyle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShowMessageBox(ByVal sMsg As String, ByVal mbStyle As MsgBoxStyle) As MsgBoxResult
        ' OkOnly is zero, so Or-ing it changes nothing; the buttons and icon come from mbStyle
        ' alone.
        Return MsgBox(sMsg, mbStyle Or MsgBoxStyle.OkOnly, My.Application.Info.Title)
    End Function

End Module

''' <summary>
''' Shows the details of a caught exception in a modal window. Callers set the exception, module
''' name and method name through the properties before showing the form, and the Load handler copies
''' them into the message, source and stack text boxes. Button and link handlers pass control to
''' private methods that close the form, break into a debugger, copy the shown text to the clipboard
''' or open the support address from resources. Closing, copying and opening the link each swallow
''' their own exceptions, so reporting one error does not raise another.
''' </summary>
Public Class ErrorDialog
    Private m_Exception As Exception = Nothing
    Private m_sModuleName As String = Nothing
    Private m_sMethodName As String = Nothing

    Public Sub New()
        InitializeComponent()
        Me.Text = My.Resources.S_UI_APPNAME_LONG
        ' The short application name fills the format placeholder in the resource text, and the
        ' window title comes from resources too.
        txtUEMsg.Text = String.Format(My.Resources.S_UI_ERRORDIALOG_TEXT, My.Resources.S_UI_APPNAME_SHORT)
        SupportLink.Text = My.Resources.S_UI_APPNAME_SHORT + " Support"
    End Sub

    Private Sub OnOkButtonClicked()
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OnErrorDialogLoad()
        ' With no exception assigned, the text boxes keep their designer defaults, and the module
        ' and method names are not shown either.
        If m_Exception Is Nothing Then
            Return
        End If

        Try
            Dim sMessage As String = m_Exception.Message
            Dim sStackTrace As String = m_Exception.StackTrace
            ' Null parts are replaced with angle-bracket placeholders so every box shows text. The
            ' two name fields are overwritten here, so ModuleName and MethodName return the
            ' placeholders after the form loads.
            If sMessage Is Nothing Then sMessage = "<Message>"
            If sStackTrace Is Nothing Then sStackTrace = "<Stack>"
            If m_sModuleName Is Nothing Then m_sModuleName = "<Module Name>"
            If m_sMethodName Is Nothing Then m_sMethodName = "<Method Name>"
            txtMessage.Text = sMessage
            ' For example, module "Main" and method "Save" give "Module Name: Main --> Method
            ' Name: Save".
            txtSource.Text = "Module Name: " + m_sModuleName + " --> Method Name: " + m_sMethodName
            txtStack.Text = sStackTrace
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnDebugButtonClicked()
        ' Pauses execution here in an attached debugger so the state behind the reported error can
        ' be inspected.
        System.Diagnostics.Debugger.Break()
    End Sub

    Private Sub OnCopyButtonClicked()
        Try
            ' Chr(13) & Chr(10) is a CRLF, and each heading is followed by a blank line. The text
            ' is read back from the boxes, so it copies exactly what is shown, placeholders
            ' included.
            Dim s As String = "Message: " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
            txtMessage.Text & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
            "Source: " & txtSource.Text & _
            Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Stack Trace: " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
            txtStack.Text
            ' Passing True keeps the copied text on the clipboard after the application exits.
            Clipboard.SetDataObject(s, True)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnSupportLinkButtonClicked()
        Try
            ' Process.Start with an address opens it in the system's default handler.
            Process.Start(My.Resources.S_SUPPORT_URL)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOkButtonClicked()
    End Sub

    Private Sub ErrorDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OnErrorDialogLoad()
    End Sub

    Private Sub btnDebug_Click(sender As Object, e As EventArgs) Handles btnDebug.Click
        OnDebugButtonClicked()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        OnCopyButtonClicked()
    End Sub

    Private Sub SupportLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles SupportLink.LinkClicked
        OnSupportLinkButtonClicked()
    End Sub

    ''' <summary>
    ''' Only the setter feeds the dialog; it must be assigned before the form loads for the details
    ''' to appear.
    ''' </summary>
    Public Property TheException As Exception
        Get
            Return Nothing
        End Get
        Set(value As Exception)
            m_Exception = value
        End Set
    End Property

    Public Property ModuleName() As String
        Get
            Return m_sModuleName
        End Get
        Set(ByVal Value As String)
            m_sModuleName = Value
        End Set
    End Property

    Public Property MethodName() As String
        Get
            Return m_sMethodName
        End Get
        Set(ByVal Value As String)
            m_sMethodName = Value
        End Set
    End Property

End Class

' Tracks whether the user has edited the abstract fields, and stops focus leaving the abstract
' text box while it holds only whitespace. The TextChanged handlers for the title, abstract,
' keywords, study purpose and findings boxes, and the draft check box's CheckedChanged handler,
' all call one shared method. That method sets HasChanges unless IsLoading is true. A caller
' filling the fields from stored data should set IsLoading around that fill, so that its own edits
' don't mark the control as changed.
#Region "Directives"
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Public Class MetaDataAbstractControl

    Private m_IsLoading As Boolean = False
    Private m_HasChanges As Boolean = False

#Region "Properties"
    Public Property IsLoading As Boolean
        Get
            Return m_IsLoading
        End Get
        Set(value As Boolean)
            m_IsLoading = value
        End Set
    End Property

    Public Property HasChanges As Boolean
        Get
            Return m_HasChanges
        End Get
        Set(value As Boolean)
            m_HasChanges = value
        End Set
    End Property
#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "TextBox Validation"
    Private Sub OnAbstractAbstractTextboxValidating(ByVal e As System.ComponentModel.CancelEventArgs)

        Dim sTmp As String = TextBoxAbstractAbstract.Text.Trim()
        ' Trimming first means a value of only spaces counts as empty, so "   " becomes "" and is
        ' rejected like a blank box.
        If String.IsNullOrEmpty(sTmp) = True Then
            UIUtils.ShowMessageBox("You must enter some text for the abstract.", MsgBoxStyle.OkOnly)
            ' Cancelling the Validating event keeps focus in the abstract box until some non-blank
            ' text is entered.
            e.Cancel = True
        End If

    End Sub
#End Region

#Region "Child Control Data Changed Generic Handler"
    Private Sub OnChildControlDataChanged()
        ' This line only ever sets the flag to true, so once an edit is recorded it stays until a
        ' caller sets HasChanges back to False.
        If m_IsLoading = False Then m_HasChanges = True
    End Sub
#End Region

#Region "Validation Handlers"
    Private Sub TextBoxAbstractAbstract_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxAbstractAbstract.Validating
        OnAbstractAbstractTextboxValidating(e)
    End Sub
#End Region

#Region "Textbox Changed Event Handlers"
    Private Sub TextBoxAbstractTitle_TextChanged(sender As Object, e As EventArgs) Handles TextBoxAbstractTitle.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub TextBoxAbstractAbstract_TextChanged(sender As Object, e As EventArgs) Handles TextBoxAbstractAbstract.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub TextBoxAbstractKeywords_TextChanged(sender As Object, e As EventArgs) Handles TextBoxAbstractKeywords.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub TextBoxAbstractStudyPurpose_TextChanged(sender As Object, e As EventArgs) Handles TextBoxAbstractStudyPurpose.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub TextBoxAbstractStudyFindings_TextChanged(sender As Object, e As EventArgs) Handles TextBoxAbstractStudyFindings.TextChanged
        OnChildControlDataChanged()
    End Sub

    Private Sub CheckBoxAbstractIsDraft_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAbstractIsDraft.CheckedChanged
        OnChildControlDataChanged()
    End Sub
#End Region

End Class

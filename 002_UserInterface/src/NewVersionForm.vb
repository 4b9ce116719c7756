''' <summary>
''' Shown at startup when the database and this program don't fit together. ErrorMessage says
''' why; DownloadNewVersion is True when the user chose to download the newer program.
''' </summary>
Public Class NewVersionForm

    Private m_bDownloadNewVersion As Boolean = False

    Public Property ErrorMessage() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public ReadOnly Property DownloadNewVersion() As Boolean
        Get
            Return m_bDownloadNewVersion
        End Get
    End Property

    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        m_bDownloadNewVersion = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

''' <summary>
''' Exception raised when loading an EFT document fails, carrying a ShowMessage flag, true on
''' construction, that callers can clear or check.
''' </summary>
Friend Class EFTDocumentLoadException
    Inherits Exception

    Private m_bShowMessage As Boolean

    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage)
        m_bShowMessage = True
    End Sub

    Public Property ShowMessage() As Boolean
        Get
            Return m_bShowMessage
        End Get
        Set(ByVal value As Boolean)
            m_bShowMessage = value
        End Set
    End Property

End Class

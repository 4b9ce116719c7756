' Menu entries for viewer windows: an item that displays its caption text while carrying a
' separate viewer name, and a plain separator type.
Option Strict On

Friend Class ViewerWindowMenuItem
    Inherits ToolStripMenuItem

    Private m_sViewerName As String

    Public Sub New(ByVal sViewerName As String, ByVal sText As String)

        Me.Text = sText
        m_sViewerName = sViewerName

    End Sub

    ''' <summary>
    ''' Returns the name passed to the constructor, which is kept apart from the caption shown in
    ''' Text.
    ''' </summary>
    Public ReadOnly Property ViewerName() As String
        Get
            Return m_sViewerName
        End Get
    End Property

End Class


Friend Class ViewerWindowMenuSeparator
    Inherits ToolStripSeparator

    Public Sub New()

    End Sub

End Class

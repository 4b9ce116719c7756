''' <summary>
''' Pairs an integer ID with a name, and ToString returns only the name for display.
''' </summary>
Public Class MMComboItem
    Public m_nID As Integer
    Public m_sName As String

    Public Sub New(nMMID As Integer, sName As String)
        m_nID = nMMID
        m_sName = sName
    End Sub

    Public Overrides Function ToString() As String
        Return m_sName
    End Function

End Class

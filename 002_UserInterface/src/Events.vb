''' <summary>
''' Event arguments that carry a reference form, one class for viewer forms and one for spatial
''' report forms, each exposing the form given to its constructor.
''' </summary>
Public Class SynchronizeViewersEventArgs
    Inherits System.EventArgs

    Private m_ReferenceForm As EFTViewerForm

    Public Sub New(ByVal ReferenceForm As EFTViewerForm)
        Me.m_ReferenceForm = ReferenceForm
    End Sub

    Public ReadOnly Property ReferenceForm() As EFTViewerForm
        Get
            Return Me.m_ReferenceForm
        End Get
    End Property
End Class

Public Class SynchronizeSpatialReportsEventArgs
    Inherits System.EventArgs

    Private m_ReferenceForm As SpatialReportForm

    Public Sub New(ByVal ReferenceForm As SpatialReportForm)
        Me.m_ReferenceForm = ReferenceForm
    End Sub

    Public ReadOnly Property ReferenceForm() As SpatialReportForm
        Get
            Return Me.m_ReferenceForm
        End Get
    End Property
End Class

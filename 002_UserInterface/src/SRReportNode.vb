''' <summary>
''' Checkable leaf node for one report. It carries the report ID, report type, indicator ID and
''' description, which the tree views use to match the node against the document's selections.
''' </summary>
Public Class SRReportNode
    Inherits CheckboxTreeNode

    Public Sub New(ByVal reportDisplayName As String, ByVal reportDescription As String, ByVal indicatorID As Integer, ByVal reportID As Integer, ByVal reportType As InternalGlobals.XLReportType)
        ' The indicator ID is also passed as the base constructor's last argument, together with a
        ' fixed "ReportNode" key.
        MyBase.New("ReportNode", reportDisplayName, Nothing, indicatorID)
        m_ReportID = reportID
        m_ReportType = reportType
        m_IndicatorID = indicatorID
        m_Description = reportDescription

        SetImagesByKey("ReportSeparatorImageKey")
    End Sub

    ' indicator ID; ignore if this is a diagnostic report.
    Public ReadOnly Property IndicatorID As Integer
        Get
            Return Me.m_IndicatorID
        End Get
    End Property
    Private ReadOnly m_IndicatorID As Integer

    Public ReadOnly Property ReportID As Integer
        Get
            Return Me.m_ReportID
        End Get
    End Property
    Private ReadOnly m_ReportID As Integer

    Public ReadOnly Property ReportType As InternalGlobals.XLReportType
        Get
            Return m_ReportType
        End Get
    End Property
    Private ReadOnly m_ReportType As InternalGlobals.XLReportType

    ''' <summary>
    ''' Nothing when the report row's description was null.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            Return m_Description
        End Get
    End Property

    Private m_Description As String

End Class

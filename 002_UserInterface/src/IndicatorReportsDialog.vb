''' <summary>
''' Lists the reports available for one indicator with a check box each, ticked where the
''' document has the report selected. OK stores the ticks in the document.
''' </summary>
Public Class IndicatorReportsDialog

    ''' <summary>
    ''' Set by Initialize and read by AddReport and the OK handler, so Initialize must come before
    ''' any AddReport.
    ''' </summary>
    Private m_Document As EFTDocument

    ''' <summary>One listed report.</summary>
    Private Class ReportItem
        Public ReportID As Integer
        Public ReportType As XLReportType
        Public IndicatorID As Integer
    End Class

    Public Sub Initialize(ByVal Document As EFTDocument)
        m_Document = Document
        ListViewReports.Items.Clear()
    End Sub

    Public Sub AddReport(ByVal nReportID As Integer, ByVal ReportType As XLReportType, ByVal nPMID As Integer, ByVal sPMName As String, ByVal sReportName As String)
        Dim item As New ListViewItem(sReportName)
        item.SubItems.Add(g_AppState.GetReportTypeName(ReportType))
        item.SubItems.Add(sPMName)
        ' The tag keeps the three keys the OK handler needs to look up and store each row's tick.
        item.Tag = New ReportItem With {.ReportID = nReportID, .ReportType = ReportType, .IndicatorID = nPMID}
        ' The box starts at the document's current selection, which lets OK tell which ticks the
        ' user changed.
        item.Checked = m_Document.IsReportSelected(ReportType, nPMID, nReportID)
        ListViewReports.Items.Add(item)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        For Each item As ListViewItem In ListViewReports.Items
            Dim ri As ReportItem = CType(item.Tag, ReportItem)
            ' Only a tick that now differs is written, so HasChanges becomes True only when some
            ' selection actually changed.
            If m_Document.IsReportSelected(ri.ReportType, ri.IndicatorID, ri.ReportID) <> item.Checked Then
                m_Document.SetReportSelected(ri.ReportType, ri.IndicatorID, ri.ReportID, item.Checked)
                m_Document.HasChanges = True
            End If
        Next
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

' Keeps one saved workspace: a list of output viewers, a set of selected Excel reports, the file
' name, and flags for unsaved changes and load problems. Load parses the XML file and checks the
' header version. It then finds the content, viewers and reports sections, rebuilds one viewer per
' viewer element through CreateViewer, and adds the stored report keys. Save writes the same
' structure back: a header with the running application's version, then the viewers, then the
' report keys. Report selections live only as string keys built by MakeReportHash, and these keys
' are written as one comma-delimited element. Every viewer gets its own copies of the
' application's runs, indicators, years and base data tables, so selections made in one viewer
' never touch another.
#Region "Imports"

Imports RunController.ChartManager
Imports DataMaster.DataManager
Imports DataMaster.DBUtils
Imports DataMaster.RangeFilter
Imports RunController.ScenarioRun
Imports DataMaster.XL_Manager
Imports System.Math
Imports System.Runtime.CompilerServices
Imports System.Text


#End Region

Public Class EFTDocument
#Region "Declarations"

    ''' <summary>
    ''' Set only after a successful Load or Save and cleared by Close; the parameterless Save writes
    ''' to whatever name this holds.
    ''' </summary>
    Private m_sFileName As String
    ''' <summary>
    ''' The document owns its viewers; GetViewer matches names case-sensitively while
    ''' ViewerNameExists ignores case.
    ''' </summary>
    Private m_lstViewers As New List(Of EFTViewer)
    ''' <summary>
    ''' Used as a set of keys from MakeReportHash: the value is always True, so a key being present
    ''' is what marks a report as selected.
    ''' </summary>
    Private m_dictReportSelections As New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Cleared by a successful Save; Load sets it to the load-error flag instead of simply clearing
    ''' it.
    ''' </summary>
    Private m_bHasChanges As Boolean = False
    Private m_CurrentXLReportsCategory As XLReportCategory = XLReportCategory.Species
    ''' <summary>
    ''' Raised by ValidateXMLDocument when the file's version differs from the application's.
    ''' </summary>
    Private m_bHasLoadErrors As Boolean = False

#End Region

#Region "XML Markers"

    Private Const EFT_DOCUMENT_ROOT As String = "EFTDocument"
    Private Const EFT_DOCUMENT_HEADER_SECTION As String = "EFTHeader"
    Private Const EFT_DOCUMENT_VERSION_ELEMENT As String = "EFTVersion"
    Private Const EFT_DOCUMENT_CONTENT_SECTION As String = "EFTContent"
    Private Const EFT_DOCUMENT_VIEWERS_SECTION As String = "EFTViewers"
    Private Const EFT_DOCUMENT_REPORTS_SECTION As String = "EFTReports"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT As String = "EFTViewer"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_NAME As String = "EFTViewerName"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_RESTORE_BOUNDS As String = "EFTViewerRestoreBounds"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_MINIMIZED As String = "EFTViewerMinimized"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_X As String = "EFTViewerBoundsX"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_Y As String = "EFTViewerBoundsY"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_WIDTH As String = "EFTViewerBoundsWidth"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_HEIGHT As String = "EFTViewerBoundsHeight"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_RUNS As String = "EFTRuns"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_INDICATORS As String = "EFTIndicators"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_YEARS As String = "EFTYears"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_VIEWERMODE As String = "EFTViewMode"
    Private Const EFT_DOCUMENT_VIEWER_ELEMENT_ZOOM As String = "EFTViewerZoom"
    Private Const EFT_DOCUMENT_VIEWERMODE_KEYWORD_CRITERIA As String = "Criteria"
    Private Const EFT_DOCUMENT_VIEWERMODE_KEYWORD_ANNUAL As String = "Annual"
    Private Const EFT_DOCUMENT_VIEWERMODE_KEYWORD_ROLLUP As String = "Rollup"

    Private Const EFT_DOCUMENT_REPORT_ELEMENT_SELECTED_REPORTS As String = "EFTSelectedReports"


#End Region

#Region "Properties"

    Public Property HasChanges() As Boolean
        Get
            Return m_bHasChanges
        End Get
        Set(ByVal Value As Boolean)
            m_bHasChanges = Value
        End Set
    End Property

    Public Property HasLoadErrors() As Boolean
        Get
            Return m_bHasLoadErrors
        End Get
        Set(ByVal Value As Boolean)
            m_bHasLoadErrors = Value
        End Set
    End Property

    Public Property CurrentXLReportsCategory() As XLReportCategory
        Get
            Return m_CurrentXLReportsCategory
        End Get
        Set(ByVal Value As XLReportCategory)
            m_CurrentXLReportsCategory = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_sFileName
        End Get
        Set(ByVal value As String)
            m_sFileName = value
        End Set
    End Property

    Public ReadOnly Property Viewers() As List(Of EFTViewer)
        Get
            Return m_lstViewers
        End Get
    End Property

#End Region

#Region "Open/Close"

    ''' <summary>
    ''' Returns True only when parsing, validation and rebuilding all finish. A load exception shows
    ''' its message only when ShowMessage is set, so a declined version prompt ends silently. Any
    ''' other exception goes to UIHandleException, and False is returned.
    ''' </summary>
    Public Function Load(ByVal sFileName As String) As Boolean

        Try

            g_AppState.SetWaitState(True)

            ReadXMLDocument(sFileName)

            m_sFileName = sFileName
            ' A file accepted despite a version mismatch counts as changed; saving it rewrites the
            ' header with the current application version.
            HasChanges = HasLoadErrors

            Return True

        Catch ex As EFTDocumentLoadException
            If ex.ShowMessage Then
                UIUtils.ShowMessageBox(ex.Message, MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception
            UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)

        Finally
            ' Runs on every path, including the early Return True, so the wait state is never left
            ' on.
            g_AppState.SetWaitState(False)

        End Try

        Return False

    End Function

        ''' <summary>
        ''' Writes to the file name from the last successful Load or Save.
        ''' </summary>
        Public Function Save() As Boolean
                Return Save(m_sFileName)
        End Function

    Public Function Save(ByVal sFileName As String) As Boolean

        Try

            g_AppState.SetWaitState(True)

            WriteXMLDocument(sFileName)

            ' The name and the change flag are updated only after the whole file is written; a
            ' thrown write leaves both as they were.
            m_sFileName = sFileName
            HasChanges = False

            Return True

        Catch ex As Exception
            UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, False)

        Finally
            g_AppState.SetWaitState(False)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Closes each viewer's form, then empties the list and forgets the file name.
    ''' SystemClosingViewers stays raised only while the forms are being closed.
    ''' </summary>
    Public Sub Close()

        'close all viewers
        g_AppState.SystemClosingViewers = True

        ' Each form's event handlers are removed before the form closes.
        For Each viewer As EFTViewer In m_lstViewers
            viewer.ViewerForm.RemoveEventHandlers()
            viewer.ViewerForm.Close()
        Next

        ' Lowered before the list is cleared, so the flag never stays set after Close returns.
        g_AppState.SystemClosingViewers = False

        'remove all viewers
        m_lstViewers.Clear()

        'clear the file name.
        FileName = Nothing

    End Sub

#End Region

#Region "Report Management"

  Public Sub ClearSelectedReports()
    ' Drops every selection at once; selections are otherwise only added or removed one key at a
    ' time.
    m_dictReportSelections.Clear()
  End Sub

  Public Sub SetReportSelected(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer, ByVal nReportID As Integer, ByVal bSelected As Boolean)
    ' The same key format is used for storing, testing and saving a selection, so all of them must
    ' go through MakeReportHash.
    Dim sReportHash As String = MakeReportHash(ReportType, nIndicatorID, nReportID)
      SetReportSelected(sReportHash, bSelected)
  End Sub

  ''' <summary>
  ''' Idempotent in both directions: selecting a key that is already present, or deselecting one
  ''' that is absent, does nothing. The ContainsKey guard matters because Dictionary.Add throws on a
  ''' duplicate key, and keys read from a file may repeat.
  ''' </summary>
  Public Sub SetReportSelected(ByVal sReportHash As String, ByVal bSelected As Boolean)

    If bSelected = True Then
      If m_dictReportSelections.ContainsKey(sReportHash) = False Then
        m_dictReportSelections.Add(sReportHash, True)
      End If
    Else
      If m_dictReportSelections.ContainsKey(sReportHash) = True Then
        m_dictReportSelections.Remove(sReportHash)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Is True only if the exact type, indicator and report triple was selected; the same report ID
  ''' under another type or indicator does not count.
  ''' </summary>
  Public Function IsReportSelected(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer, ByVal nReportID As Integer) As Boolean
    Dim sReportHash As String = MakeReportHash(ReportType, nIndicatorID, nReportID)
    Return m_dictReportSelections.ContainsKey(sReportHash)
  End Function

  ''' <summary>
  ''' Returns True at the first selected report found. Indicator reports are checked under
  ''' nIndicatorID. Diagnostic reports are checked under INDICATOR_NOT_APPLICABLE, because they are
  ''' keyed without an indicator. If the list holds AnnualIndicator, both annual diagnostic types
  ''' are checked; otherwise only RollupDiagnostic is, and that includes an empty list.
  ''' </summary>
  Public Function AnyReportsSelected(ByVal ReportTypes As List(Of XLReportType), ByVal nIndicatorID As Integer, ByVal nRunTypeID As Integer) As Boolean

    Dim lstDiagnosticReportTypes As New List(Of XLReportType)
    If ReportTypes.Contains(XLReportType.AnnualIndicator) Then
      lstDiagnosticReportTypes.Add(XLReportType.AnnualDiagnostic)
      lstDiagnosticReportTypes.Add(XLReportType.AnnualDiagnosticSpatial)
    Else
      lstDiagnosticReportTypes.Add(XLReportType.RollupDiagnostic)
    End If

    'check for selected indicator reports
    For Each ReportType As XLReportType In ReportTypes
            ' Only reports currently available for this type and indicator are tested, so a stored
            ' key for a report that is no longer offered is ignored here.
            For Each row As DataRow In g_AppState.GetAvailableIndicatorReports(ReportType, nIndicatorID)
                Dim nReportID As Integer = CInt(row.Item("XLReportID"))
                If Me.IsReportSelected(ReportType, nIndicatorID, nReportID) Then
                    Return True
                End If
            Next
     Next

    'check for selected diagnostic reports
        For Each row As DataRow In g_AppState.GetAvailableDiagnosticReports(lstDiagnosticReportTypes, nRunTypeID)
            Dim nReportID As Integer = CInt(row.Item("XLReportID"))
            ' The rows' own type column is not read; each available diagnostic report ID is tried
            ' against every diagnostic type in the list.
            For Each ReportType As XLReportType In lstDiagnosticReportTypes
                If Me.IsReportSelected(ReportType, INDICATOR_NOT_APPLICABLE, nReportID) Then
                    Return True
                End If
            Next
        Next

    'no reports selected
    Return False

  End Function

  ''' <summary>
  ''' Opens the selection dialog only when AnyReportsSelected finds nothing for these types,
  ''' indicator and run type.
  ''' </summary>
  Public Sub EnsureReportsSelected(ByVal ReportTypes As List(Of XLReportType), ByVal nIndicatorID As Integer, ByVal nRunTypeID As Integer)
    If Me.AnyReportsSelected(ReportTypes, nIndicatorID, nRunTypeID) = False Then
      Me.SelectReportsForIndicator(ReportTypes, nIndicatorID, nRunTypeID)
    End If

  End Sub

  ' Description: Lets the user select the reports available for an indicator
  ' Arguments:
  ' ReportTypes: Types of report, nIndicatorID: ID of indicator, nRunTypeID: ID of the run type
  ' Returns: Nothing ()
  Public Sub SelectReportsForIndicator(ByVal ReportTypes As List(Of XLReportType), ByVal nIndicatorID As Integer, ByVal nRunTypeID As Integer)

    'check that reports exist
    Dim bReportsAvailable As Boolean = False
    ' Availability is checked for indicator reports only, and one available type is enough to go
    ' on to the dialog.
    For Each ReportType As XLReportType In ReportTypes
      If g_AppState.IndicatorReportsAvailable(ReportType, nIndicatorID) = True Then
        bReportsAvailable = True
        Exit For
      End If
    Next

    If bReportsAvailable = False Then
      'no reports available, simply give the user a message.
            Dim sMessage As String = ""
            ' Joins the quoted type names with " or "; for two types named A and B the text
            ' becomes 'A' or 'B', which then fills the resource format string.
            For iCurrentReport As Integer = 0 To ReportTypes.Count - 1
                Dim sReportType As String = g_AppState.GetReportTypeName(ReportTypes(iCurrentReport))
                If iCurrentReport > 0 Then
                    sMessage &= " or "
                End If
                sMessage &= "'" & sReportType & "'"
            Next
            sMessage = String.Format(My.Resources.S_UI_NO_REPORTS_FOR_INDICATOR, sMessage)

            UIUtils.ShowMessageBox(sMessage, MsgBoxStyle.OkOnly)

            ' Listeners are notified even when no dialog was shown, matching the end of the normal
            ' path.
            g_AppState.BroadcastReportSelectionsChanged()

            Exit Sub
    End If

    'show dialog for selecting a report
    Dim XLReportDlg As New IndicatorReportsDialog
    ' One dialog receives the rows from every requested report type for this indicator.
    XLReportDlg.Initialize(Me)

        For Each ReportType As XLReportType In ReportTypes
            For Each row As DataRow In g_AppState.GetAvailableIndicatorReports(ReportType, nIndicatorID)
                Dim nReportID As Integer = CInt(row.Item("XLReportID"))
                Dim nPMID As Integer = CInt(row.Item("IndicatorID"))
                Dim sPMName As String = CStr(row.Item("IndicatorName"))
                Dim sReportName As String = CStr(row.Item("XLReportName"))
                XLReportDlg.AddReport(nReportID, ReportType, nPMID, sPMName, sReportName)
            Next
        Next

    XLReportDlg.ShowDialog(g_AppState.MainWindow)
    ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
    ' explicitly.
    XLReportDlg.Dispose()

    g_AppState.BroadcastReportSelectionsChanged()

  End Sub

    ' Description: Puts together a hashstring of ReportType, PMID and nReportID
    ' Arguments: ReportType: Keeps track of report, PMID: ID of indicator, nReportID: ID of report
    Private Function MakeReportHash(ByVal ReportType As XLReportType, ByVal nPMID As Integer, ByVal nReportID As Integer) As String
        ' The letter tags separate the fields, so ambiguous pairs cannot collide: type value 2,
        ' indicator 5, report 12 gives "T2P5R12", and indicator 51 with report 2 gives "T2P51R2".
        ' The key contains no comma, which lets the saved comma-delimited list split back into the
        ' same keys.
        Return "T" & CStr(CInt(ReportType)) & _
        "P" & nPMID.ToString & _
        "R" & nReportID.ToString
    End Function

#End Region

#Region "Viewer Management"

    ''' <summary>
    ''' Gives each viewer its own tables: ToTable and Copy detach them from the shared application
    ''' tables, so selection flags set in one viewer stay local to it. The viewer is added to the
    ''' list before it is returned, and the loader relies on this.
    ''' </summary>
    Public Function CreateViewer() As EFTViewer
    ' Description: Creates the viewer for the document, filtering and sorting the runs and indicators tables

    Dim filter As String = UIUtils.CreateRunsUIFilter()
    Dim sort As String = "EcoRegionSortOrder, ScenarioName"
    Dim vw As DataView = New DataView(g_AppState.Runs, filter, sort, DataViewRowState.CurrentRows)

        ' Produces the filter "IsFocalSpeciesPM=1 AND HasScenarioDetailsData=True".
        Dim sPMFilter As String = String.Format("{0}={1} AND {2}={3}", "IsFocalSpeciesPM", 1, "HasScenarioDetailsData", True)

    Dim sSort As String = "EcoRegionSortOrder, IndicatorSortOrder"
        Dim vwIndicators As DataView = New DataView(g_AppState.Indicators, sPMFilter, sSort, DataViewRowState.CurrentRows)


        ' The name is chosen before this viewer joins the list, so it only has to differ from the
        ' existing viewers.
        Dim sCriteriaViewerName As String = GetNewViewerName()
        'create the criteria viewer
        Dim dtRuns As DataTable = vw.ToTable
    Dim dtIndicators As DataTable = vwIndicators.ToTable
    Dim dtYears As DataTable = g_AppState.Years.Copy

    ' The base annual data is copied as well, so each viewer holds its own instance.
    Dim dtBaseAnnualData As DataTable = g_AppState.BaseAnnualData.Copy

    Dim criteriaViewer As New EFTViewer(sCriteriaViewerName, dtRuns, dtIndicators, dtYears, dtBaseAnnualData, Me)

        Viewers.Add(criteriaViewer)

        Return criteriaViewer

    End Function

    ''' <summary>
    ''' Removes the first viewer with the same name. It exits straight after Remove, because
    ''' changing a List during For Each would make the next iteration throw.
    ''' </summary>
    Public Sub DestroyViewer(ByVal Viewer As EFTViewer)

        For Each CurrentViewer As EFTViewer In m_lstViewers
            If CurrentViewer.Name = Viewer.Name Then
                m_lstViewers.Remove(CurrentViewer)
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses an exact, case-sensitive match and returns Nothing when no viewer has the name.
    ''' </summary>
    Public Function GetViewer(ByVal sViewerName As String) As EFTViewer
        For Each viewer As EFTViewer In m_lstViewers
            If viewer.Name = sViewerName Then
                Return viewer
            End If
        Next
        Return Nothing
  End Function

  Public Function GetViewerForm(ByVal sViewerName As String) As EFTViewerForm
        ' Depends on the name existing; GetViewer returns Nothing otherwise.
        Return GetViewer(sViewerName).ViewerForm
  End Function

  Public Function ViewerNameExists(ByVal sViewerName As String) As Boolean
        For Each viewer As EFTViewer In m_lstViewers
            ' Ignores case, so "Viewer - 1" and "viewer - 1" count as the same name.
            If String.Compare(viewer.Name, sViewerName, True) = 0 Then
                Return True
            End If
        Next
        Return False
  End Function

  ''' <summary>
  ''' Returns the smallest positive number whose name is free; if viewers 1 and 3 exist, it picks 2.
  ''' </summary>
  Private Function GetNewViewerName() As String

    Dim nViewerNum As Integer = 1
    Dim sViewerName As String = Me.FormatViewerName(nViewerNum)
    While Me.ViewerNameExists(sViewerName)
      nViewerNum += 1
      sViewerName = Me.FormatViewerName(nViewerNum)
    End While

    Return sViewerName

  End Function

  Private Function FormatViewerName(ByVal nViewerNum As Integer) As String
    ' Produces the resource title, a space-dash-space separator, then the number.
    Return My.Resources.S_UI_OUTPUTVIEWER_BASE_TITLE & " - " & nViewerNum.ToString
  End Function

#End Region

#Region "XML"

  ''' <summary>
  ''' Setting XmlResolver to Nothing stops external resources referenced by the file from being
  ''' fetched during parsing. Validation runs before LoadFromXML, so a declined version prompt
  ''' returns before any viewer is created.
  ''' </summary>
  Private Sub ReadXMLDocument(ByVal sFileName As String)

    Dim Doc As New Xml.XmlDocument
    Doc.XmlResolver = Nothing

    'load the doc
    Doc.Load(sFileName)

    'validate it
    Me.ValidateXMLDocument(Doc)

    'load the doc
    Me.LoadFromXML(Doc)

  End Sub

  ''' <summary>
  ''' The writer creates the file first. If a section write throws, the Finally still releases the
  ''' file, but the file may hold only part of the document.
  ''' </summary>
  Private Sub WriteXMLDocument(ByVal sFileName As String)

    'begin
    Dim Writer As Xml.XmlTextWriter = BeginWriteXMLDocument(sFileName)


    Try
      'header
      WriteDocumentXMLHeader(Writer)

      'content
      WriteDocumentXMLContents(Writer)

      'end
      EndWriteXMLDocument(Writer)
    Finally
      Writer.Close()
    End Try

  End Sub

  Private Sub ValidateXMLDocument(ByVal Doc As Xml.XmlDocument)

    'find the header node
    Dim HeaderNode As Xml.XmlNode = FindHeaderXMLNode(Doc)

    'inspect the version
    Dim VersionNode As Xml.XmlNode = FindVersionXMLNode(HeaderNode)
    If VersionNode.InnerText <> My.Application.Info.Version.ToString Then

      HasLoadErrors = True
      Dim sMessage As String = String.Format("The document version '{0}' does not match the application version '{1}'.  Are you sure you want to continue?", VersionNode.InnerText, My.Application.Info.Version.ToString)
      ' Answering No throws a load exception with ShowMessage off, which Load catches without
      ' showing a second message.
      If UIUtils.ShowMessageBox(sMessage, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
        'note the exception contains NULL
        Dim ex As New EFTDocumentLoadException(Nothing)
        ex.ShowMessage = False
        Throw ex
      End If
    End If

  End Sub

  ''' <summary>
  ''' Searches only the direct children of the root and returns the first one with the right name;
  ''' the root element's own name is not checked.
  ''' </summary>
  Private Function FindHeaderXMLNode(ByVal doc As Xml.XmlDocument) As Xml.XmlNode

    'find the appropriate node
    Dim root As Xml.XmlElement
    root = doc.DocumentElement
    For Each node As Xml.XmlNode In root.ChildNodes
      If node.Name = EFT_DOCUMENT_HEADER_SECTION Then
        Return node
      End If
    Next

    'not found
    Throw New EFTDocumentLoadException("Cannot find header section.  Document Invalid.")

  End Function

  ''' <summary>
  ''' Same first-match search, one level below the header.
  ''' </summary>
  Private Function FindVersionXMLNode(ByVal HeaderNode As Xml.XmlNode) As Xml.XmlNode

    'find the appropriate node
    For Each node As Xml.XmlNode In HeaderNode.ChildNodes
      If node.Name = EFT_DOCUMENT_VERSION_ELEMENT Then
        Return node
      End If
    Next

    'not found
    Throw New EFTDocumentLoadException("Cannot find version section.  Document Invalid.")

  End Function


  ''' <summary>
  ''' Looks only among the content section's direct children; a missing section aborts the load.
  ''' </summary>
  Private Function FindViewersXMLNode(ByVal ContentNode As Xml.XmlNode) As Xml.XmlNode

    'find the appropriate node
    For Each node As Xml.XmlNode In ContentNode.ChildNodes
      If node.Name = EFT_DOCUMENT_VIEWERS_SECTION Then
        Return node
      End If
    Next

    'not found
    Throw New EFTDocumentLoadException("Cannot find viewers section.  Document Invalid.")

  End Function

  ''' <summary>
  ''' Required even when no reports are selected, because XMLWriteReports always writes this
  ''' section.
  ''' </summary>
  Private Function FindReportsXMLNode(ByVal ContentNode As Xml.XmlNode) As Xml.XmlNode

    'find the appropriate node
    For Each node As Xml.XmlNode In ContentNode.ChildNodes
      If node.Name = EFT_DOCUMENT_REPORTS_SECTION Then
        Return node
      End If
    Next

    'not found
    Throw New EFTDocumentLoadException("Cannot find reports section.  Document Invalid.")

  End Function

  ''' <summary>
  ''' Like the header search, this looks only at the root's direct children.
  ''' </summary>
  Private Function FindContentXMLNode(ByVal doc As Xml.XmlDocument) As Xml.XmlNode

    'find the appropriate node
    Dim root As Xml.XmlElement
    root = doc.DocumentElement
    For Each node As Xml.XmlNode In root.ChildNodes
      If node.Name = EFT_DOCUMENT_CONTENT_SECTION Then
        Return node
      End If
    Next

    'not found
    Throw New EFTDocumentLoadException("Cannot find content section.  Document Invalid.")

  End Function
  ''' <summary>
  ''' Opens the root element and leaves it open, so the caller must finish with EndWriteXMLDocument.
  ''' WriteStartDocument(True) writes an XML declaration marked standalone.
  ''' </summary>
  Private Function BeginWriteXMLDocument(ByVal sFileName As String) As Xml.XmlTextWriter

    Dim Writer As New System.Xml.XmlTextWriter(sFileName, System.Text.Encoding.UTF8)

    Writer.Formatting = Xml.Formatting.Indented
    Writer.WriteStartDocument(True)
    Writer.WriteStartElement(EFT_DOCUMENT_ROOT)

    Return Writer

  End Function

  ''' <summary>
  ''' Closes the root opened by BeginWriteXMLDocument, then flushes and closes the file.
  ''' </summary>
  Private Sub EndWriteXMLDocument(ByVal Writer As Xml.XmlTextWriter)

    Writer.WriteEndElement()
    Writer.WriteEndDocument()

    Writer.Flush()
    Writer.Close()

  End Sub

  Private Sub WriteDocumentXMLHeader(ByVal Writer As Xml.XmlTextWriter)

    Writer.WriteStartElement(EFT_DOCUMENT_HEADER_SECTION)

    ' This is the value ValidateXMLDocument compares on the next load.
    Writer.WriteElementString(EFT_DOCUMENT_VERSION_ELEMENT, My.Application.Info.Version.ToString)

        Writer.WriteEndElement()

    End Sub

    Private Sub WriteDocumentXMLContents(ByVal Writer As Xml.XmlTextWriter)
    ' Description: Writes the sections of an EFT Document
    ' Arguments:
    ' Writer: The writer the document is written to
    ' Returns: Nothing ()
    Writer.WriteStartElement(EFT_DOCUMENT_CONTENT_SECTION)
    ' Viewers are written before reports, both inside the content section; the loader finds each
    ' section by name.
    XMLWriteViewers(Writer)
    XMLWriteReports(Writer)
    Writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' An empty viewer list still produces an empty section, which FindViewersXMLNode needs on
    ''' load.
    ''' </summary>
    Private Sub XMLWriteViewers(ByVal Writer As Xml.XmlTextWriter)

        Writer.WriteStartElement(EFT_DOCUMENT_VIEWERS_SECTION)
        'cycle through all viewers
        For Each viewer As EFTViewer In m_lstViewers
            XMLWriteViewerState(viewer, Writer)
        Next
        Writer.WriteEndElement()
  End Sub

  Private Sub XMLWriteReports(ByVal Writer As Xml.XmlTextWriter)

    Writer.WriteStartElement(EFT_DOCUMENT_REPORTS_SECTION)
    Dim sSelectedReports As String = Me.SerializeReportSelections()
      ' Always written, even as an empty string, because XMLFindSelectedReportsElement throws if
      ' the element is missing.
      Writer.WriteElementString(EFT_DOCUMENT_REPORT_ELEMENT_SELECTED_REPORTS, sSelectedReports)
    Writer.WriteEndElement()

  End Sub

  ''' <summary>
  ''' The loader matches child elements by name, so the order written here is not required when
  ''' reading.
  ''' </summary>
  Private Sub XMLWriteViewerState(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

    Writer.WriteStartElement(EFT_DOCUMENT_VIEWER_ELEMENT)

    XMLWriteViewerName(Viewer, Writer)
    XMLWriteViewerWindowBounds(Viewer, Writer)
    XMLWriteViewerScenarios(Viewer, Writer)
    XMLWriteViewerIndicators(Viewer, Writer)
    XMLWriteViewerYears(Viewer, Writer)
    XMLWriteViewerMode(Viewer, Writer)
    XMLWriteViewerZoom(Viewer, Writer)

    Writer.WriteEndElement()

  End Sub

    ' Description: Writes the name of a viewer
    ' Arguments:
    ' Viewer: The viewer whose name is written
    ' Writer: The writer the document is written to
    ' Returns: Nothing ()
    Private Sub XMLWriteViewerName(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_NAME, Viewer.Name)

    End Sub


  Private Sub XMLWriteViewerZoom(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

    ' Written as text and parsed back as an Integer by XMLLoadViewerNode.
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_ZOOM, CStr(Viewer.ViewerForm.GetZoom))

  End Sub

  ''' <summary>
  ''' Bounds are written only in the normal or minimized state, using the form's NormalBounds. A
  ''' maximized form writes "False" for both flags and -1 for all four numbers.
  ''' </summary>
  Private Sub XMLWriteViewerWindowBounds(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

    Dim sMinimized As String
    Dim sRestoreBounds As String

    ' Found by name through GetViewerForm, so the viewer must still be in this document's list.
    Dim ViewerForm As EFTViewerForm = GetViewerForm(Viewer.Name)

    Dim nBoundsX As Integer = -1
    Dim nBoundsY As Integer = -1
    Dim nBoundsWidth As Integer = -1
    Dim nBoundsHeight As Integer = -1
    sRestoreBounds = "False"
    sMinimized = "False"

    'write out the bounds - only if we are in normal or minimized state.
    If ViewerForm.WindowState = FormWindowState.Normal _
    Or ViewerForm.WindowState = FormWindowState.Minimized Then
      sRestoreBounds = "True"
      nBoundsX = ViewerForm.NormalBounds.X
      nBoundsY = ViewerForm.NormalBounds.Y
      nBoundsWidth = ViewerForm.NormalBounds.Width
      nBoundsHeight = ViewerForm.NormalBounds.Height
      If ViewerForm.WindowState = FormWindowState.Minimized Then
        sMinimized = "True"
      End If
    End If

    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_RESTORE_BOUNDS, sRestoreBounds)
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_MINIMIZED, sMinimized)
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_X, CStr(nBoundsX))
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_Y, CStr(nBoundsY))
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_WIDTH, CStr(nBoundsWidth))
    Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_HEIGHT, CStr(nBoundsHeight))

  End Sub

    ''' <summary>
    ''' Any other text, including Nothing when the element was absent, maps to Rollup, matching what
    ''' XMLWriteViewerMode writes for any other mode.
    ''' </summary>
    Private Function XMLGetViewerMode(ByVal sValue As String) As EFTViewerMode

        'return the viewer mode based on the value.
        'note the default is rollup.
        If sValue = EFT_DOCUMENT_VIEWERMODE_KEYWORD_CRITERIA Then
            Return EFTViewerMode.Criteria
        ElseIf sValue = EFT_DOCUMENT_VIEWERMODE_KEYWORD_ANNUAL Then
            Return EFTViewerMode.Annual
        Else
            Return EFTViewerMode.Rollup
        End If

    End Function

    ''' <summary>
    ''' Joins the value column of each selected row: RunIDs 3 (selected), 5 (not) and 7 (selected)
    ''' give "3,7". Every row's selected column must convert to Boolean. Trim drops the final comma.
    ''' </summary>
    Private Function SerializeTableValues(ByVal dtSource As DataTable, ByVal sValueColumnName As String, ByVal sSelectedColumnName As String) As String

        'serialize all selected values to comma delimited list
        Dim sValues As String = ""
        For Each row As DataRow In dtSource.Rows
            If CType(row.Item(sSelectedColumnName), Boolean) = True Then
                sValues &= CType(row.Item(sValueColumnName), String) & ","
            End If
        Next

        'remove any trailing commas
        Return sValues.Trim(","c)

    End Function

    ''' <summary>
    ''' Only sets flags to True and never clears them, so rows keep their current state unless they
    ''' are listed. Values match by their string form, so "7" selects a row whose value is the
    ''' number 7. An empty or Nothing list changes nothing.
    ''' </summary>
    Private Sub DeSerializeTableValues(ByVal sValues As String, ByVal dtDest As DataTable, ByVal sValueColumnName As String, ByVal sSelectedColumnName As String)

        If String.IsNullOrEmpty(sValues) Then
            Exit Sub
        End If

        'de-serialize values from comma delimited list
        'set selected to true where found in both lists
        Dim selectedDictionary As New Dictionary(Of String, Boolean)
        Dim testArray() As String = sValues.Split(","c)
        For Each sTest As String In testArray
            If Not String.IsNullOrEmpty(sTest) Then
                selectedDictionary.Add(sTest, True)
            End If
        Next

        For Each row As DataRow In dtDest.Rows
            If selectedDictionary.ContainsKey(CType(row.Item(sValueColumnName), String)) Then
                row(sSelectedColumnName) = True
            End If
        Next

        ' Commits the edits, so the rows no longer hold pending changes.
        dtDest.AcceptChanges()

    End Sub

    Private Sub XMLWriteViewerScenarios(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

        ' These column names must match the ones passed to DeSerializeTableValues in
        ' XMLLoadViewerNode.
        Dim sValues As String = Me.SerializeTableValues(Viewer.RunsTable, "RunID", "RunSelected")
        Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_RUNS, sValues)

    End Sub

    Private Sub XMLWriteViewerIndicators(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

        Dim sValues As String = Me.SerializeTableValues(Viewer.IndicatorsTable, "IndicatorID", "IndicatorSelected")
        Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_INDICATORS, sValues)

    End Sub

    Private Sub XMLWriteViewerYears(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

        Dim sValues As String = Me.SerializeTableValues(Viewer.YearsTable, "YearValue", "YearSelected")
        Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_YEARS, sValues)

    End Sub

    Private Sub XMLWriteViewerMode(ByVal Viewer As EFTViewer, ByVal Writer As Xml.XmlTextWriter)

        ' Anything other than Criteria or Annual is written as the rollup keyword.
        If Viewer.ViewerForm.ViewerMode = EFTViewerMode.Criteria Then
            Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_VIEWERMODE, EFT_DOCUMENT_VIEWERMODE_KEYWORD_CRITERIA)
        ElseIf Viewer.ViewerForm.ViewerMode = EFTViewerMode.Annual Then
            Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_VIEWERMODE, EFT_DOCUMENT_VIEWERMODE_KEYWORD_ANNUAL)
        Else
            Writer.WriteElementString(EFT_DOCUMENT_VIEWER_ELEMENT_VIEWERMODE, EFT_DOCUMENT_VIEWERMODE_KEYWORD_ROLLUP)
        End If

    End Sub

    ''' <summary>
    ''' Joins every selected key; "T2P5R12" and "T3P7R4" give "T2P5R12,T3P7R4", in the dictionary's
    ''' enumeration order.
    ''' </summary>
    Private Function SerializeReportSelections() As String

        'serialize all dictionary keys to a comma delimited list
        Dim sValues As String = ""
        For Each sKey As String In m_dictReportSelections.Keys
            sValues &= sKey & ","
        Next

        'remove any trailing commas
        Return sValues.Trim(","c)

  End Function

#Region "Loading"

  Private Sub LoadFromXML(ByVal Doc As Xml.XmlDocument)

    'find the content node
    Dim ContentNode As Xml.XmlNode = FindContentXMLNode(Doc)

    'find the viewers and reports node
    Dim ViewersNode As Xml.XmlNode = FindViewersXMLNode(ContentNode)
    ' All three sections are located before any viewer is built, so a missing section throws
    ' before the viewer list changes.
    Dim ReportsNode As Xml.XmlNode = FindReportsXMLNode(ContentNode)

    'load
    XMLLoadViewers(ViewersNode)
    ' Report keys are loaded after the viewers and are added to any selections already present.
    XMLLoadReportSelections(ReportsNode)

  End Sub

  Private Sub XMLLoadViewers(ByVal ViewersNode As Xml.XmlNode)

    ' Every child element is treated as a viewer, and each one adds a new viewer to the list.
    For Each node As Xml.XmlNode In ViewersNode.ChildNodes
      XMLLoadViewerNode(node)
    Next

  End Sub

  Private Function XMLFindSelectedReportsElement(ByVal ReportsNode As Xml.XmlNode) As Xml.XmlNode
    For Each node As Xml.XmlNode In ReportsNode.ChildNodes
      If node.Name = EFT_DOCUMENT_REPORT_ELEMENT_SELECTED_REPORTS Then
        Return node
      End If
    Next
    Throw New EFTDocumentLoadException("Cannot find selected reports element.  Document Invalid.")
  End Function

  ''' <summary>
  ''' Stored keys are taken as they are, without parsing; an empty element splits into one empty
  ''' string, which is skipped.
  ''' </summary>
  Private Sub XMLLoadReportSelections(ByVal ReportsNode As Xml.XmlNode)

    'find the node
    Dim ReportNode As Xml.XmlNode = Me.XMLFindSelectedReportsElement(ReportsNode)

    'de-serialize values from comma delimited list
    'add each value to selected reports dictionary.
    Dim testArray() As String = ReportNode.InnerText.Split(","c)
    For Each sTest As String In testArray
      If Not String.IsNullOrEmpty(sTest) Then
        ' Duplicate keys in the file are harmless because SetReportSelected ignores a key that is
        ' already present.
        Me.SetReportSelected(sTest, True)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Values are collected first and applied after the loop, because child elements may come in any
  ''' order and the viewer must exist before its tables can be marked. Missing elements keep their
  ''' defaults: -1 for numbers, False for flags, Nothing for strings. Text that is not a number
  ''' makes the conversion throw, and Load handles that as a general failure.
  ''' </summary>
  Private Sub XMLLoadViewerNode(ByVal ViewerNode As Xml.XmlNode)

    'init variables
    Dim sViewerName As String = Nothing
    Dim bRestoreBounds As Boolean = False
    Dim bMinimized As Boolean = False
    Dim nBoundsX As Integer = -1
    Dim nBoundsY As Integer = -1
    Dim nBoundsWidth As Integer = -1
    Dim nBoundsHeight As Integer = -1
    Dim sRuns As String = Nothing
    Dim sIndicators As String = Nothing
    Dim sYears As String = Nothing
    Dim sViewerModeKeyword As String = Nothing
    Dim nZoom As Integer = -1

    'process all subnodes - load any values for the new viewer, we will apply them later.
    For Each node As Xml.XmlNode In ViewerNode.ChildNodes

      Select Case node.Name

        Case EFT_DOCUMENT_VIEWER_ELEMENT_NAME
          sViewerName = node.InnerText
        Case EFT_DOCUMENT_VIEWER_ELEMENT_RESTORE_BOUNDS
          bRestoreBounds = (node.InnerText = "True")
        Case EFT_DOCUMENT_VIEWER_ELEMENT_MINIMIZED
          bMinimized = (node.InnerText = "True")
        Case EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_X
          nBoundsX = CType(node.InnerText, Integer)
        Case EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_Y
          nBoundsY = CType(node.InnerText, Integer)
        Case EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_WIDTH
          nBoundsWidth = CType(node.InnerText, Integer)
        Case EFT_DOCUMENT_VIEWER_ELEMENT_BOUNDS_HEIGHT
          nBoundsHeight = CType(node.InnerText, Integer)
        Case EFT_DOCUMENT_VIEWER_ELEMENT_RUNS
          sRuns = node.InnerText
        Case EFT_DOCUMENT_VIEWER_ELEMENT_INDICATORS
          sIndicators = node.InnerText
        Case EFT_DOCUMENT_VIEWER_ELEMENT_YEARS
          sYears = node.InnerText
        Case EFT_DOCUMENT_VIEWER_ELEMENT_VIEWERMODE
          sViewerModeKeyword = node.InnerText
        Case EFT_DOCUMENT_VIEWER_ELEMENT_ZOOM
          nZoom = CType(node.InnerText, Integer)
        Case Else
          ' Unknown elements are skipped in normal runs; execution pauses only when a debugger is
          ' attached.
          If Debugger.IsAttached Then
            Debugger.Break()
          End If

      End Select

    Next

    'the viewer name is required
    If sViewerName Is Nothing Then
      Throw New EFTDocumentLoadException("Could not find viewer name.  Document Invalid.")
    End If

    'create the new viewer
    Dim TheViewer As EFTViewer = Nothing
    ' CreateViewer has already added the viewer under a generated name; the stored name then
    ' replaces it.
    TheViewer = Me.CreateViewer
    TheViewer.Name = sViewerName

    'apply the runs
    Me.DeSerializeTableValues(sRuns, TheViewer.RunsTable, "RunID", "RunSelected")

    'apply the indicators
    Me.DeSerializeTableValues(sIndicators, TheViewer.IndicatorsTable, "IndicatorID", "IndicatorSelected")

    'apply the years
    Me.DeSerializeTableValues(sYears, TheViewer.YearsTable, "YearValue", "YearSelected")

    'setup the buildbounds.
    TheViewer.RestoreBounds = bRestoreBounds
    ' Stored on the viewer unchanged; -1 values mean the file recorded no bounds.
    TheViewer.Minimized = bMinimized
    TheViewer.BoundsX = nBoundsX
    TheViewer.BoundsY = nBoundsY
    TheViewer.BoundsWidth = nBoundsWidth
    TheViewer.BoundsHeight = nBoundsHeight

    'set the viewer mode, as well
    TheViewer.ViewerMode = XMLGetViewerMode(sViewerModeKeyword)

    'set the zoom (after everything else)
    TheViewer.Zoom = nZoom

  End Sub

#End Region

#End Region

End Class 'EFTDocument

' Builds one report for a given report ID, run, scenario, indicator and year range. It produces
' either an Excel workbook or a data set for the spatial viewer. Callers construct the object and
' then call Initialize, which reads the report's metadata from the database and then derives the
' output file name from it; CreateReport is called only after that. The Excel path picks a current
' template, opens it through the shared XLApplication, runs every stored procedure listed for the
' report and writes each result table onto the target sheet, then runs an optional macro and
' saves. The spatial path refreshes the shapefile on disk when its version is too old, collects
' query results under fixed table names and registers them with the application state. The open
' workbook lives in m_oXLWorkbook between these steps, so the methods that open, fill and save it
' share that one field.
Option Explicit On

Imports System.IO
Imports System.IO.Path
Imports System.Globalization
Imports Microsoft.Office.Interop
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Text
Imports Microsoft.Win32.Registry
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.Zip

Imports RunController
Imports DataMaster

Public Class ReportDefinition

  'ReportDefinition ensures that the template is available and up to date
  ' for processing by the Report Operations classes.

#Region "Constants and Member Variables"

  ''' <summary>
  ''' ID fields start at -1, which marks them as not yet set; GetReportInfo sends m_nReportID to the
  ''' database as a parameter.
  ''' </summary>
  Private m_nReportID As Integer = -1
  Private m_ReportType As InternalGlobals.XLReportType
  Private m_sReportName As String = Nothing
  Private m_sReportFileName As String = Nothing
  Private m_sReportTemplateName As String = Nothing
  ''' <summary>
  ''' Assigning Nothing to an Integer gives 0. GetReportInfo later sets it to the template revision
  ''' the report requires, or to 1 when the database has no value.
  ''' </summary>
  Private m_nReportTemplateVersion As Integer = Nothing
  Private m_sMacroToPerform As String = Nothing

  Private m_nRunID As Integer = -1
  Private m_nScenarioID As Integer = -1
  Private m_sScenarioName As String = Nothing
  Private m_nIndicatorID As Integer = -1
  Private m_sIndicatorName As String = Nothing
  Private m_nYearStart As Integer = -1
  Private m_nYearEnd As Integer = -1

  ''' <summary>
  ''' Supplied by Initialize. Every database call in this class goes through it, and every Excel
  ''' call goes through m_ExcelBase.
  ''' </summary>
  Private m_DataMaster As DataMaster.DataMaster = Nothing
  Private m_ExcelBase As XLApplication = Nothing
  Private m_oXLWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing

  ''' <summary>
  ''' Stays -1 when the report has no spatial definition. CreateSpatialReport and
  ''' DownloadShapefileFromDB both pass it to the database.
  ''' </summary>
  Private m_nSpatialReportID As Integer = -1
#End Region

#Region "Properties"
  Public Property ReportID() As Integer
    Get
      ReportID = m_nReportID
    End Get
    Set(ByVal Value As Integer)
      m_nReportID = Value
    End Set
  End Property

  Public Property ReportType() As InternalGlobals.XLReportType
    Get
      ReportType = m_ReportType
    End Get
    Set(ByVal Value As InternalGlobals.XLReportType)
      m_ReportType = Value
    End Set
  End Property

  Public Property ReportName() As String
    Get
      ReportName = m_sReportName
    End Get
    Set(ByVal Value As String)
      m_sReportName = Value
    End Set
  End Property

  Public Property ReportFileName() As String
    Get
      ReportFileName = m_sReportFileName
    End Get
    Set(ByVal Value As String)
      m_sReportFileName = Value
    End Set
  End Property

  Public Property ReportTemplateName() As String
    Get
      ReportTemplateName = m_sReportTemplateName
    End Get
    Set(ByVal Value As String)
      m_sReportTemplateName = Value
    End Set
  End Property

  Public Property ReportTemplateVersion() As Integer
    Get
      ReportTemplateVersion = m_nReportTemplateVersion
    End Get
    Set(ByVal Value As Integer)
      m_nReportTemplateVersion = Value
    End Set
  End Property

  Public Property MacroToPerform() As String
    Get
      MacroToPerform = m_sMacroToPerform
    End Get
    Set(ByVal Value As String)
      m_sMacroToPerform = Value
    End Set
  End Property

  Public Property RunID() As Integer
    Get
      RunID = m_nRunID
    End Get
    Set(ByVal Value As Integer)
      m_nRunID = Value
    End Set
  End Property

  Public Property ScenarioID() As Integer
    Get
      ScenarioID = m_nScenarioID
    End Get
    Set(ByVal Value As Integer)
      m_nScenarioID = Value
    End Set
  End Property

  Public Property ScenarioName() As String
    Get
      ScenarioName = m_sScenarioName
    End Get
    Set(ByVal Value As String)
      m_sScenarioName = Value
    End Set
  End Property

  Public Property IndicatorID() As Integer
    Get
      IndicatorID = m_nIndicatorID
    End Get
    Set(ByVal Value As Integer)
      m_nIndicatorID = Value
    End Set
  End Property

  Public Property IndicatorName() As String
    Get
      IndicatorName = m_sIndicatorName
    End Get
    Set(ByVal Value As String)
      m_sIndicatorName = Value
    End Set
  End Property

  Public Property YearStart() As Integer
    Get
      YearStart = m_nYearStart
    End Get
    Set(ByVal Value As Integer)
      m_nYearStart = Value
    End Set
  End Property

  Public Property YearEnd() As Integer
    Get
      YearEnd = m_nYearEnd
    End Get
    Set(ByVal Value As Integer)
      m_nYearEnd = Value
    End Set
  End Property

  Public Property ReportDataMaster() As DataMaster.DataMaster
    Get
      ReportDataMaster = m_DataMaster
    End Get
    Set(ByVal Value As DataMaster.DataMaster)
      m_DataMaster = Value
    End Set
  End Property

  Public Property ReportExcelBase() As XLApplication
    Get
      ReportExcelBase = m_ExcelBase
    End Get
    Set(ByVal Value As XLApplication)
      m_ExcelBase = Value
    End Set
  End Property

  Public Property ReportWorkbook() As Microsoft.Office.Interop.Excel.Workbook
    Get
      ReportWorkbook = m_oXLWorkbook
    End Get
    Set(ByVal Value As Microsoft.Office.Interop.Excel.Workbook)
      m_oXLWorkbook = Value
    End Set
  End Property

  Public Property SpatialReportID() As Integer
    Get
      SpatialReportID = m_nSpatialReportID
    End Get
    Set(ByVal Value As Integer)
      m_nSpatialReportID = Value
    End Set
  End Property
#End Region 'Properties

#Region "Constructors"
  ''' <summary>
  ''' Stores only the request parameters. The report name, macro, template version and file name are
  ''' filled later by Initialize, so the object is not ready for CreateReport until Initialize has
  ''' run.
  ''' </summary>
  Public Sub New(ByVal ReportType As InternalGlobals.XLReportType, ByVal nReportID As Integer, ByVal nRunID As Integer, _
                 ByVal nScenarioID As Integer, ByVal sScenarioName As String, ByVal nIndicatorID As Integer, ByVal sIndicatorName As String, _
                 ByVal nYearStart As Integer, ByVal nYearEnd As Integer)


    m_ReportType = ReportType
    m_nRunID = nRunID
    m_nScenarioID = nScenarioID
    m_nIndicatorID = nIndicatorID
    m_nYearStart = nYearStart
    m_nYearEnd = nYearEnd
    m_sScenarioName = sScenarioName
    m_sIndicatorName = sIndicatorName
    m_nReportID = nReportID

  End Sub
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Checks the path built by GetReportFileNames. For spatial types that path has no folder, so
  ''' File.Exists resolves it against the process's current directory.
  ''' </summary>
  Public Function ReportExists() As Boolean
    ReportExists = File.Exists(m_sReportFileName)
  End Function

  ''' <summary>
  ''' GetReportInfo must run before GetReportFileNames, because diagnostic file names include the
  ''' report name it loads. eb must be set first as well, because the file extension depends on the
  ''' Excel version it reports.
  ''' </summary>
  Public Sub Initialize(ByVal dm As DataMaster.DataMaster, ByVal eb As XLApplication)

    m_DataMaster = dm
    m_ExcelBase = eb
    GetReportInfo()
    GetReportFileNames()

  End Sub

#End Region 'Public Methods

#Region "Private Methods"
  ''' <summary>
  ''' Derives m_sReportFileName from the report type, the request parameters and the Excel version.
  ''' For example, AnnualIndicator with RunID 5, ScenarioID 2, indicator "Flow" (ID 7), start year
  ''' 2010 and Excel 2007 or later gives "AnnualIndicator-Run(5)-Scenario(2)-Flow(7)-2010.xlsm"
  ''' inside the reports output folder.
  ''' </summary>
  Private Sub GetReportFileNames()

    Dim sReportFileName As String
    Dim ReportPrefix As String = Nothing
    Dim sYearPrefix As String = Nothing
    Dim sFileExtension As String = ".xls"

    ' Annual types use the start year alone. Rollup types use "start-end", so years 2010 to 2015
    ' give "2010-2015".
    If ReportType = InternalGlobals.XLReportType.AnnualIndicator Then
      sYearPrefix = m_nYearStart.ToString
      ReportPrefix = "AnnualIndicator"
    ElseIf ReportType = InternalGlobals.XLReportType.AnnualDiagnostic Then
      sYearPrefix = m_nYearStart.ToString
      ReportPrefix = "AnnualDiagnostic"
    ElseIf ReportType = InternalGlobals.XLReportType.AnnualSpatialReport Then
      sYearPrefix = m_nYearStart.ToString
      ReportPrefix = "AnnualSpatial"
    ElseIf ReportType = InternalGlobals.XLReportType.RollupIndicator Then
      sYearPrefix = m_nYearStart.ToString & "-" & m_nYearEnd.ToString
      ReportPrefix = "RollupIndicator"
    ElseIf ReportType = InternalGlobals.XLReportType.RollupDiagnostic Then
      sYearPrefix = m_nYearStart.ToString & "-" & m_nYearEnd.ToString
      ReportPrefix = "RollupDiagnostic"
    ElseIf ReportType = InternalGlobals.XLReportType.RollupSpatialReport Then
      sYearPrefix = m_nYearStart.ToString & "-" & m_nYearEnd.ToString
      ReportPrefix = "RollupSpatial"
    ElseIf ReportType = InternalGlobals.XLReportType.AnnualDiagnosticSpatial Then
      ' This annual type still uses the start-end form of the year text, unlike the other annual
      ' types.
      sYearPrefix = m_nYearStart.ToString & "-" & m_nYearEnd.ToString
      ReportPrefix = "AnnualDiagnosticSpatial"
    Else
      Debugger.Break()
    End If


    ' The extension stays ".xls" when there is no Excel wrapper, or when the version check throws.
    Try
      If Not (m_ExcelBase Is Nothing) Then
        If m_ExcelBase.ExcelIs2007OrLater Then
          sFileExtension = ".xlsm"
        End If
      End If
    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
    End Try

    ' For a type that no branch below matches, m_sReportFileName keeps whatever value it had
    ' before.
    If ReportType = InternalGlobals.XLReportType.AnnualIndicator Or _
      ReportType = InternalGlobals.XLReportType.RollupIndicator Then
      sReportFileName = String.Format(
        "{0}-Run({1})-Scenario({2})-{3}({4})-{5}{6}",
        ReportPrefix, RunID, ScenarioID, IndicatorName, IndicatorID, sYearPrefix, sFileExtension)
      m_sReportFileName = g_AppState.ReportsOutputFolder & "\" & sReportFileName

    ElseIf ReportType = InternalGlobals.XLReportType.AnnualDiagnostic Or _
      ReportType = InternalGlobals.XLReportType.RollupDiagnostic Then
      sReportFileName = String.Format(
        "{0}-Run({1})-Scenario({2})-{3}-{4}{5}", _
        ReportPrefix, RunID, ScenarioID, ReportName, sYearPrefix, sFileExtension)
      m_sReportFileName = g_AppState.ReportsOutputFolder & "\" & sReportFileName

    ElseIf ReportType = InternalGlobals.XLReportType.AnnualSpatialReport Or _
      ReportType = InternalGlobals.XLReportType.RollupSpatialReport Then
      ' Spatial report names get no folder and no extension. The name works as a key for the
      ' spatial report registry rather than as a path to an Excel file.
      sReportFileName = String.Format(
        "{0}-Run({1})-Scenario({2})-{3}({4})-{5}",
        ReportPrefix, RunID, ScenarioID, IndicatorName, IndicatorID, sYearPrefix)
      m_sReportFileName = sReportFileName

    ElseIf ReportType = InternalGlobals.XLReportType.AnnualDiagnosticSpatial Then
      sReportFileName = String.Format(
        "{0}-Run({1})-Scenario({2})-{3}{4}",
        ReportPrefix, RunID, ScenarioID, sYearPrefix, sFileExtension)
      m_sReportFileName = sReportFileName
    End If

  End Sub
  ''' <summary>
  ''' Loads the report's metadata from the first row returned for m_nReportID. If no row comes back,
  ''' the indexing throws and the exception goes to the handler, leaving the fields at their
  ''' defaults.
  ''' </summary>
  Private Sub GetReportInfo()
    Try
      Dim ds As DataSet = m_DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIReportInfo", "ReportInfo", "@InReportID^" & m_nReportID.ToString)
      Dim row As DataRow = ds.Tables(0).Rows(0)

      m_sReportName = CType(row("Name"), String)
      ' Null columns get defaults: no macro (""), template version 1, and spatial report ID -1.
      m_sMacroToPerform = CStr(IIf(row("XLMacroToPerform") Is DBNull.Value, "", row("XLMacroToPerform")))
      m_nReportTemplateVersion = Convert.ToInt32(IIf(row("XLTemplateVersion") Is DBNull.Value, 1, row("XLTemplateVersion")))
      m_nSpatialReportID = Convert.ToInt32(IIf(row("SpatialReportID") Is DBNull.Value, -1, row("SpatialReportID")))
    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try
  End Sub

  ''' <summary>
  ''' Returns one row per query that feeds this report, with its procedure name, parameter flags and
  ''' target sheet position. Returns Nothing if the call fails.
  ''' </summary>
  Private Function GetQueriesForTemplate() As DataSet
    Dim ds As DataSet = Nothing

    Try
      ds = m_DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIQueriesForReport", "QueriesForRep", "@InReportID^" & m_nReportID.ToString)
    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try
    Return ds
  End Function

  Private Function GetParamString(ByVal drQueryDataRecord As DataRow) As String
    Dim sRunParamString As String = Nothing
    Dim bUsesParams As Boolean
    Dim bParameterIsRunIDOnly As Boolean

    ' The flags arrive as text, and CBool must be able to parse them, for example "True" or
    ' "False"; any other text throws to the caller.
    bUsesParams = CBool(drQueryDataRecord("UsesParameters").ToString)
    bParameterIsRunIDOnly = CBool(drQueryDataRecord("ParameterIsRunIDOnly").ToString)

    If bUsesParams Then
      If bParameterIsRunIDOnly Then
        sRunParamString = "@InRunID^" & m_nRunID.ToString & "|"
      Else
        sRunParamString = "@InRunID^" & m_nRunID.ToString & "|"
        sRunParamString = sRunParamString & "@InPMID^" & m_nIndicatorID.ToString & "|"
        sRunParamString = sRunParamString & "@InYearStart^" & m_nYearStart.ToString & "|"
        sRunParamString = sRunParamString & "@InYearEnd^" & m_nYearEnd.ToString & "|"
      End If
    Else
      sRunParamString = ""
    End If

    Return sRunParamString

  End Function

  ''' <summary>
  ''' Runs the row's stored procedure with the request parameters and uses the procedure name as the
  ''' table name. Returns Nothing after a handled failure.
  ''' </summary>
  Private Function GetDataSetForQuery(ByVal row As DataRow) As DataSet

    Dim ds As DataSet = Nothing

    Try
      Dim sProcName As String = row("StoredProcName").ToString
      Dim sRunParams As String = GetParamString(row)

      ds = m_DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, _
                                           sProcName, _
                                           sProcName, _
                                           sRunParams)

    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try
    Return ds
  End Function

  ''' <summary>
  ''' Copies one DataTable onto a worksheet. Column captions go in nTargetRow and the data starts
  ''' one row below, at nTargetCol. For example, with row 3 and column 2, a table of 4 rows by 3
  ''' columns puts headers in B3:D3 and data in B4:D7.
  ''' </summary>
  Private Sub ExportTableToExcel(ByVal TableToExport As DataTable, ByVal sTargetSheet As String, ByVal nTargetCol As Integer, ByVal nTargetRow As Integer)
    Try
      ' An empty sheet name activates the first worksheet. The later writes go to whichever sheet
      ' is active.
      If Len(sTargetSheet) = 0 Then
        'No target sheet can occur if the report writes to the active sheet
        '  which is the first sheet of the book, may not always be so.  It may help to make 
        '  the seting a template item rather than a call to the 1st sheet.
        Me.m_ExcelBase.GetExcelInstance.Worksheets(1).Activate()
      Else
        Me.m_ExcelBase.GetExcelInstance.Worksheets(sTargetSheet).Activate()
      End If

      Dim col As DataColumn

      'Rows and Column counts
      Dim tmpDate As Date
      Dim arrData(1, 1) As Object
      Dim nRows As Integer = TableToExport.Rows.Count
      Dim nCols As Integer = TableToExport.Columns.Count
      Dim nArrayMaxRow As Integer = nRows
      Dim nArrayMaxCol As Integer = nCols

      ' VB array bounds are inclusive, so this gives indices 0..nRows and 0..nCols. Resize(nRows,
      ' nCols) writes only the top-left nRows by nCols part of the array.
      ReDim arrData(nArrayMaxRow, nArrayMaxCol)

      'Copy the datatable to the array
      Dim dRow As DataRow
      Dim ColIdx As Integer
      Dim RowIdx As Integer = 0
      For Each dRow In TableToExport.Rows
        ColIdx = 0
        For Each col In TableToExport.Columns
          ' Dates are written as invariant-culture text, and null dates as empty cells. Every
          ' other value goes through CleanString, so the array holds only strings.
          If col.DataType Is GetType(DateTime) Then
            If IsDBNull(dRow(col.ColumnName)) Then
              arrData(RowIdx, ColIdx) = ""
            Else
              tmpDate = CDate(dRow(col.ColumnName))
              arrData(RowIdx, ColIdx) = tmpDate.ToString(DateTimeFormatInfo.InvariantInfo)
            End If
          Else
            ' make sure length is less than max allowed
            arrData(RowIdx, ColIdx) = CleanString(dRow(col.ColumnName).ToString)
          End If
          ColIdx = ColIdx + 1
        Next
        RowIdx = RowIdx + 1
      Next

      'Dump the array in one shot 
      Dim oActSheet As Object = Me.m_ExcelBase.GetExcelInstance.ActiveSheet
      ' Writing the whole array to one range at once avoids a separate COM call for every cell.
      ' With zero rows only the header row is written.
      If nRows > 0 Then
        Try
          ' Errors whose message matches this pattern are ignored, so the headers are still
          ' written. Any other error is rethrown to the outer handler.
          oActSheet.Cells(nTargetRow + 1, nTargetCol).Resize(nRows, nCols).Value = arrData
        Catch tmpExc As Exception
          'Attempted to write from all indices smaller than table size. 
          If tmpExc.Message Like "*from HRESULT: 0x800A03EC*" Then
            'ignore
          Else
            Throw
          End If
        End Try
      End If

      For idx As Integer = 0 To nCols - 1
        ' Cap might be better, but caption fits for now.
        oActSheet.Cells(nTargetRow, nTargetCol + idx).Value = TableToExport.Columns(idx).Caption
      Next

      'Reset active sheet
      oActSheet.Select()
      oActSheet = Nothing

    Catch ex As Exception
      ' A matching error that reaches this point is logged through ProcessException instead of the
      ' UI handler.
      If ex.Message Like "*from HRESULT: 0x800A03EC*" Then
        MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, False)
      Else
        UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Runs each query in turn and writes its result tables onto the template's target sheet.
  ''' Multiple tables from one query are placed side by side on the same header row, with one empty
  ''' column between them. For example, a 3-column table at column 2 is followed by the next table
  ''' at column 6.
  ''' </summary>
  Private Sub ProcessQueriesForTemplate()
    Dim dsQueries As DataSet = GetQueriesForTemplate()
    Dim dsData As DataSet
    Dim nTableOffset As Integer
    Dim nTargetCol As Integer
    Dim nTargetRow As Integer
    Dim sTargetSheet As String
    Dim tmpTable As DataTable

    ' If GetQueriesForTemplate or GetDataSetForQuery returned Nothing after a handled failure, the
    ' dereferences here throw to the caller.
    For Each row As DataRow In dsQueries.Tables(0).Rows
      dsData = GetDataSetForQuery(row)
      sTargetSheet = CStr(row("XLTargetSheet"))
      nTargetCol = CInt(row("XLTargetCol"))
      nTargetRow = CInt(row("XLTargetRow"))


      nTableOffset = 0
      For Each tmpTable In dsData.Tables
        ExportTableToExcel(tmpTable, sTargetSheet, nTargetCol + nTableOffset, nTargetRow)
        nTableOffset += tmpTable.Columns.Count + 1
      Next
    Next
  End Sub

  ''' <summary>
  ''' The three spatial types produce a data set for the viewer. Every other type produces an Excel
  ''' workbook.
  ''' </summary>
  Public Sub CreateReport()
    If ReportType = InternalGlobals.XLReportType.AnnualSpatialReport Or _
      ReportType = InternalGlobals.XLReportType.RollupSpatialReport Or _
      ReportType = InternalGlobals.XLReportType.AnnualDiagnosticSpatial Then
      CreateSpatialReport()
    Else
      CreateExcelReport()
    End If
  End Sub
  ''' <summary>
  ''' The order matters: the template path is chosen (and downloaded if needed), then opened into
  ''' m_oXLWorkbook, then filled, then saved and closed.
  ''' </summary>
  Public Sub CreateExcelReport()
    GetReportTemplate()
    LoadIntoExcel(m_sReportTemplateName)
    ProcessQueriesForTemplate()
    DoFinalProcessing()
  End Sub
  ''' <summary>
  ''' Builds the spatial report's data set and registers it under ReportFileName. Nothing is done if
  ''' a report for this object is already registered.
  ''' </summary>
  Public Sub CreateSpatialReport()

    If g_AppState.SpatialReportExists(Me) Then
      Return
    End If

    ' The returned data set must contain "Spatial_Report", holding at least one row, and
    ' "Spatial_Popup"; the query result tables are added to this same data set.
    Dim dsReportData As DataSet = m_DataMaster.GetSpatialReportInfo(SpatialReportID)

    Dim tDef As DataTable = dsReportData.Tables("Spatial_Report")
    Dim rDef As DataRow = tDef.Rows(0)
    Dim spatialQueryID As Integer = CType(rDef("ReportQueryID"), Integer)

    Dim popupQueryID As Integer = -1
    Dim popupTSQueryID As Integer = -1

    Dim tPopup As DataTable = dsReportData.Tables("Spatial_Popup")
    ' A popup row with no date field name gives the plain popup query, and one with a date field
    ' name gives the time-series query. If several rows of one kind exist, the last one wins.
    For Each rPopup As DataRow In tPopup.Rows
      If IsDBNull(rPopup("PopupDateFieldName")) Then popupQueryID = CType(rPopup("PopupQueryID"), Integer) _
      Else popupTSQueryID = CType(rPopup("PopupQueryID"), Integer)
    Next

    Dim shpName As String = CType(rDef("SpatialShapefileName"), String)
    Dim shpVer As Integer = CType(rDef("ShapefileVersion"), Integer)
    ' The .xml file holds the shapefile's version metadata. The .zip is the download target, and
    ' it is extracted into the same folder.
    Dim shpXmlFile As String = Path.Combine(g_AppState.ShapefileFolder, shpName & ".xml")
    Dim shpZipFile As String = Path.Combine(g_AppState.ShapefileFolder, shpName & ".zip")

    ' A missing, unreadable or older XML file all count as not current, so any of these triggers a
    ' fresh download.
    If Not ShapefileIsCurrent(shpXmlFile, shpVer) Then
      DownloadShapefileFromDB(shpZipFile)
    End If

    ' Each query result is compared by QueryID against the three IDs found above. One query can
    ' match more than one of them, in which case it is added once under each name.
    Dim dataDef As DataSet = GetQueriesForTemplate()

    For Each rQuery As DataRow In dataDef.Tables(0).Rows
      'Get query ID and based on it get table and add to dataset
      Dim queryID As Integer = CType(rQuery("QueryID"), Integer)
      Dim ds As DataSet = GetDataSetForQuery(rQuery)
      If queryID = spatialQueryID Then
        ' set name and add ReportData table
        Dim r As DataTable = ds.Tables(0).Copy()
        r.TableName = "ReportData"
        dsReportData.Tables.Add(r)
      End If
      If queryID = popupQueryID Then
        ' set name and add popup table
        Dim r As DataTable = ds.Tables(0).Copy()
        r.TableName = "PopupData"
        dsReportData.Tables.Add(r)
      End If
      If queryID = popupTSQueryID Then
        ' set name and add popup time series table
        Dim r As DataTable = ds.Tables(0).Copy()
        r.TableName = "PopupTimeSeries"
        dsReportData.Tables.Add(r)
      End If
    Next

    ' The data set is handed over under the file name built for spatial types, which has no folder
    ' or extension.
    g_AppState.AddSpatialReportThreadSafe(ReportFileName, Me, dsReportData)

  End Sub
  ''' <summary>
  ''' Runs the macro and saves the workbook to the output path, always closing it. On failure the
  ''' workbook is closed without saving and the error is reported.
  ''' </summary>
  Private Sub DoFinalProcessing()

    'just save the file. For Excel 2007 or later, save as 52 (xlsm)
    Try

      ' The existing output is removed first, so SaveAs does not meet a file already at that path;
      ' File.Delete does nothing when the file is absent.
      File.Delete(m_sReportFileName)
      ' The macro runs before the save so that its changes end up in the saved file.
      RunExcelMacro()
      If m_ExcelBase.ExcelIs2007OrLater Then
        m_oXLWorkbook.SaveAs(m_sReportFileName, 52) '52 = xlsm
      Else
        m_oXLWorkbook.SaveAs(m_sReportFileName)
      End If

      m_oXLWorkbook.Close()

    Catch ex As Exception
      If m_oXLWorkbook IsNot Nothing Then
        Try
          m_oXLWorkbook.Close(False)
        Catch
        End Try
      End If
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try

    ' Cleared in every case so the next LoadIntoExcel does not try to close a workbook that has
    ' already been closed.
    m_oXLWorkbook = Nothing

  End Sub

  ''' <summary>
  ''' Replaces the workbook held in m_oXLWorkbook with a new one created from sFilePath. Any
  ''' workbook still open is closed without saving first.
  ''' </summary>
  Private Sub LoadIntoExcel(ByVal sFilePath As String)
    Try
      If m_oXLWorkbook IsNot Nothing Then m_oXLWorkbook.Close(False)
      m_oXLWorkbook = m_ExcelBase.CreateNewWorkbook(sFilePath)
    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try
  End Sub

  ''' <summary>
  ''' A blank or whitespace-only macro name means no macro. Otherwise the name is passed as it
  ''' stands to Excel's Run.
  ''' </summary>
  Private Sub RunExcelMacro()
    Dim nMacroLen As Integer = Len(Trim(m_sMacroToPerform))
    If nMacroLen = 0 Then Return

    m_ExcelBase.GetExcelInstance.Run(m_sMacroToPerform)

  End Sub 'RunExcelMacro

  ''' <summary>
  ''' Adds a protected "XLinf" sheet at the front of the active workbook. The sheet lists the
  ''' current Windows user, the output time, the database name, the report and scenario names, and
  ''' each query with its parameter text.
  ''' </summary>
  Private Sub PasteReportInformation()

    ' Used to originally create the templates, not intended to run in production environment

    Dim oActSheet As Object
    Dim nPasteRow As Integer

    Dim oNewSheet = m_ExcelBase.GetExcelInstance.Worksheets.Add(m_ExcelBase.GetExcelInstance.Sheets(1))
    oActSheet = Me.m_ExcelBase.GetExcelInstance.ActiveSheet
    oActSheet.Name = "XLinf" '<--Any changes here MUST be made in the templates and Condensate/Zonal/Downstream Maps
    m_ExcelBase.GetExcelInstance.Worksheets("XLinf").Activate()

    'Put in the header fields
    oActSheet = Me.m_ExcelBase.GetExcelInstance.ActiveSheet
    oActSheet.Cells(2, 2).Value = "Author:"
    oActSheet.Cells(2, 3).Value = System.Security.Principal.WindowsIdentity.GetCurrent.Name
    oActSheet.Cells(3, 2).Value = "Output Date:"
    oActSheet.Cells(3, 3).Value = Date.Now.ToString
    oActSheet.Cells(4, 2).Value = "Source Database:"
    oActSheet.Cells(4, 3).Value = Me.m_DataMaster.oSQL.DBServer.Database
    oActSheet.Cells(6, 2).Value = "Report Name:"
    oActSheet.Cells(6, 3).Value = m_sReportName
    oActSheet.Cells(7, 2).Value = "Model Run:"
    oActSheet.Cells(7, 3).Value = m_sScenarioName
    oActSheet.Cells(9, 2).Value = "Queries:"
    oActSheet.Cells(10, 3).Value = "Names:"
    oActSheet.Cells(10, 7).Value = "Parameters:"

    nPasteRow = 11

    Dim dsQueries As DataSet = GetQueriesForTemplate()
    For Each row As DataRow In dsQueries.Tables(0).Rows
      ' The leading apostrophe makes Excel store the cell as text, so the "- " prefix is kept as
      ' typed.
      oActSheet.Cells(nPasteRow, 3).Value = "'- " & row("StoredProcName").ToString
      oActSheet.Cells(nPasteRow, 7).Value = "'- " & GetParamString(row)
      nPasteRow += 1
    Next

    oActSheet.Cells(3, 3).EntireColumn.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
    oActSheet.Cells(2, 2).EntireColumn.AutoFit()
    oActSheet.Cells(3, 3).EntireColumn.AutoFit()
    oActSheet.Cells(7, 7).EntireColumn.AutoFit()
    oActSheet.Cells(nPasteRow + 1, 2).Value = "*See documentation for further details"
    oActSheet.Cells(nPasteRow + 1, 2).Font.ColorIndex = 3
    oActSheet = Nothing

    oActSheet = Me.m_ExcelBase.GetExcelInstance.ActiveSheet
    ' Protection covers drawing objects, contents and scenarios on the newly added sheet, which is
    ' still the active one.
    oActSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)

  End Sub

  ''' <summary>
  ''' Opens sFilePath into m_oXLWorkbook and compares the revision data on its "_Revisions" sheet
  ''' with what the report and database need. For example, if the report requires revision 3 and the
  ''' template is at 2, the result is -1. At revision 3 with template schema 5 and database schema
  ''' 4, the result is 1. Otherwise the result is 0. A missing file also gives -1.
  ''' </summary>
  Public Function TemplateIsCurrent(ByVal sFilePath As String) As Integer
    'Returns -1 if file exists but not at high enough revision for the report
    'Returns 0 if the template is current
    'Returns 1 if the DB version is newer than the Template's version
    '   An updated template will always work with an older DB

    If Not System.IO.File.Exists(sFilePath) Then Return -1

    ' This leaves the template open in m_oXLWorkbook as a side effect, whatever the result.
    LoadIntoExcel(sFilePath)

    ' make sure these are initialized to something less than minimum at startup.
    ' this covers a couple things. First, they may not be in the template if it was written long ago. 
    ' Second, it will cause at least one of the checks to be out of range, so it will not cause a problem beyond a potential update.
    Dim nDBVersionSchema As Integer = 1
    Dim sEXEVersion As String
    Dim sTemplateDate As String
    Dim nTemplateRevision As Integer = 0
    Dim nColVersion As Integer = 1
    Dim nColSchema As Integer = 0
    Dim nRowTemplateRevision As Integer = 0

    Try
      'check to see if the revision is new enough 
      'check to see if the DB for this revision is new enough

      Dim xlWorksheet As Microsoft.Office.Interop.Excel.Worksheet = m_oXLWorkbook.Worksheets.Item("_Revisions")
      Dim xlRange As Microsoft.Office.Interop.Excel.Range

      'NOTE: if any of the four fields are incorrectlly formatted, the issue won't be detected until the file is opened in Excel
      'Points of failure include negative column numbers

      'Get the template revision number
      xlRange = GetNamedRange(xlWorksheet, "TemplateRevision", True)
      ' Text reads the cell's displayed form, so the conversion throws if the cell does not show a
      ' plain integer.
      nTemplateRevision = Convert.ToInt32(xlRange.Text)

      'Get the template date
      xlRange = GetNamedRange(xlWorksheet, "TemplateDate", True)
      sTemplateDate = xlRange.Value.ToString.Trim

      'Get the DB version creation schema (and check it to see if the template is newer than the DB)
      xlRange = GetNamedRange(xlWorksheet, "DBVersionSchema", True)
      nDBVersionSchema = Convert.ToInt32(xlRange.Text)

      'Get the EXE version
      xlRange = GetNamedRange(xlWorksheet, "EXEVersion", True)
      sEXEVersion = xlRange.Value2.ToString.Trim

      ' Only the template revision and the database schema affect the result. The template date
      ' and executable version are read and nothing more.
      If m_nReportTemplateVersion > nTemplateRevision Then
        Return -1
      Else
        If m_DataMaster.oSQL.VersionSchema < nDBVersionSchema Then
          Return 1
        Else
          Return 0
        End If
      End If

    Catch ex As COMException

      ' On this COM error code, a revision that could not be read is still 0. Any report requiring
      ' a revision above 0 therefore gets -1, which leads to an update.
      If ex.ErrorCode = -2147352565 Then
        'INVALID INDEX, No Revision sheet or Named fields don't exist
        If m_nReportTemplateVersion > nTemplateRevision Then
          Return -1
        Else
          Return 0
        End If

      Else
        Throw ex
      End If

    End Try

  End Function

  ''' <summary>
  ''' Reads the shapefile's XML metadata and returns True only when there is exactly one Metadata
  ''' row whose Version parses as an integer at least SpatialShapeVersion. For example, Version "3"
  ''' against a requirement of 4 gives False. Any exception also gives False.
  ''' </summary>
  Public Function ShapefileIsCurrent(ByVal sFilePath As String, ByVal SpatialShapeVersion As Integer) As Boolean
    'Returns True if shapefile is current,
    'False if it is not

    If Not System.IO.File.Exists(sFilePath) Then Return False

    Try
      Dim shapefileDS As New DataSet()
      Dim shpReaderSettings As New System.Xml.XmlReaderSettings()
      ' The reader refuses DTDs and resolves no external resources, so only the file's own content
      ' is loaded.
      shpReaderSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
      shpReaderSettings.XmlResolver = Nothing
      Using shpReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(sFilePath, shpReaderSettings)
        shapefileDS.ReadXml(shpReader)
      End Using
      ' metadata table not there => needs update
      If Not shapefileDS.Tables.Contains("Metadata") Then Return False
      Dim t As DataTable = shapefileDS.Tables("Metadata")
      ' no rows or no column for version => needs update
      If Not t.Rows.Count = 1 Then Return False
      If Not t.Columns.Contains("Version") Then Return False
      Dim row As DataRow = t.Rows(0)
      ' version not entered => needs update
      If IsDBNull(row("Version")) Then Return False
      Dim sVersion As String = CStr(row("Version"))
      Dim nVersion As Integer
      If Not Integer.TryParse(sVersion, nVersion) Then Return False
      If nVersion >= SpatialShapeVersion Then Return True
      Return False

    Catch ex As Exception
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Looks up a name first in its sheet-qualified form, for example
  ''' "'_Revisions'!TemplateRevision". If that range's Value is Nothing, or bLookSheetFirst is
  ''' False, it uses the unqualified name. Lookup failures are passed on to the caller, where
  ''' TemplateIsCurrent handles the COM case.
  ''' </summary>
  Private Function GetNamedRange(ByRef xlSheet As Microsoft.Office.Interop.Excel.Worksheet, _
                                 ByVal sName As String, _
                                 ByVal bLookSheetFirst As Boolean) As Microsoft.Office.Interop.Excel.Range
    'Loads a named range on the WB or WS.  If bLookSheet first is set then the actual named
    '  value on the sheet is loaded.  If value isn't specified ot it doesn't found the value then
    '  the WB level named range is used to check the templates version data

    Dim sActualName As String = sName
    Dim oReturnRng As Microsoft.Office.Interop.Excel.Range
    Try

      If bLookSheetFirst Then
        'this will only search BOTH WB and WS levels
        sActualName = "'" & xlSheet.Name & "'!" & sName
        oReturnRng = xlSheet(sActualName)
        ' A range is accepted at sheet level only when its Value is not Nothing; otherwise the
        ' unqualified lookup below is used.
        If Not oReturnRng.Value Is Nothing Then
          Return oReturnRng
        End If
      End If

      'this will ONLY search at the WB level since it doesn't specify the sheet
      oReturnRng = xlSheet(sName)
      Return oReturnRng

    Catch ex As COMException
      Throw ex

    Catch ex As Exception
      Throw ex

    Finally

    End Try

  End Function 'GetNamedRange

  ''' <summary>
  ''' Tries the custom template folder first, then the default folder. If neither returns 0, the
  ''' template is downloaded into the default-folder path. A result of 1 (database older than the
  ''' template) also leads to a download.
  ''' </summary>
  Private Sub GetReportTemplate()
    'Will look first in the custom template folder
    m_sReportTemplateName = g_AppState.GetReportsTemplateCustomSubFolder() & "\ReportTemplate" & m_nReportID.ToString & ".xlt"
    If TemplateIsCurrent(m_sReportTemplateName) = 0 Then Return

    ' This assignment also decides where DownloadTemplateFromDB writes, because that method saves
    ' to m_sReportTemplateName.
    m_sReportTemplateName = g_AppState.GetReportsTemplateDefaultSubFolder() & "\ReportTemplate" & m_nReportID.ToString & ".xlt"
    If TemplateIsCurrent(m_sReportTemplateName) = 0 Then Return

    ' A failed download is reported here, and CreateExcelReport still goes on to open whatever is
    ' at the template path.
    Try
      g_AppState.OnSetStatusBarLabelText("Updating Report Template - Please Wait...")
      DownloadTemplateFromDB()
    Catch ex As Exception
      UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, True)
    End Try

  End Sub
  ''' <summary>
  ''' Runs the template procedure for m_nReportID and writes the returned binary to
  ''' m_sReportTemplateName, overwriting the file there. The command is disposed even when the
  ''' download fails.
  ''' </summary>
  Private Sub DownloadTemplateFromDB()

    'Create the SQL command
    Dim sqlComm As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand("spUIXLTemplateByID", m_DataMaster.oSQL.DBServer)
    Try
      'Step 2 Set Command Type
      sqlComm.CommandType = CommandType.StoredProcedure
      'Step 3 Set Params
      sqlComm.Parameters.Add(New SqlParameter("ID", m_nReportID.ToString))
      'Step 4 - Execute the command
      DatabaseUtils.DownloadVarbinaryFromSQLDB(m_sReportTemplateName, sqlComm)
    Finally
      sqlComm.Dispose()
    End Try

  End Sub

  ''' <summary>
  ''' Downloads the shapefile archive for SpatialReportID to ShapefilePath, extracts it into the
  ''' same folder and then deletes the archive. If extraction throws, the archive stays on disk and
  ''' the error goes to the caller.
  ''' </summary>
  Private Sub DownloadShapefileFromDB(ByVal ShapefilePath As String)
    'ShapefilePath is the zip file path
    Dim sqlComm As System.Data.SqlClient.SqlCommand = New SqlCommand("spUIShapefileBySpatialReportID", m_DataMaster.oSQL.DBServer)
    Dim fastzip As New FastZip()
    Try
      'Step 2 Set Command Type
      sqlComm.CommandType = CommandType.StoredProcedure
      'Step 3 Set Params
      sqlComm.Parameters.Add(New SqlParameter("SpatialReportID", SpatialReportID.ToString))
      'Step 4 - Execute the command
      DatabaseUtils.DownloadVarbinaryFromSQLDB(ShapefilePath, sqlComm)
      ' Extraction writes into the shapefile folder, where the .xml version file that
      ' ShapefileIsCurrent reads on later runs is expected.
      fastzip.ExtractZip(ShapefilePath, Path.GetDirectoryName(ShapefilePath), "")
      File.Delete(ShapefilePath)
    Finally
      sqlComm.Dispose()
      fastzip = Nothing
    End Try

  End Sub

  ''' <summary>
  ''' Prepares text for a cell. Characters at code 31 or below, or 127 or above, become spaces; runs
  ''' of spaces are collapsed; a space before ".", "," or ";" is removed; and the result is cut to
  ''' 900 characters and trimmed. If any step throws, the original text is only cut and trimmed.
  ''' </summary>
  Private Function CleanString(ByVal strEdit As String) As String
    Dim ch As Char
    Dim strBuilder As New StringBuilder(strEdit)

    Try
      For idx As Integer = 0 To strBuilder.Length - 1
        ch = strBuilder.Chars(idx)
        ' Replace changes every occurrence of that character, not only the one at idx. Accented
        ' and other non-ASCII letters are also turned into spaces.
        If ((ch.CompareTo(Chr(31)) <= 0) Or (ch.CompareTo(Chr(127)) >= 0)) Then
          strBuilder.Replace(ch, " ")
        End If
      Next

      'Replace sequential spaces with single space
      Dim oldSize As Integer
      Dim newSize As Integer
      ' One Replace pass can leave pairs behind, for example four spaces become two, so the loop
      ' repeats until the length stops changing. For example, tab, tab, "b ." becomes "b ." once
      ' the spaces are collapsed, and then "b." in the next step.
      Do
        oldSize = strBuilder.Length
        strBuilder.Replace("  ", " ")
        newSize = strBuilder.Length
      Loop While ((oldSize - newSize) <> 0)

      'replace spaces immediately preceding punctuation marks
      strBuilder.Replace(" .", ".")
      strBuilder.Replace(" ,", ",")
      strBuilder.Replace(" ;", ";")

      ' Cutting happens before trimming, so the result is never longer than 900 characters and can
      ' be shorter once leading or trailing spaces are removed.
      CleanString = Trim(Left(strBuilder.ToString, 900))

    Catch ex As Exception
      CleanString = Trim(Left(strEdit, 900))
    End Try

  End Function

#End Region 'Private Methods

End Class

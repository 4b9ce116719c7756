Imports System.Globalization
Imports System.Xml

Public Class DataMaster
  Public Const iMACHINE_DATE_CONSTANT As Integer = 1

  Public Enum enumDeleteStatus
    DELETED_SUCCESS = 0
    DELETE_FAILED = -9999
  End Enum

  Public Enum enumMACHINE_DATE_CONSTANTS
    ''' <summary>
    ''' USE_SHORT follows iMACHINE_DATE_CONSTANT. Changing the constant also changes this enum
    ''' value.
    ''' </summary>
    USE_SHORT = iMACHINE_DATE_CONSTANT
    USE_LONG = 2
  End Enum

  Public Enum enumNullableIntForSQLtrigger
    '-- issues with having ' and " in SQL script. Need a matched pair (bookends) if want to use.... these need to be the same
    '    everywhere in script and change in mdataConstants also. 
    INTEGER_NULL_EQUIVALENT = -99878
  End Enum

  Public Enum enumOutputWriteStatus
    SUCCESS = 0
    FAILURE = 1
    WroteOK = SUCCESS
    FailedWrite = FAILURE
    eOk = SUCCESS
    WriteSuccess = SUCCESS
    FINISHED_WITH_ALL_SUCCESSFULL_WRITES = SUCCESS
    eSaveNotOk = FAILURE
    ERR_UPDATING_DB = FAILURE
    FINISHED_WITH_FAILED_WRITES = FAILURE
    Fail = FAILURE
    Undefined = FAILURE
    Unknown = FAILURE
  End Enum

  Private m_oSQL As CDT
  Private m_Owner As String
  Private m_dFormat As New DateTimeFormatInfo()
  Private gDateFormat As DateTimeFormatInfo

  Public Enum enumMetaDataType
    ePMIndicator = 1
    eInputAssumptions = 2
    eHazardThresholds = 3

    '--for use in DataMaster where metadata is also stored for Physical Data
    ' but not being returned by Zoom. Can't seem to make a second MetaDataType for the same DataKind.
    ' -----otherwise we may want to add two EnumMetadataTypes, one for PMI Detail Report (EVERY PMI and SUBPM defines parent) on it to human interpreters
    ' ---and other reader which is not as human parser friendly.
    ePhysicalData = -1000
    '-- for every data kind, we'll note it in DataOut_DataKinds, but the MetaDataTypeID will not be defined in this table, but here instead. 

    ' Callers' names: a data instance is an input assumption, a threshold set a hazard threshold.
    DataInstance = eInputAssumptions
    DataInstanceID = eInputAssumptions
    DataInstanceDetail = eInputAssumptions
    DataSet = eInputAssumptions
    FS_TWSettings = eInputAssumptions
    FS_Strata = eInputAssumptions
    XSecInfoInstace = eInputAssumptions
    RuleSet = eInputAssumptions
    wua = eInputAssumptions
    mdt_DataTable = eInputAssumptions
    mdtDouble = eInputAssumptions
    PM_Input = eInputAssumptions
    Threshold = eHazardThresholds
    ThresholdID = eHazardThresholds
    HazardThresholdID = eHazardThresholds
    ThresholdSetDetail = eHazardThresholds
    FS_TWThresholds = eHazardThresholds
    mdt_Threshold = eHazardThresholds
    ScalarValue = eHazardThresholds
    ThreshSeedStatus = eHazardThresholds
    Flow = ePhysicalData
    WaterTemperature = ePhysicalData
    Sediment = ePhysicalData
    MeanderMigration = ePhysicalData
    EC = ePhysicalData
    Stage = ePhysicalData
  End Enum

  Public Enum enumPMID
    eSacFC1 = 49
    eSacFC2 = 77
    eSacLWD = 76
    eSacBASW1 = 9
    eSacBASW2 = 10
    eSacGS1 = 13

    eSacCH1Winter = 26
    eSacCH1Steelhead = 32
    eSacCH1Spring = 38
    eSacCH1LFall = 20
    eSacCH1Fall = 14

    eSacCH3Winter = 28
    eSacCH3Steelhead = 34
    eSacCH3Spring = 40
    eSacCH3LFall = 22
    eSacCH3Fall = 16

    eSacCH6Winter = 31
    eSacCH6Steelhead = 37
    eSacCH6Spring = 43
    eSacCH6LFall = 25
    eSacCH6Fall = 19

    eSacCH5Winter = 30
    eSacCH5Steelhead = 36
    eSacCH5Spring = 42
    eSacCH5LFall = 24
    eSacCH5Fall = 18

    eSacCH2Winter = 27
    eSacCH2Steelhead = 33
    eSacCH2Spring = 39
    eSacCH2LFall = 21
    eSacCH2Fall = 15

    eSacCH4Winter = 29
    eSacCH4Steelhead = 35
    eSacCH4Spring = 41
    eSacCH4LFall = 23
    eSacCH4Fall = 17

    eDeltaDS1 = 65
    eDeltaDS2 = 66
    eDeltaDS4 = 68
    eDeltaLS1 = 105
    eDeltaInvD1 = 80
    eDeltaInvD2 = 81
    eDeltaInvD3 = 82
    eDeltaTW1 = 71
    eDeltaTW2 = 72
    eDeltaTW3 = 73
    eDeltaSS1 = 69

    eDeltaCH7Winter = 88
    eDeltaCH7Steelhead = 85
    eDeltaCH7Spring = 89
    eDeltaCH7LFall = 87
    eDeltaCH7Fall = 86

    eDeltaCH9Winter = 93
    eDeltaCH9Steelhead = 90
    eDeltaCH9Spring = 94
    eDeltaCH9LFall = 92
    eDeltaCH9Fall = 91

    eDeltaCH10Winter = 98
    eDeltaCH10Steelhead = 95
    eDeltaCH10Spring = 99
    eDeltaCH10LFall = 97
    eDeltaCH10Fall = 96

    'PMIDs of 499 and higher are reserved for note_hed type of PMIs

    '--fake PMIDs that are datakinds only used in DataMaster. Allows for efficient
    'data retrieval by DataKindID instead of by DataType, heirarchy, DataInst or dataThreshID....
    eDATA_ZionFlow = 1
    eDATA_MatrixFlow = 3
    eDATA_ZionWatTemp = 2
    eDATA_MatrixWatTemp = 4
    eDATA_ZionStage = 503
    eDATA_MatrixStage = 504
    eDATA_ZionEC = 500
    eDATA_MatrixEC = 501
    eDATA_Sediment = 6
    eDATA_MeanderBankErosion = 502

    ' Names the models and SubmodelFactory use for the IDs above.
    Riparian = eSacFC1
    RiparianAnnualRollup_Mortality = eSacFC2
    pmidLwdWaterway = eSacLWD
    PMID_TW1 = eDeltaTW1
    PMID_TW2 = eDeltaTW2
    PMID_TW3 = eDeltaTW3
    FSLS1_ABUNDANCE_INDEX = eDeltaLS1
    DS1_DeltaSmelt = eDeltaDS1
    DS2_DeltaSmelt = eDeltaDS2
    DS4_DeltaSmelt = eDeltaDS4
    BankSwallow = eSacBASW1
    BankSwallow_NoESTSafeguards = eSacBASW2
    GreenSturgeon = eSacGS1
    DeltaSmelt = eDeltaDS1
    WBR_TJBR_DO = eDeltaDS2
    DeltaSmeltExportCurve = eDeltaDS4
    CTidalWetlands = eDeltaTW1
    CTidalWetlands_NSS = eDeltaTW2
    TidalWetlands = eDeltaTW3
    LongFinSmelt = eDeltaLS1
    ' SubmodelFactory's other PMIDs, each a value of its own.
    DCC_Iterative = 200
    FMWT = 201
    CWUASpawning = 202
    CWUASpawning_NSS = 203
    CWUASpawning_NoESTSafeguards = 204
    CWUASpawning_Future = 205
    CWUASpawning_NoESTSafeguards_Future = 206
    CWUARearing = 207
    CWUARearing_NSS = 208
    CWUARearing_NoESTSafeguards = 209
    CWUARearing_Future = 210
    CWUARearing_NoESTSafeguards_Future = 211
    CEggSurvival = 212
    CEggSurvival_NSS = 213
    CEggSurvival_NoESTSafeguards = 214
    CEggSurvival_Future = 215
    CEggSurvival_NoESTSafeguards_Future = 216
    CJuvStranding = 217
    CJuvStranding_NSS = 218
    CJuvStranding_NoESTSafeguards = 219
    CJuvStranding_Future = 220
    CJuvStranding_NoESTSafeguards_Future = 221
    CReddScour = 222
    CReddScour_NSS = 223
    CReddScour_NoESTSafeguards = 224
    CReddScour_Future = 225
    CReddScour_NoESTSafeguards_Future = 226
    CReddDewater = 227
    CReddDewater_NSS = 228
    CReddDewater_NoESTSafeguards = 229
    CReddDewater_Future = 230
    CReddDewater_NoESTSafeguards_Future = 231
    DSM2Hydro = 232
    DSM2QUAL = 233
    FPTDelta = 234
    DSM2Particle = 235
    RiparianInitiation = 236
    RBDDInitialConditions = 237
    CWQMProjectedDMs = 238
    Dayflow = 239
    FPTDeltaExpCntrl = 240
    FPTDeltaExpExist = 241
    FPTDeltaExpFuture = 242
    RBDD = 243
    LSJRM = 244
    SacRiverRegionalizedAspCurve = 245
    StgIncreaseUnmetDMs = 246
    RiparianInitiationHighPulse = 247
    StaticSacFlow = 248
    StaticDeltExportFlow = 249
    StaticSanJoaquinFlow = 250
    LSJRM_MedWY = 251
    LSJRM_Orig_MedWY = 252
    LSJRM_OptimApril_MedWY = 253
    LSJRM_OptimMay_MedWY = 254
    WBR_TJBR_Juv_DO = 255
    SplittailSpawningHabExtent = 256
    WBR_TJBR_SalmonSurv = 257
    CWQMFuture = 258
    RiparianInitiationMoveSTS = 259
    RiparianMoveSTS = 260
    RiparianHighPulse = 261
    CWQMExist = 262
    CWQMFutureMinRelease8000TAF = 263
    CWQMFutureSWPDMIN07 = 264
    CWQMFutureSWPDMAX07 = 265
    CWQMExistCPPMIN07 = 266
    CWQMFutureCPPMIN07_401 = 267
    CWQMFutureCPPMIN07_4011500 = 268
    CWQMFutureCPPMIN07_8000TAF = 269
    CSDeltaSmolt = 270
    CSDeltaSmolt_NSS = 271
    CSDeltaSmolt_NoESTSafeguards = 272
    CSDeltaSmolt_Future = 273
    CSDeltaSmolt_NoESTSafeguards_Future = 274
    CSDeltaSmolt_Iterative = 275
    CSDeltaSmolt_NSS_Iterative = 276
    CSDeltaSmolt_NoESTSafeguards_Iterative = 277
    CSDeltaSmolt_Future_Iterative = 278
    CSDeltaSmolt_NoESTSafeguards_Future_Iterative = 279
    CSDeltaSmolt_Sens01 = 280
    CSDeltaSmolt_Sens02 = 281
    CSDeltaSmolt_Sens03 = 282
    CSDeltaSmolt_Sens04 = 283
    CSDeltaSmolt_Sens05 = 284
    DailyTrucking = 285
    AltWhisperMoS = 286
    Granular = 287
  End Enum

  Public Sub New()
    '-- open this connection at initialization of this class? Only do we do something....
    m_oSQL = New CDT(CDT.enumSQLConnectionForced.NO_PassInfoDynamic, "", _
                     CDT.enumSQLConnectionType.StandardLogin, MDataConstants.sDB_DBNAME, MDataConstants.sDB_USERNAME, _
                     MDataConstants.sDB_PASSWORD, MDataConstants.sDB_SERVER, "SSPI", "False")
    '--may not need that connection, but for the load of the ZFC_MET report it could matter. Don't know.

    gDateFormat = New DateTimeFormatInfo()
    gDateFormat = Me.DateFormat
  End Sub

  Public ReadOnly Property oSQL As CDT
    Get
      Return m_oSQL
    End Get
  End Property

  Public ReadOnly Property ConnectionString As String
    Get
      '--provided for use by MetaDataXchange where we bul kinserts are faster using XML 
      '  and BulkInsert statements instead of using SQLDataAdapter
      '--using the top level SQL class CDT, it already existed. MDataMaster will inherit this class 
      ' and we'll not rewite it for every level of abstraction that we define.
      Return oSQL.ConnectionString
    End Get
  End Property

  Public ReadOnly Property DateFormat As System.Globalization.DateTimeFormatInfo
    Get
      '-- heres an example of one way people were storing the DATE data in Oracle DB and other
      'systems which were being transformed in this class to be imported into the SQl server
      'db. Initially only the US standard MM/DD/YYYY format was used in this process. To 
      'give programmers other options, MDataMaster now provides for the standard .NET
      ' implementation to handle conversions to other Date String format. Below is an example
      'of defining how to handle dates for arbitrary format conversion.
      '--note that this type of definition is also made with the sql command set_dateformat() directive.
      '  that is implemented in ssubs database engine where we are logging into, bultkinserting to, and 
      '  pulling data out of for metadata help. 
      m_dFormat.DateSeparator = "/"
      m_dFormat.YearMonthPattern = "MMMM/yyyy"
      m_dFormat.MonthDayPattern = "dd/MMMM"
      m_dFormat.LongDatePattern = "dd/MMMM/yyyy"
      Return m_dFormat
    End Get
  End Property

  Public Property Owner As String
    Get
      ' Nothing, empty or blank owners are replaced with "anonymous". The replacement is stored,
      ' so later reads return it too.
      If Trim(m_Owner) = "" Then
        m_Owner = "anonymous"
      End If
      Return m_Owner
    End Get
    Set(ByVal value As String)
      m_Owner = value
    End Set
  End Property


  '- this prop needs to be set in the bulkupdate process in order to keep a record 
  '- of what reports are in the metadata_ScenDetails. It preloads the definition of 
  '- the src table for bulkinserts which needs to be in agreement for all
  '-callers of this method set of methods.
  Private m_dtScenarioDetails As DataTable
  Public Property ScenarioDetails As DataTable
    Get
      Return m_dtScenarioDetails
    End Get
    Set(ByVal value As DataTable)
      m_dtScenarioDetails = value
    End Set
  End Property

  Public Sub ViewDataTable(ByVal dt As DataTable, Optional ByVal iNumRowsToShow As Object = "")
    '-- let the developer set how many rows of data to view.
    '' highly generic subroutine to open the ENTIRE contents of a datatable
    Dim iMaxRows As Integer
    Dim bShowOnlyTopRows As Boolean = False
    ' An empty, non-numeric or zero value shows all rows. A positive number N stops after N rows.
    If Len(CStr(iNumRowsToShow)) > 0 Then If IsNumeric(iNumRowsToShow) Then iMaxRows = CInt(iNumRowsToShow) : bShowOnlyTopRows = True

    '--for each row
    ' --for each column
    ' display rows and columns result for this row of data
    Try
      Dim oDC As DataColumn
      Dim oDR As DataRow
      Dim iColIdx As Integer
      Dim iRowIdx As Integer = 0
      ' Any exception, such as dt being Nothing, ends the loop silently.
      For Each oDR In dt.Rows
        iColIdx = 0
        For Each oDC In dt.Columns
          Dim var As Object = oDR(oDC)
          If Trim(var.ToString) = "" Then var = "(null)"
          iColIdx = iColIdx + 1
        Next
        iRowIdx = iRowIdx + 1
        If iRowIdx <= dt.Rows.Count - 1 Then

        End If
        ' iRowIdx is at least 1 here, so iMaxRows = 0 never ends the loop early.
        If bShowOnlyTopRows AndAlso iRowIdx = iMaxRows Then Exit For
      Next
    Catch ex As Exception
    End Try

  End Sub

  Public Function ScenDetailsExist(ByRef dtDataTable As DataTable, ByVal RunID As Integer, _
  ByVal DataKindID As Integer, ByVal MetaDataTypeID As DataMaster.enumMetaDataType, _
  ByVal DataInst_ThreshID As Integer) As Boolean
    Try
      Dim bCriticalDataInstExists As Boolean = False
      Dim strFilter As String
      ' The integer values are quoted, and DataTable.Select converts them to each column's type
      ' when comparing.
      strFilter = "RunID = '" & RunID.ToString & _
          "' AND DataKindID = '" & DataKindID.ToString & "' AND MetaDataTypeID = '" & Convert.ToInt32(MetaDataTypeID).ToString & _
          "' AND DataInst_ThreshID = '" & DataInst_ThreshID.ToString & "'"

      '--something must be found to be returned
      Dim drDataRows() As DataRow = dtDataTable.Select(strFilter)
      ' A match needs all four keys. If Select throws, the exception is passed to ProcessException
      ' and the function returns its default of False.
      If drDataRows.Length > 0 Then ScenDetailsExist = True Else ScenDetailsExist = False
      drDataRows = Nothing
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
    End Try
  End Function


  Public Sub DocumentScenDetails(ByRef dtScenarioDetails As DataTable, ByVal RunID As Integer, _
      ByVal DataKindID As Integer, ByVal MetaDataTypeID As DataMaster.enumMetaDataType, _
      ByVal DataInst_ThreshID As Integer, ByVal IsDefinedByDataInstanceID As Boolean, _
      ByVal IsDefinedByThresholdID As Boolean)
    Try
      '-- verify if this row exists, if not...then, 
      ' -- not, add it to the datatable used to release the CentralStoreRecovery_ScenDetails.
      Dim strFilter As String
      strFilter = "RunID = '" & RunID.ToString & _
          "' AND DataKindID = '" & DataKindID.ToString & "' AND MetaDataTypeID = '" & Convert.ToInt32(MetaDataTypeID).ToString & _
          "' AND DataInst_ThreshID = '" & DataInst_ThreshID.ToString & "'"

      '--something must be found to be returned
      Dim drDataRows() As DataRow = dtScenarioDetails.Select(strFilter)
      ' Rows are unique on RunID, DataKindID, MetaDataTypeID and DataInst_ThreshID only. A repeat
      ' call with different IsDefinedBy flags leaves the first row's flags in place.
      If drDataRows.Length = 0 Then
        ' dtScenarioDetails must already have these six columns, or the assignments throw and the
        ' row is not added.
        Dim drSD As DataRow = dtScenarioDetails.NewRow
        drSD("RunID") = RunID
        drSD("DataKindID") = DataKindID
        drSD("MetaDataTypeID") = Convert.ToInt32(MetaDataTypeID)
        drSD("DataInst_ThreshID") = DataInst_ThreshID
        drSD("IsDefinedByDataInstanceID") = IsDefinedByDataInstanceID
        drSD("IsDefinedByThresholdID") = IsDefinedByThresholdID
        dtScenarioDetails.Rows.Add(drSD)
        drSD = Nothing
      Else
        '-- nothing to do, the record already exists
      End If
      '-- if it does, do nothing.
      drDataRows = Nothing
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
    End Try
  End Sub

  Public Sub WriteScenDetails(ByVal strSQLConnection As String, ByRef dtDataTable As DataTable)
    '--open up SQLBulkCopy Commands, 
    '-- Init the Bulk Copy APi, define desitination table and writeToSErver
    '-- close the connection
    Try
      ' With no column mappings, SqlBulkCopy matches columns by ordinal. The DataTable column
      ' order must therefore follow DataOut_MetaData_ScenDetails.
      Dim bulkCopy As SqlClient.SqlBulkCopy = _
           New SqlClient.SqlBulkCopy _
               (strSQLConnection, _
                SqlClient.SqlBulkCopyOptions.TableLock)
      Try
        bulkCopy.DestinationTableName = "DataOut_MetaData_ScenDetails"
        ' TableLock holds a bulk update lock on the destination table for the duration of the copy.
        bulkCopy.WriteToServer(dtDataTable)

      Finally
        ' Close the SqlBulkCopy instance
        bulkCopy.Close()
      End Try
      bulkCopy = Nothing
      '-- then clear the table forever
      dtDataTable.Clear()
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
    End Try
  End Sub

  Public Sub DeleteScenDetails(ByVal iRunID As Integer, ByVal DataKindID As Integer)
    Try
      ' Removes every row for this RunID and DataKindID, whatever its MetaDataTypeID or
      ' DataInst_ThreshID.
      Dim strDelCmd As String = "DELETE FROM DataOut_MetaData_ScenDetails WHERE " & _
"RunID = " & iRunID.ToString & " AND DataKindID = " & DataKindID.ToString

      oSQL.DoDelete(CommandType.Text, strDelCmd, "", False, Nothing, False)

    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
    End Try
  End Sub

  '  ''' RunID = 0 means we're using what has become the standard by me to refer to
  ' a 'base' or default run type simulation. It's used for experimental purposes. It is 
  '  ''' also possible to refer to this type of run as Life of Project(LOP) results for 
  ' a given simulation. RunID = 0 is the master control value for all model output results.
  '''
  Public Function SaveModelOutputTemperature(ByRef dsTemperatureModelOutput As DataSet) As enumOutputWriteStatus
    Dim dsTemperatureModelOutput_Temp As New DataSet
    Dim strSQLCommand As String
    Dim strStoredProc As String = "spXMLBulkInsert_TemperatureOUTPUT"
    '-- only allow one table to be loaded by this string only.
    If dsTemperatureModelOutput.Tables.Count > 1 Then Return enumOutputWriteStatus.FAILURE
    Try
      Dim strDocumentString As String
      Dim strRowPattern As String
      '-- open up these threshID to DataInst_dataKindID mappings in Metadataxchange.vb
      Dim iRdx As Integer, idx As Integer, iLoop As Integer

      '--Get rows from first table in dataset.
      Dim iNumRows As Integer = dsTemperatureModelOutput.Tables(0).Rows.Count

      '--force there to be only one table in the DataSet, as this implementation is designed to 
      '-- produce that.
      dsTemperatureModelOutput_Temp = dsTemperatureModelOutput
      ' These names make GetXml emit InsertRows/R elements, which is the only shape strRowPattern
      ' selects.
      dsTemperatureModelOutput_Temp.DataSetName = "InsertRows"
      dsTemperatureModelOutput_Temp.Tables(0).TableName = "R"

      '--Inputs and parameters into XPath formatted string for XML Node to read into Columnname/Data Value Pairs
      ' filter for a single column
      ' = MAX(Col1, Col2...,Coln)
      strRowPattern = "/InsertRows/R"

      strDocumentString = dsTemperatureModelOutput_Temp.GetXml

      Dim aXMLDoc As New XmlDocument
      aXMLDoc.PreserveWhitespace = True
      aXMLDoc.LoadXml(strDocumentString)


      '--return the nodes matching XPath pattern . Loop through all these and 
      ' grab the columnValue and ColumnName from them given my node knowledge
      '--XmlJoining is fast and collaborative
      Dim aNodes As XmlNodeList
      aNodes = aXMLDoc.SelectNodes(strRowPattern)

      Dim aNode As XmlNode
      Dim dInputDate As DateTime = Nothing
      For Each aNode In aNodes
        ' TheDate is parsed with the current culture. A row with no TheDate element, or text that
        ' will not parse, throws and the method returns FAILURE.
        dInputDate = CType(aNode.Item("TheDate").InnerText, Date)
        ' Going through ToShortDateString drops any time of day. The result is a two-digit day, an
        ' abbreviated month name and a four-digit year, separated by slashes.
        aNode.Item("TheDate").InnerText = Format(CDate(dInputDate.ToShortDateString), "dd/MMM/yyyy")
      Next

      strDocumentString = aXMLDoc.OuterXml
      aXMLDoc.LoadXml(strDocumentString)

      ' {* per Insert command. 
      ' {* batches are per transaction, some are no marked as such (easier to debug. less network traffic,).  1 means this SQL Command string is COMMITTED at a time. 
      ' {* finally something you can do to use ParameterBinding without using SParameter objects.. NICE!!!
      ' {*When CommitCount = 1, Separate Transaction is created to EXECUTE this SQL command. 
      ' {*may be, (probably is, you need to know the parameter name)

      Dim iNumRowsPerCommandString As Integer = 150
      ' Always yields enough batches. CInt rounds to the nearest integer, and n/150 + 1 rounds to
      ' a whole number above n/150. For 225 rows, 225/150 + 1 = 2.5, which rounds to 2, and two
      ' batches of 150 cover 225. For 300 rows the result is 3, so the last batch carries only the
      ' empty root element.
      Dim iNumCommandStringsNeeded As Integer = CInt((iNumRows / iNumRowsPerCommandString) + 1)

      iRdx = 0
      If iNumCommandStringsNeeded < 1 Then iNumCommandStringsNeeded = 1
      '' check open connection or go
      If oSQL.DBServer.State <> ConnectionState.Open Then
        oSQL.DBServer.Open()
      End If
      Dim oTransProc As SqlClient.SqlTransaction
      oTransProc = oSQL.DBServer.BeginTransaction

      Try
        For iLoop = 1 To iNumCommandStringsNeeded
          ' needs only be here in order to view the whole string when debugging
          strDocumentString = "<" & dsTemperatureModelOutput_Temp.DataSetName & ">" & vbCr
          ' This literal is the real batch size. It must stay equal to iNumRowsPerCommandString, or
          ' rows are skipped or batches come out short.
          For idx = 1 To 150
            If iRdx <= iNumRows - 1 Then
              '--Add Row to XML document
              strDocumentString = strDocumentString & aNodes.Item(iRdx).OuterXml & vbCr
              iRdx = iRdx + 1
            End If
          Next
          strDocumentString = strDocumentString & "</" & dsTemperatureModelOutput_Temp.DataSetName & ">"

          ' The parameters are packed as name^value pairs joined by a bar.
          strSQLCommand = "@RowPattern^" & strRowPattern & "|" & "@XMLdoc^" & strDocumentString

          ' Every batch runs on the same oTransProc. The final argument is True only for the last
          ' batch (iLoop = iNumCommandStringsNeeded).
          oSQL.DoInsertCommand(CommandType.StoredProcedure, strStoredProc, strSQLCommand, _
                     False, True, _
                     oTransProc, _
                     iLoop = iNumCommandStringsNeeded)

        Next
      Catch
        oTransProc.Dispose()
        Throw
      End Try

      oTransProc = Nothing
      dsTemperatureModelOutput_Temp = Nothing

      '-- good practice to clean up the xmlNodeList after your done using it.
      aNodes = Nothing
      aNode = Nothing

      '-- clean up the xml document
      aXMLDoc = Nothing

      Return enumOutputWriteStatus.SUCCESS
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, False)
      Return enumOutputWriteStatus.FAILURE
    End Try
  End Function


  Public Function SaveModelOutputKokanee(ByRef dsKokaneeModelOutput As DataSet) As enumOutputWriteStatus
    Dim dsKokaneeModelOutput_Temp As New DataSet
    Dim strStoredProc As String = "spXMLBulkInsert_KokaneeOUTPUT"
    Dim strSQLCommand As String
    '-- only allow one table to be loaded by this string only.
    If dsKokaneeModelOutput.Tables.Count > 1 Then Return enumOutputWriteStatus.FAILURE
    Dim strDocumentString As String
    Dim strRowPattern As String

    Try
      '-- Get rows from first table in dataset.
      Dim iNumRows As Integer = dsKokaneeModelOutput.Tables(0).Rows.Count

      '--force there to be only one table in the DataSet, as this implementation is 
      '-- designed to produce that.
      dsKokaneeModelOutput_Temp = dsKokaneeModelOutput
      dsKokaneeModelOutput_Temp.DataSetName = "InsertRows"
      dsKokaneeModelOutput_Temp.Tables(0).TableName = "R"

      '--Inputs and parameters into XPath formatted string for XML Node to read into Columnname/Data Value Pairs
      ' filter for a single column
      ' = MAX(Col1, Col2...,Coln)
      strRowPattern = "/InsertRows/R"

      strDocumentString = dsKokaneeModelOutput_Temp.GetXml

      Dim aXMLDoc As New XmlDocument
      aXMLDoc.PreserveWhitespace = True
      aXMLDoc.LoadXml(strDocumentString)


      '-- return the nodes matching XPath pattern .
      ' -- Loop through all these and grab the columnValue and ColumnName from them given
      '-- my node knowledge
      '-- XmlJoining is fast and collaborative
      Dim aNodes As XmlNodeList
      aNodes = aXMLDoc.SelectNodes(strRowPattern)

      Dim aNode As XmlNode
      Dim dInputDate As DateTime = Nothing
      For Each aNode In aNodes
        ' Unparseable or missing TheDate throws, and the method returns FAILURE.
        dInputDate = CType(aNode.Item("TheDate").InnerText, Date)
        aNode.Item("TheDate").InnerText = Format(CDate(dInputDate.ToShortDateString), "dd/MMM/yyyy")
      Next

      strDocumentString = aXMLDoc.OuterXml
      aXMLDoc.LoadXml(strDocumentString)

      '   Doing whole year of data at once is noted to be very slow on the central store
      '  going to do a month's worth of data at a time and commit it to the database
      '---  per Insert command.
      '---  batches are per transaction, some are no marked as such (easier to debug.
      '---      less network traffic,.
      '  1 means this SQL Command string is COMMITTED at a time.
      '---  finally something you can do to use ParameterBinding without using
      '      SParameter objects.. NICE!!!
      '---  When CommitCount = 1, Separate Transaction is created to EXECUTE this SQL command.
      '----  this may be, (probably is, you need to know the parameter name)

      Dim iRdx As Integer, idx As Integer, iLoop As Integer
      Dim iNumRowsPerCommandString As Integer = 60
      ' With 60 rows per batch, 130 rows give 130/60 + 1 = 3.17, which rounds to 3 batches of 60,
      ' 60 and 10. Exactly 120 rows give 3 batches, the last one empty.
      Dim iNumCommandStringsNeeded As Integer = CInt((iNumRows / iNumRowsPerCommandString) + 1)

      iRdx = 0
      If iNumCommandStringsNeeded < 1 Then iNumCommandStringsNeeded = 1

      If oSQL.DBServer.State <> ConnectionState.Open Then
        oSQL.DBServer.Open()
      End If
      Dim oTransProc As SqlClient.SqlTransaction
      oTransProc = oSQL.DBServer.BeginTransaction

      Try
        For iLoop = 1 To iNumCommandStringsNeeded
          strDocumentString = "<" & dsKokaneeModelOutput_Temp.DataSetName & ">" & vbCr
          ' This literal must match iNumRowsPerCommandString (60). The batch count above is computed
          ' from that variable, but rows are taken by this loop.
          For idx = 1 To 60
            If iRdx <= iNumRows - 1 Then
              '--Add Row to XML document
              strDocumentString = strDocumentString & aNodes.Item(iRdx).OuterXml & vbCr
              iRdx = iRdx + 1
            End If
          Next
          strDocumentString = strDocumentString & "</" & dsKokaneeModelOutput_Temp.DataSetName & ">"

          strSQLCommand = "@RowPattern^" & strRowPattern & "|" & "@XMLdoc^" & strDocumentString

          ' All batches share oTransProc. True is passed as the last argument only on the final
          ' batch.
          oSQL.DoInsertCommand(CommandType.StoredProcedure, strStoredProc, strSQLCommand, _
                     False, True, _
                     oTransProc, _
                     iLoop = iNumCommandStringsNeeded)

        Next
      Catch
        oTransProc.Dispose()
        Throw
      End Try

      oTransProc = Nothing
      dsKokaneeModelOutput_Temp = Nothing

      '-- good practice to clean up the xmlNodeList after your done using it.
      aNodes = Nothing
      aNode = Nothing

      '-- clean up the xml document
      aXMLDoc = Nothing

      Return enumOutputWriteStatus.SUCCESS
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, False)
      Return enumOutputWriteStatus.FAILURE
    End Try
  End Function



  Public Function SaveModelOutputHydrology(ByRef dsHydrologyModelOutput As DataSet) As enumOutputWriteStatus
    Dim dsHydrologyModelOutput_Temp As New DataSet
    Dim strStoredProc As String = "spXMLBulkInsert_HydrologyOUTPUT"
    Dim strSQLCommand As String
    '-- only allow one table to be loaded by this string only.
    If dsHydrologyModelOutput.Tables.Count > 1 Then Return enumOutputWriteStatus.FAILURE
    Dim strDocumentString As String
    Dim strRowPattern As String

    Try
      '-- Get rows from first table in dataset.
      Dim iNumRows As Integer = dsHydrologyModelOutput.Tables(0).Rows.Count

      '--force there to be only one table in the DataSet, as this implementation is designed to 
      '-- produce that.
      dsHydrologyModelOutput_Temp = dsHydrologyModelOutput
      dsHydrologyModelOutput_Temp.DataSetName = "InsertRows"
      dsHydrologyModelOutput_Temp.Tables(0).TableName = "R"

      '--Inputs and parameters into XPath formatted string for XML Node to read into Columnname/Data Value Pairs
      ' filter for a single column
      ' = MAX(Col1, Col2...,Coln)
      strRowPattern = "/InsertRows/R"

      strDocumentString = dsHydrologyModelOutput_Temp.GetXml

      Dim aXMLDoc As New XmlDocument
      aXMLDoc.PreserveWhitespace = True
      aXMLDoc.LoadXml(strDocumentString)


      '--return the nodes matching XPath pattern . Loop through all these and grab the columnValue and ColumnName from them given 
      ' my node knowledge
      '--XmlJoining is fast and collaborative
      Dim aNodes As XmlNodeList
      aNodes = aXMLDoc.SelectNodes(strRowPattern)

      Dim aNode As XmlNode
      Dim dInputDate As DateTime = Nothing
      For Each aNode In aNodes
        ' Time of day is dropped, and each date is rewritten as dd/MMM/yyyy before batching.
        dInputDate = CType(aNode.Item("TheDate").InnerText, Date)
        aNode.Item("TheDate").InnerText = Format(CDate(dInputDate.ToShortDateString), "dd/MMM/yyyy")
      Next

      strDocumentString = aXMLDoc.OuterXml
      aXMLDoc.LoadXml(strDocumentString)

      '  Doing whole year of data at once is noted to be very slow on the central store
      '  going to do a month's worth of data at a time and commit it to the database
      '--  per Insert command.
      '--  batches are per transaction, some are no marked as such (easier to debug.
      '       less network traffic,).
      '--  1 means this SQL Command string is COMMITTED at a time. 
      '--  finally something you can do to use ParameterBinding without using
      '      SParameter objects.. NICE!!!
      '--   When CommitCount = 1, Separate Transaction is created to EXECUTE this SQL command.
      '      this may be, (probably is, you need to know the parameter name)

      Dim iRdx As Integer, idx As Integer, iLoop As Integer
      Dim iNumRowsPerCommandString As Integer = 60
      ' For 0 rows, 0/60 + 1 = 1, so one batch holding only the empty InsertRows element is still
      ' sent.
      Dim iNumCommandStringsNeeded As Integer = CInt((iNumRows / iNumRowsPerCommandString) + 1)

      iRdx = 0
      If iNumCommandStringsNeeded < 1 Then iNumCommandStringsNeeded = 1

      If oSQL.DBServer.State <> ConnectionState.Open Then
        oSQL.DBServer.Open()
      End If
      Dim oTransProc As SqlClient.SqlTransaction
      oTransProc = oSQL.DBServer.BeginTransaction

      Try
        For iLoop = 1 To iNumCommandStringsNeeded
          strDocumentString = "<" & dsHydrologyModelOutput_Temp.DataSetName & ">" & vbCr
          ' This literal must match iNumRowsPerCommandString (60), which the batch count is computed
          ' from.
          For idx = 1 To 60
            If iRdx <= iNumRows - 1 Then
              '--Add Row to XML document
              strDocumentString = strDocumentString & aNodes.Item(iRdx).OuterXml & vbCr
              iRdx = iRdx + 1
            End If
          Next
          strDocumentString = strDocumentString & "</" & dsHydrologyModelOutput_Temp.DataSetName & ">"

          strSQLCommand = "@RowPattern^" & strRowPattern & "|" & "@XMLdoc^" & strDocumentString

          ' All batches share oTransProc. True is passed as the last argument only on the final
          ' batch.
          oSQL.DoInsertCommand(CommandType.StoredProcedure, strStoredProc, strSQLCommand, _
                     False, True, _
                     oTransProc, _
                     iLoop = iNumCommandStringsNeeded)

        Next
      Catch
        oTransProc.Dispose()
        Throw
      End Try

      oTransProc = Nothing
      dsHydrologyModelOutput_Temp = Nothing

      '-- good practice to clean up the xmlNodeList after your done using it.
      aNodes = Nothing
      aNode = Nothing

      '-- clean up the xml document
      aXMLDoc = Nothing

      Return enumOutputWriteStatus.SUCCESS
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
      Return enumOutputWriteStatus.FAILURE
    End Try
  End Function

  Public Function SaveModelOutputSocioEcon(ByRef dsSocioEconModelOutput As DataSet) As enumOutputWriteStatus
    Dim dsSocioEconModelOutput_ As New DataSet
    Dim strStoredProc As String = "spXMLBulkInsert_SocioEconOUTPUT"
    Dim strSQLCommand As String
    '-- only allow one table to be loaded by this string only.
    If dsSocioEconModelOutput.Tables.Count > 1 Then Return enumOutputWriteStatus.FAILURE
    Dim strDocumentString As String
    Dim strRowPattern As String

    Try
      '-- Get rows from first table in dataset.
      Dim iNumRows As Integer = dsSocioEconModelOutput.Tables(0).Rows.Count
      '-- table in the DataSet, as this implementation is designed to 
      '-- produce that.
      dsSocioEconModelOutput_ = dsSocioEconModelOutput
      dsSocioEconModelOutput_.DataSetName = "InsertRows"
      dsSocioEconModelOutput_.Tables(0).TableName = "R"

      '--Inputs and parameters into XPath formatted string for XML Node to read into Columnname/Data Value Pairs
      ' filter for a single column
      ' = MAX(Col1, Col2...,Coln)
      strRowPattern = "/InsertRows/R"

      strDocumentString = dsSocioEconModelOutput_.GetXml

      Dim aXMLDoc As New XmlDocument
      aXMLDoc.PreserveWhitespace = True
      aXMLDoc.LoadXml(strDocumentString)


      '--return the nodes matching XPath pattern 
      ' Loop through all these and grab the columnValue and 
      ' ColumnName from them given 
      ' my node knowledge
      '--XmlJoining is fast and collaborative
      Dim aNodes As XmlNodeList
      aNodes = aXMLDoc.SelectNodes(strRowPattern)

      Dim aNode As XmlNode
      Dim dInputDate As DateTime = Nothing
      For Each aNode In aNodes
        ' Unparseable or missing TheDate throws, and the method returns FAILURE.
        dInputDate = CType(aNode.Item("TheDate").InnerText, Date)
        aNode.Item("TheDate").InnerText = Format(CDate(dInputDate.ToShortDateString), "dd/MMM/yyyy")
      Next

      strDocumentString = aXMLDoc.OuterXml
      aXMLDoc.LoadXml(strDocumentString)

      '  Doing whole year of data at once is noted to be very slow on the central store
      '  going to do a month's worth of data at a time and commit it to the database
      '--  per Insert command.
      '--  batches are per transaction, some are no marked as such (easier to debug.
      '       less network traffic,).
      '--  1 means this SQL Command string is COMMITTED at a time. 
      '--  finally something you can do to use ParameterBinding without using
      '      SParameter objects.. NICE!!!
      '--  When CommitCount = 1, Separate Transaction is created to EXECUTE this SQL command.
      '  this may be, (probably is, you need to know the parameter name)
      Dim iRdx As Integer, idx As Integer, iLoop As Integer
      Dim iNumRowsPerCommandString As Integer = 80
      ' With 80 rows per batch, exactly 80 rows give 80/80 + 1 = 2 batches, and the second holds
      ' no R elements.
      Dim iNumCommandStringsNeeded As Integer = CInt((iNumRows / iNumRowsPerCommandString) + 1)

      iRdx = 0
      If iNumCommandStringsNeeded < 1 Then iNumCommandStringsNeeded = 1

      If oSQL.DBServer.State <> ConnectionState.Open Then
        oSQL.DBServer.Open()
      End If
      Dim oTransProc As SqlClient.SqlTransaction
      oTransProc = oSQL.DBServer.BeginTransaction

      Try
        For iLoop = 1 To iNumCommandStringsNeeded
          strDocumentString = "<" & dsSocioEconModelOutput_.DataSetName & ">" & vbCr
          ' This literal must match iNumRowsPerCommandString (80), which the batch count is computed
          ' from.
          For idx = 1 To 80
            If iRdx <= iNumRows - 1 Then
              '--Add Row to XML document
              strDocumentString = strDocumentString & aNodes.Item(iRdx).OuterXml & vbCr
              iRdx = iRdx + 1
            End If
          Next
          strDocumentString = strDocumentString & "</" & dsSocioEconModelOutput_.DataSetName & ">"

          strSQLCommand = "@RowPattern^" & strRowPattern & "|" & "@XMLdoc^" & strDocumentString

          ' All batches share oTransProc. True is passed as the last argument only on the final
          ' batch.
          oSQL.DoInsertCommand(CommandType.StoredProcedure, strStoredProc, strSQLCommand, _
                     False, True, _
                     oTransProc, _
                     iLoop = iNumCommandStringsNeeded)

        Next
      Catch
        oTransProc.Dispose()
        Throw
      End Try

      oTransProc = Nothing
      dsSocioEconModelOutput_ = Nothing

      '-- good practice to clean up the xmlNodeList after your done using it.
      aNodes = Nothing
      aNode = Nothing

      '-- clean up the xml document
      aXMLDoc = Nothing

      Return enumOutputWriteStatus.SUCCESS
    Catch ex As Exception
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, False)
      Return enumOutputWriteStatus.FAILURE
    End Try
  End Function

  Public Function GetSpatialReportInfo(ByVal iSpatialReportID As Integer) As DataSet
    '--Make datatable 'Report' with records that match the iSpatialReportID
    '--Fill datatables 'SymbologyRules', 'SymbologyCriteria', 'Symbology', 'Popup' and 'PopupFields'
    '-- from their stored procs

    'stored procedures and table names
    Dim dsSpatialReportInfo As DataSet
    Dim strStoredProc_Report As String = "spUISpatialReportInfo"
    Dim strStoredProc_SymbologyRules As String = "spUISpatialSymbologyRules"
    Dim strStoredProc_SymbologyCriteria As String = "spUISpatialSymbologyCriteria"
    Dim strStoredProc_Symbology As String = "spUISpatialSymbology"
    Dim strStoredProc_Popup As String = "spUISpatialPopup"
    Dim strStoredProc_PopupFields As String = "spUISpatialPopupFields"
    Dim strSQLCommand As String = ""
    Dim strTable_Report As String = "Spatial_Report"
    Dim strTable_SymbologyRules As String = "Spatial_SymbologyRules"
    Dim strTable_SymbologyCriteria As String = "Spatial_SymbologyCriteria"
    Dim strTable_Symbology As String = "Spatial_Symbology"
    Dim strTable_Popup As String = "Spatial_Popup"
    Dim strTable_PopupFields As String = "Spatial_PopupFields"
    '-- MAKE CALL To database engine

    Try
      '*****Define the tables in the dataset ******
      strSQLCommand = "@InSpatialReportID^" & iSpatialReportID.ToString
      ' The Report table is created first, and the other five tables are appended after it in a
      ' fixed order.
      dsSpatialReportInfo = oSQL.CreateDataSet(CommandType.StoredProcedure, strStoredProc_Report, strTable_Report, strSQLCommand)
      ' Copy gives a table that belongs to no other DataSet. Tables.Add throws for a table that
      ' already has one.
      dsSpatialReportInfo.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, strStoredProc_SymbologyRules, strTable_SymbologyRules, strSQLCommand).Copy)
      dsSpatialReportInfo.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, strStoredProc_SymbologyCriteria, strTable_SymbologyCriteria, strSQLCommand).Copy)
      ' This is the only call made without the @InSpatialReportID parameter.
      dsSpatialReportInfo.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, strStoredProc_Symbology, strTable_Symbology, "").Copy)
      dsSpatialReportInfo.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, strStoredProc_Popup, strTable_Popup, strSQLCommand).Copy)
      dsSpatialReportInfo.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, strStoredProc_PopupFields, strTable_PopupFields, strSQLCommand).Copy)

      '--return dataset for caller process Return dataset
      Return dsSpatialReportInfo
    Catch ex As Exception
      ' After an exception the function returns Nothing, so callers must check before reading
      ' tables.
      ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
    End Try
  End Function
End Class 'DataMaster

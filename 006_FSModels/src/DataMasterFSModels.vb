' Gives the fish-scenario models their database access: each public method runs one or more stored
' procedures through the shared oSQL object, passing parameters as one string of "@Name^value"
' pairs joined by "|". Readers stack one table per procedure into a DataSet in call order, the
' first from CreateDataSet and the rest as copies of MakeDataTable results, so callers find tables
' by position or by the names passed in. Output follows a get-structure, fill, save cycle: a
' structure method returns a row-less table from a copy procedure, and a save method sends the
' filled rows either as XML in 280-row blocks on one SqlTransaction of oSQL.DBServer or, for two
' tables, through SqlBulkCopy. Delete, run and rollup methods execute procedures and discard their
' results. Every exception caught inside a method goes to ProcessException and becomes Nothing,
' eSaveNotOk, a failure code or a silent return, and is not rethrown.
Imports DataMaster
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Xml

''' <summary>
''' oSQL is not declared in this class, yet every database call below goes through it, and the XML
''' saves also take its DBServer connection, opening it when it is not open and never closing it, so
''' later calls find it open.
''' </summary>
Public Class DataMasterFSModels
    Inherits DataMaster.DataMaster

    ''' <summary>
    ''' Number of location slots BASW2Run sends; it reads indexes 0 to 3 of each of its four arrays,
    ''' so an array with fewer than four elements makes it throw and return -1.
    ''' </summary>
    Public Const mk_nBASW2MaxLocations As Integer = 4
    Public Const mk_nWUASpawningMaxLocations As Integer = 5
    ''' <summary>
    ''' Custom format used by the spawning, rearing, redd dewatering, juvenile stranding, egg-to-fry
    ''' and redd scour saves when rewriting dates; 5 March 2001 at midnight becomes
    ''' 2001-03-05T00:00:00, keeping the time part and a fixed year-month-day order, unlike the
    ''' dd/MMM/yyyy rewrite used by the other saves.
    ''' </summary>
    Public Const mk_sISO8601DateFormat As String = "yyyy-MM-ddTHH:mm:ss"                    'ISO 8601 date format


#Region "FAWOutput Fish Scenarios database GetFishData"

    Public Function FSDataSet(ByVal nRunID As Integer, ByVal nPMID As enumPMID, ByVal sLocations As String) As DataSet
        Dim sTblFSLocationsName As String = "spFSLocations"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            ' Convert.ToInt32 turns the enumPMID member into its integer so the parameter text
            ' holds that number; a member with value 5 gives "@PMID^5".
            sParams = "@PMID^" & Convert.ToInt32(nPMID).ToString
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sTblFSLocationsName, sLocations, sParams)

            Return dsReturn

        Catch ex As Exception
            ' Exceptions are handed to ProcessException with the declaring type and method name
            ' taken by reflection, then execution falls through to the Return Nothing below; every
            ' method in this class handles exceptions in its Try this same way instead of
            ' rethrowing.
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the single settings table from spFS_GetRiparianSettings keyed by the data instance ID;
    ''' sTblName1 lets a caller rename the result table. On an exception dsReturn is reset to
    ''' Nothing so the final Return yields Nothing.
    ''' </summary>
    Public Function GetRiparianSettings(ByVal iFremontCottonID As Integer, _
                                      Optional ByVal sTblName1 As String = "FS_Riparian") As DataSet
        'get model scenario settings for modeType; read scenario data from database

        Dim sSPName1 As String = "spFS_GetRiparianSettings"
        Dim sParams1 As String = ""    '"" = no parameters

        Dim dsReturn As DataSet

        Try
            ' Convert.ToString of an Integer gives plain digits, so an ID of 42 sends
            ' "@DataInstanceID^42".
            sParams1 = "@DataInstanceID^" & Convert.ToString(iFremontCottonID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    Public Function GetRiparianCrossSections(ByVal iCrossSectionDataInstance As Integer, _
                                           Optional ByVal sTblName1 As String = "FS_RiparianCrossSections", _
                                           Optional ByVal sTblName2 As String = "FS_UniqueCrossSections") As DataSet
        'get model scenario settings for modeType; read scenario data from database

        Dim sSPName1 As String = "spFS_GetRiparianCrossSections"
        Dim sSPName2 As String = "spFS_GetRiparianUniqueCrossSections"
        Dim sParams As String = ""
        Dim dsReturn As DataSet


        Try
            sParams = "@CrossSectionDataInstance^" & Convert.ToString(iCrossSectionDataInstance)

            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)
            ' Copy gives a DataTable that belongs to no DataSet, so Tables.Add accepts it whatever
            ' holds the table MakeDataTable returned; every multi-table reader in this class
            ' stacks its later tables with this same Copy-then-Add step.
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblName2, sParams).Copy())

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    ''' <summary>
    ''' Loads site information for one cross section into a single table; on error Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetXSecSiteInformation(ByVal iDataInstanceID As Integer, ByVal iCrossSectionID As Integer, _
                                           Optional ByVal sTblName1 As String = "Physical_XSecSiteInformation") As DataSet
        'get site information for the selected cross section

        Dim sSPName1 As String = "spPhysical_GetXSecSiteInformation"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ' Both IDs go into one pipe-joined string, so IDs 7 and 12 give
            ' "@DataInstanceID^7|@CrossSectionID^12".
            sParams1 = "@DataInstanceID^" & Convert.ToString(iDataInstanceID) & _
                        "|@CrossSectionID^" & Convert.ToString(iCrossSectionID)

            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)

            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return ds
    End Function

    Public Function GetRiparianSuccessfulInitYrs(ByVal iRunID As Integer, _
                                             Optional ByVal sTblName1 As String = "SuccessfulInitYrs") As DataSet
        Dim sSPName1 As String = "spFSRiparian_SuccessfulInitiationYrs"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@RunID^" & Convert.ToString(iRunID)

            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns the maximum flow found by spFSRiparian_ScourVulnerablePeriodMaxFlow between the two
    ''' vulnerability dates as a single table, or Nothing on error.
    ''' </summary>
    Public Function GetRiparianScourVulnerabilityMaxQ(ByVal iRunID As Integer, _
                                            ByVal dtDateStartVulnerable As Date, ByVal dtDateEndVulnerable As Date, _
                                            Optional ByVal sTblName1 As String = "MaxQDuringVulnerability") As DataSet
        Dim sSPName1 As String = "spFSRiparian_ScourVulnerablePeriodMaxFlow"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            ' Convert.ToString on a Date uses the current culture's date and time format, so the
            ' procedure receives the dates in whatever order and separators the machine's culture
            ' gives.
            sParams = "@RunID^" & Convert.ToString(iRunID) & _
                        "|@dtDateStart^" & Convert.ToString(dtDateStartVulnerable) & _
                        "|@dtDateEnd^" & Convert.ToString(dtDateEndVulnerable)

            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

#Region "Fremont Cottonwood FSOut (initiation, habitat, mortality, scour hazard)  "

    ''' <summary>
    ''' Produces a row-less table with the riparian output columns: the copy procedure supplies the
    ''' columns and the rows it returned are cleared. The table is looked up by sTblName1, the same
    ''' name handed to CreateDataSet; any failure, including a Nothing lookup that makes Clear
    ''' throw, returns Nothing.
    ''' </summary>
    Public Function GetRiparianOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_Riparian") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_Riparian"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ' Clear drops rows but keeps columns and their types, so the caller fills a table
            ' whose layout matches the procedure's result.
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Writes the rows of the one table in dsRiparianOutput through spFS_XMLBulkSaveRiparianOutput:
    ''' the table becomes XML, column tags are shortened to single letters, each date is rewritten,
    ''' and the rows go in blocks of at most 280 on one SqlTransaction, the last block call carrying
    ''' True as its final argument. Returns eOk when every block call returns without throwing and
    ''' eSaveNotOk otherwise. The other XML bulk saves in this class follow this same sequence with
    ''' their own procedure, letter set and date handling.
    ''' </summary>
    Public Function SaveRiparianModelOutput(ByRef dsRiparianOutput As DataSet) As enumOutputWriteStatus
        'save riparian output; uses sp that does an XML bulk save

        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveRiparianOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        ' This check runs before the Try, so a Nothing argument throws a NullReferenceException
        ' straight to the caller, while a DataSet with more than one table is refused without
        ' touching the database; a DataSet with no tables fails inside the Try when Tables(0)
        ' throws.
        If dsRiparianOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            ' Row count is taken before any renaming; it bounds the block loop below and must
            ' equal the number of R nodes SelectNodes finds, one per DataRow.
            nCountOutputRows = dsRiparianOutput.Tables(0).Rows.Count
            ' Plain reference assignment: dsXMLBulkSave is the caller's DataSet itself, so the
            ' caller's DataSet and its first table are renamed to InsertRows and R and keep those
            ' names after the call, and a later lookup by the old table name no longer finds the
            ' table.
            dsXMLBulkSave = dsRiparianOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            ' GetXml writes an InsertRows root with one R element per row and one child element
            ' per column, named after the column; a column holding DBNull gets no element in that
            ' row.
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' Replace works on raw text, so the suffix "RunID>" matches both <RunID> and </RunID>
            ' and turns them into <a> and </a>; it would also catch any longer tag ending the same
            ' way, so each pattern must end exactly one column name, and the procedure receives
            ' these letters instead of the column names.
            sXmlDoc = sXmlDoc.Replace("CrossSectionID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            sXmlDoc = sXmlDoc.Replace("Distance>", "d>")
            sXmlDoc = sXmlDoc.Replace("Q>", "e>")
            sXmlDoc = sXmlDoc.Replace("WaterElevation>", "f>")
            sXmlDoc = sXmlDoc.Replace("CapillaryFringeElevation>", "g>")
            sXmlDoc = sXmlDoc.Replace("RootElevation>", "h>")
            sXmlDoc = sXmlDoc.Replace("SeedlingStatusID>", "i>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "j>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            ' SelectNodes with /InsertRows/R yields one node per data row in table order, which is
            ' the order in which the blocks below send them.
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                ' The c element text is converted to Date by implicit conversion under the current
                ' culture; a row whose Date is DBNull has no c element, so Item returns Nothing,
                ' the access throws and the whole save returns eSaveNotOk.
                dtDate = node.Item("c").InnerText
                ' ToShortDateString drops the time, CDate parses that text back, and Format writes
                ' day, abbreviated month name and four-digit year; in an English culture with a
                ' slash separator, 5 March 2001 14:30 becomes 05/Mar/2001.
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            ' The edited document is reserialised and reloaded; the rows sent below are read from
            ' the nodes held in nodeList, which carry the rewritten dates.
            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Block count is CInt(rows / 280 + 1), and CInt rounds halves to even: 0 rows give 1
            ' block, 600 rows give 3.14 so 3 blocks of 280, 280 and 40, 280 rows give 2 blocks
            ' with the second empty, and 700 rows give 3.5 rounded to 4 with the last empty. The
            ' result never falls short of the blocks the rows need.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            ' Running index into nodeList; it is not reset per block, so each block resumes at the
            ' row after the last one sent.
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            ' The connection is opened only when it is not already open and is not closed here, so
            ' it stays open for later calls through oSQL.
            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            ' One transaction spans all blocks, and the same transaction object is handed to every
            ' DoInsertCommand call below.
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                ' Each block starts as a fresh InsertRows element so the procedure can apply the
                ' same /InsertRows/R pattern to every block.
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                ' The inner loop always makes 280 passes, appending a row only while rows remain,
                ' so the last block holds the remainder and the remaining passes just count up; an
                ' empty block still sends a bare InsertRows element.
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        ' OuterXml includes the R element's own tags, so a block reads
                        ' <InsertRows>, then each row element followed by a carriage return, then
                        ' </InsertRows>.
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                ' The last argument is True only when nLoop equals the block count, e.g. on block
                ' 3 of 3 and never before; an exception in an earlier block jumps to the Catch
                ' before that call is reached.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            ' When a failure happens after BeginTransaction, the transaction object is disposed
            ' here and eSaveNotOk is returned; a failure before that point leaves sqlTransaction
            ' Nothing and skips the Dispose.
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs spFSRiparianDelete for one RunID and PMID pair, with the PMID enum sent as its integer
    ''' value.
    ''' </summary>
    Public Sub RiparianDelete(ByVal nRunID As Integer, ByVal nPMID As enumPMID)
        'deletes Riparian output for a given RunID/PMID combination

        Dim sSPName As String = "spFSRiparianDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & Convert.ToInt32(nPMID).ToString

            ' CreateDataSet serves only to execute the procedure: the returned DataSet and its
            ' throwaway table name are discarded, and a failure is only reported to
            ' ProcessException, so the caller gets no sign that the delete failed.
            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "BASW1 operations"

    ''' <summary>
    ''' Runs spFSOutBASW1 over the simulation window and maps a normal return to SUCCESS and any
    ''' exception to FAILURE; nothing in the procedure's result is inspected.
    ''' </summary>
    Public Function BASW1Run(ByVal iRunID As Integer, ByVal dtSimStart As Date, ByVal dtSimEnd As Date) As CFSBase.eRUN_OUTCOME
        'execute the BASW1 SP
        Dim sSPName As String = "spFSOutBASW1"
        Dim sParams As String = ""
        Dim nRet As Object

        Try
            ' Date.ToString with no arguments uses the current culture's general format, unlike
            ' GetTWDaysInundated, which forces the invariant culture.
            sParams = "@RunID^" & iRunID.ToString & _
                        "|@dtSimStart^" & dtSimStart.ToString & _
                        "|@dtSimEnd^" & dtSimEnd.ToString
            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return CFSBase.eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return CFSBase.eRUN_OUTCOME.FAILURE
    End Function

    Public Function BASW1Rollup(ByVal iRunID As Integer) As CFSBase.eRUN_OUTCOME
        'rollup the BASW1 output
        Dim sSPName As String = "spFSOutBASW1Rollup"
        Dim sParams As String = ""
        Dim nRet As Object

        Try
            sParams = "@RunID^" & iRunID.ToString
            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return CFSBase.eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return CFSBase.eRUN_OUTCOME.FAILURE
    End Function

#End Region

#Region "LWD as-is (no model) operations"

    ''' <summary>
    ''' Returns 0 when spFSOutLWDRollup runs without an exception and -1 when it throws; these
    ''' integer codes differ from the eRUN_OUTCOME values the BASW1 methods return.
    ''' </summary>
    Public Function LWDRollup(ByVal iRunID As Integer) As Integer
        'rollup the LWD output
        Dim sSPName As String = "spFSOutLWDRollup"
        Dim sParams As String = ""
        Dim nRet As Object
        ' Local codes: 0 for success and -1 for failure, the same pair used by BASW2Run and
        ' BASW2Rollup.
        Const FSSUCCESS As Integer = 0
        Const FSFAILURE As Integer = -1

        Try
            sParams = "@RunID^" & iRunID.ToString
            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return FSSUCCESS
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return FSFAILURE
    End Function

#End Region

#Region "BASW2 operations"

    ''' <summary>
    ''' Sends the run window plus four location slots to spFSOutBASW2. Each of the four arrays is
    ''' read at indexes 0 through mk_nBASW2MaxLocations - 1, so every array needs at least four
    ''' elements; a shorter array throws IndexOutOfRangeException, which is caught and turned into
    ''' -1.
    ''' </summary>
    Public Function BASW2Run(ByVal iRunID As Integer, ByVal dtSimStart As Date, ByVal dtSimEnd As Date, _
                              ByVal anBASWLocID() As Integer, ByVal anUpLocID() As Integer, ByVal anDownLocID() As Integer, ByVal afLocPer() As Single) As Integer
        'execute the BASW2 SP
        Dim sSPName As String = "spFSOutBASW2"
        Dim sParams As String = ""
        Dim nRet As Object
        Const FSSUCCESS As Integer = 0
        Const FSFAILURE As Integer = -1
        Dim nLoop As Integer

        Try
            sParams = "@RunID^" & iRunID.ToString & _
                        "|@dtSimStart^" & dtSimStart.ToString & _
                        "|@dtSimEnd^" & dtSimEnd.ToString

            ' Slot n takes element n-1 of each array; with nLoop = 2 the string gains
            ' |@BASWLocID2^, |@UpLocID2^, |@DownLocID2^ and |@PerDiff2^, each followed by element
            ' 1 of its array, giving 16 slot parameters after the three run parameters.
            For nLoop = 1 To mk_nBASW2MaxLocations
                sParams = sParams & "|@BASWLocID" & nLoop.ToString & "^" & anBASWLocID(nLoop - 1)
                sParams = sParams & "|@UpLocID" & nLoop.ToString & "^" & anUpLocID(nLoop - 1)
                sParams = sParams & "|@DownLocID" & nLoop.ToString & "^" & anDownLocID(nLoop - 1)
                ' The Single percentage is concatenated in its default string form, which follows
                ' the current culture's decimal separator.
                sParams = sParams & "|@PerDiff" & nLoop.ToString & "^" & afLocPer(nLoop - 1)
            Next

            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return FSSUCCESS
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return FSFAILURE
    End Function

    ''' <summary>
    ''' Rollup counterpart of BASW2Run, returning the same 0 or -1 codes.
    ''' </summary>
    Public Function BASW2Rollup(ByVal iRunID As Integer) As Integer
        'rollup the BASW2 output
        Dim sSPName As String = "spFSOutBASW2Rollup"
        Dim sParams As String = ""
        Dim nRet As Object
        Const FSSUCCESS As Integer = 0
        Const FSFAILURE As Integer = -1

        Try
            sParams = "@RunID^" & iRunID.ToString
            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return FSSUCCESS
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return FSFAILURE
    End Function

    ''' <summary>
    ''' Reads the BASW2 locations for a run into one table, named Table1 unless the caller passes
    ''' another name; returns Nothing on error.
    ''' </summary>
    Public Function BASW2GetLocations(ByVal iRunID As Integer, Optional ByVal sTblName1 As String = "Table1") As DataSet
        Dim sSPName As String = "spFSOutBASW2Locations"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@RunID^" & iRunID.ToString

            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTblName1, sParams)
            Return dsReturn
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return Nothing
    End Function

#End Region

#Region "Green Sturgeon mortality model (mpORC) operations"

    ''' <summary>
    ''' Builds a three-table DataSet in fixed order: settings, timing, then locations. A failure in
    ''' any of the three calls discards the partial DataSet and returns Nothing.
    ''' </summary>
    Public Function GetGreenSturgeonSettings(ByVal iGreenSturgeonID As Integer, _
                                             Optional ByVal sTblName1 As String = "FS_GreenSturgeonSettings", _
                                             Optional ByVal sTblName2 As String = "FS_GreenSturgeonTiming", _
                                             Optional ByVal sTblName3 As String = "FS_GreenSturgeonLocations") As DataSet


        Dim sSPName1 As String = "spFS_GetGreenSturgeonSettings"
        Dim sSPName2 As String = "spFS_GetGreenSturgeonTiming"
        Dim sSPName3 As String = "spFS_GetGreenSturgeonLocations"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@GreenSturgeonScenarioID^" & Convert.ToString(iGreenSturgeonID)
            ' The same @GreenSturgeonScenarioID string is reused unchanged for all three
            ' procedures.
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblName2, sParams).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName3, sTblName3, sParams).Copy())

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn

    End Function

#Region "Green Sturgeon FSOut (egg hazard model)  "

    ''' <summary>
    ''' Row-less table for the green sturgeon egg hazard output, built like
    ''' GetRiparianOutputDSstructure: the copy procedure supplies the columns and Clear removes any
    ''' rows it returned.
    ''' </summary>
    Public Function GetGreenSturgeonOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_GreenSturgeon") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_GreenSturgeonEggHazard"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ' The lookup uses sTblName1, so a caller-supplied name must be the one CreateDataSet
            ' gave the table, or Clear throws and Nothing is returned.
            ds.Tables(sTblName1).Clear()
            Return ds


        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Bulk XML save of green sturgeon egg hazard rows through spFS_XMLBulkSaveGreenSturgeonOutput,
    ''' using the same 280-row blocks on one transaction as SaveRiparianModelOutput. The caller's
    ''' DataSet is renamed in place and must hold exactly one table whose rows each have a Date.
    ''' </summary>
    Public Function SaveGreenSturgeonModelOutput(ByRef dsGreenSturgeonEggHazardOutput As DataSet) As enumOutputWriteStatus
        'save Green Sturgeon output; uses sp that does an XML bulk save

        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveGreenSturgeonOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        ' More than one table is refused up front; zero tables fail later when Tables(0) throws
        ' inside the Try.
        If dsGreenSturgeonEggHazardOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            ' Every row in the first table is counted, and every one of them is sent; there is no
            ' filtering before the XML is built.
            nCountOutputRows = dsGreenSturgeonEggHazardOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsGreenSturgeonEggHazardOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' Among the listed columns no replaced suffix ends another column's name, so each
            ' column maps to exactly one letter from a to h.
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            sXmlDoc = sXmlDoc.Replace("WaterTemperature>", "d>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "e>")
            sXmlDoc = sXmlDoc.Replace("Weight>", "f>")
            sXmlDoc = sXmlDoc.Replace("DailyMortality>", "g>")
            sXmlDoc = sXmlDoc.Replace("CumulativeMortality>", "h>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                ' Same culture-dependent conversion and dd/MMM/yyyy rewrite as in
                ' SaveRiparianModelOutput, applied to c, which now holds the Date column.
                dtDate = node.Item("c").InnerText
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Worked example: 1,000 rows give 1000 / 280 + 1 = 4.57, rounded to 5 blocks filled as
            ' 280, 280, 280, 160 and an empty fifth block.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                ' In the 1,000-row example the True flag goes with pass 5 of 5, so the empty fifth
                ' block is the call that carries it.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Deletes green sturgeon output for one RunID and PMID pair through spFSGSturgeonDelete,
    ''' executed and discarded like RiparianDelete, with failures only reported.
    ''' </summary>
    Public Sub GSturgeonDelete(ByVal nRunID As Integer, ByVal nPMID As enumPMID)
        'deletes Green Sturgeon output for a given RunID/PMID combination

        Dim sSPName As String = "spFSGSturgeonDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & Convert.ToInt32(nPMID).ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Chinook Salmon mortality model (mpORC) operations"

    Public Enum enumLifeHistory
        eLifeHistoryEggs = 1
        eLifeHistoryFry
        eLifeHistoryJuvenile
        eLifeHistorySmolt
    End Enum

    Public Enum enumSmoltRearingArea
        eVelocityInstanceID = 152
        eAreaInstanceID = 153
        eTemperatureInstanceID = 252
    End Enum

    ''' <summary>
    ''' Returns three tables in order: time definitions (life history 1), incubation durations (2)
    ''' and rearing durations (3). These are enumLifeHistory Eggs, Fry and Juvenile.
    ''' Returns Nothing on failure.
    ''' </summary>
    Public Function TimeDefs(ByVal nRunID As Integer, ByVal nPMID As Integer, _
                              ByVal sTblTimeDefs As String, ByVal sTblIncubation As String, ByVal sTblRearing As String) As DataSet
        'returns incubation and rearing, time-defs needed in mpORC for the Chinook Salmon model
        Dim sSPName1 As String = "spCSTimeDefs"
        ' spCSTimeDefs supplies the first table and spCSTimeDefDuration both duration tables; only
        ' @LifeHistoryID changes across the three calls, taking 1, 2 and 3.
        Dim sSPName2 As String = "spCSTimeDefDuration"
        Dim sParams As String = ""
        Dim dsAll As DataSet


        Try
            ' Each call rebuilds the whole string instead of appending, so only the life-history
            ' value differs: for RunID 10 and PMID 4 the second call sends
            ' "@RunID^10|@PMID^4|@LifeHistoryID^2".
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryEggs).ToString
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblTimeDefs, sParams)

            sParams = "@RunID^" & nRunID.ToString & _
                                    "|@PMID^" & nPMID.ToString & _
                                    "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryFry).ToString
            ' The three table names come from the caller and must all differ; a repeated name
            ' makes Tables.Add throw and the method return Nothing.
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblIncubation, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                                    "|@PMID^" & nPMID.ToString & _
                                    "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryJuvenile).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblRearing, sParams).Copy())

            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Single-table read from spCSATUDailyWeight keyed by run and PMID, stored under the caller's
    ''' table name; returns Nothing on error.
    ''' </summary>
    Public Function ATUDailyWeight(ByVal nRunID As Integer, ByVal nPMID As Integer, _
                                       ByVal sTblEmergence As String) As DataSet
        'returns average Chinook weight when beginning to rear (emerged from the gravel)
        Dim sSPName As String = "spCSATUDailyWeight"
        Dim sParams As String = ""
        Dim ds As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                       "|@PMID^" & nPMID.ToString
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTblEmergence, sParams)
            Return ds

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sends run, reach location and a Single tolerance to spCSJuvStrandingPropLost and returns its
    ''' one table under the caller's name; the tolerance is written with Single.ToString, which
    ''' follows the current culture.
    ''' </summary>
    Public Function CSFlowData(ByVal nRunID As Integer, ByVal nReachLocationID As Integer, ByVal fReachRMTolerance As Single, _
                                       ByVal sTblJuvData As String) As DataSet
        'returns annual flow data for a given run/location; used for all species in this model
        Dim sSPName As String = "spCSJuvStrandingPropLost"
        Dim sParams As String = ""
        Dim ds As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@ReachLocationID^" & nReachLocationID.ToString & _
                        "|@ReachRMTolerance^" & fReachRMTolerance.ToString

            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTblJuvData, sParams)
            Return ds
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

#End Region

#Region "ATU WUA model operations (must compute WUA for Chinook Salmon in order to run ATU weights)"

    ''' <summary>
    ''' Returns four tables in fixed order: location map, TUGS water years, time definitions and
    ''' spawning thresholds. The parameter string is rebuilt for each call because the procedures
    ''' take different sets, and the location map and time definitions both get life history 1
    ''' (eggs).
    ''' </summary>
    Public Function WUASpawningLocationsTUGSYears(ByVal nRunID As Integer, ByVal nPMID As Integer, _
                                                  ByVal sTblLocations As String, ByVal sTblTUGSYears As String, ByVal sTblTimeDefs As String, ByVal sTblThresholds As String) As DataSet
        'returns TUGS data and WUA time index for computing weights for the ATU WUA model (Chinook Salmon)
        Dim sSPName1 As String = "spCSWUALocationMap"
        Dim sSPName2 As String = "spCSTUGSWaterYears"
        Dim sSPName3 As String = "spCSTimeDefs"
        Dim sSPName4 As String = "spCSWUASpawningThresholds"
        Dim sParams As String = ""
        Dim dsAll As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryEggs).ToString
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblLocations, sParams)

            ' The water-years procedure receives @RunID alone, so the string from the previous
            ' call is replaced rather than reused.
            sParams = "@RunID^" & nRunID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblTUGSYears, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryEggs).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName3, sTblTimeDefs, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                                    "|@PMID^" & nPMID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName4, sTblThresholds, sParams).Copy())

            'for spawning there is no time index; there is only location
            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns two tables for one location: WUA data fetched with life history 1 (eggs), then
    ''' spawning scalars; table names come from the caller and must differ.
    ''' </summary>
    Public Function WUASpawningLoadAtLocation(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal nLocationID As Integer, _
                                             ByVal sTblWUAData As String, ByVal sTblWUAScalars As String) As DataSet
        'gets WUA data for spawning, rearing and scalars, with WUA_SqFt in the table output; user sets eNCWUASpawningProperties which must match this
        Dim sSPName1 As String = "spCSWUADataAtLocation"
        Dim sSPName2 As String = "spCSWUASpawningScalars"
        Dim sParams As String = ""
        Dim dsAll As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@ReachLocationID^" & nLocationID.ToString & "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryEggs).ToString
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblWUAData, sParams)

            ' The scalars call keeps run, PMID and location but drops @LifeHistoryID.
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@ReachLocationID^" & nLocationID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblWUAScalars, sParams).Copy())

            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing

    End Function


#Region "Spawning WUA operations"

    ''' <summary>
    ''' Deletes spawning WUA output by run and species, not by PMID, through spCSWUASpawningDelete;
    ''' the result is discarded and failures are only reported to ProcessException.
    ''' </summary>
    Public Sub WUASpawningDelete(ByVal nRunID As Integer, ByVal nSpeciesID As Integer)
        Dim sSPName As String = "spCSWUASpawningDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' XML bulk save of one location's spawning WUA rows through spCSWUASpawningXMLSave. Unlike the
    ''' DataSet-based saves, it wraps dtOutput in a new DataSet and sends RunID, LocationID and
    ''' SpeciesID as parameters with every block, so those values do not come from the rows. Dates
    ''' are rewritten to mk_sISO8601DateFormat, and every block uses the same transaction, with only
    ''' the last block flagged True.
    ''' </summary>
    Public Function WUASpawningSave(ByVal nRunID As Integer, ByVal nLocationID As Integer, ByVal nSpeciesID As Integer, ByVal dtOutput As DataTable) As enumOutputWriteStatus
        'save spawning output; uses sp that does an XML bulk save
        'output is date-keyed for each location; the life history start date is the same as the real-world date to which data is mapped

        Dim dsXMLBulkSave As New DataSet()
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time
        Dim sSPName As String = "spCSWUASpawningXMLSave"

        Dim sParams As String     'SQL parameters
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer


        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dtOutput.Rows.Count
            dsXMLBulkSave.DataSetName = "InsertRows"
            ' Tables.Add throws when dtOutput already belongs to another DataSet, which makes the
            ' save return eSaveNotOk; once added, dtOutput is renamed R and stays attached to this
            ' DataSet after the call, so handing the same DataTable to this or another
            ' DataTable-based save later makes Tables.Add throw.
            dsXMLBulkSave.Tables.Add(dtOutput)
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"

            ' The XML holds only the columns of dtOutput; the run, location and species
            ' identifiers travel separately in the parameter string.
            sXmlDoc = dsXMLBulkSave.GetXml() 'start with XML of existing output

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("Date>", "a>")
            ' Date is the first column shortened here, to a, while in the DataSet-based saves a
            ' stands for RunID; each procedure receives its own letter layout.
            sXmlDoc = sXmlDoc.Replace("IsLifeHistRollup>", "b>")
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "c>")
            sXmlDoc = sXmlDoc.Replace("Flow>", "d>")
            sXmlDoc = sXmlDoc.Replace("Weight>", "e>")
            sXmlDoc = sXmlDoc.Replace("WUA_SqFt>", "f>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "g>")

            xmlDoc = New XmlDocument()
            xmlDoc.PreserveWhitespace = True
            xmlDoc.LoadXml(sXmlDoc)
            nodeList = xmlDoc.SelectNodes(sRowPattern)

            Dim dtDate As Date = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("a").InnerText
                ' A row dated 5 March 2001 is sent as 2001-03-05T00:00:00; the time part is kept,
                ' unlike the dd/MMM/yyyy rewrite, which drops it. A row without a Date has no a
                ' element and makes the save fail.
                node.Item("a").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Same block count rule as the other saves; a location with 365 daily rows gives 365 /
            ' 280 + 1 = 2.30, so 2 blocks of 280 and 85.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                ' The block text is restarted for each pass; rows never carry over between blocks
                ' because the write counter alone decides which rows are taken.
                sXmlDoc = "<InsertRows>" & vbCr 'clear first before accepting rows

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop to commit the transaction
                sParams = "@RunID^" & nRunID.ToString & _
                            "|@LocationID^" & nLocationID.ToString & _
                            "|@SpeciesID^" & nSpeciesID.ToString & _
                            "|@RowPattern^" & sRowPattern & _
                            "|@XMLdoc^" & sXmlDoc
                ' RunID, LocationID and SpeciesID repeat with every block so the procedure
                ' receives them for each fragment; the final flag is True only on the last block.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName, sParams, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk

        End Try
    End Function

    ''' <summary>
    ''' Runs spCSWUASpawningRollup with run and PMID and returns 0 on success, but 1 on failure
    ''' rather than the -1 of the BASW2 and LWD methods, so a caller should treat any non-zero value
    ''' as failure.
    ''' </summary>
    Public Function WUASpawningRollup(ByVal nRunID As Integer, ByVal nPMID As Integer) As Integer
        'WUA spawning rollup
        Dim sSPName As String
        Dim sParams As String
        Dim nRet As Object
        Const FSSUCCESS As Integer = 0
        ' Failure code 1 here, against -1 in LWDRollup, BASW2Run and BASW2Rollup.
        Const FSFAILURE As Integer = 1

        Try
            sSPName = "spCSWUASpawningRollup"
            sParams = "@RunID^" & nRunID.ToString & "|@PMID^" & nPMID.ToString
            nRet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
            Return FSSUCCESS

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return FSFAILURE

    End Function

#End Region

#Region "Rearing WUA operations"

    ''' <summary>
    ''' Returns two tables: rearing thresholds, then calculated WUA for life history 3 (juvenile).
    ''' Table names come from the caller and must differ; Nothing is returned on any failure.
    ''' </summary>
    Public Function WUARearing(ByVal nRunID As Integer, ByVal nPMID As Integer, _
                               ByVal sTblThresholds As String, ByVal sTblWUAData As String) As DataSet
        'returns WUA data for a given run/location needed in mpORC for the ATU weight model
        'NOTE: assumes start for the April15 model; now must assume start from earliest emergence date

        'uses table name from DSs in XML; assumes table exists (does not create it dynamically from SP called)
        'ATU Weights requires spATUDailyWeight after this table is created; in the exe it's pulled into the dataSet with a postSQL string;
        'postSQL string required that the source table exist (or it crashed), and there was no mechanism for sequence control for executing
        'post-fill String; hence postSQL was used only in the exe.

        Dim sSPName1 As String = "spCSWUARearingThresholds"
        Dim sSPName2 As String = "spCSWUACalculated"
        Dim sParams As String = ""
        Dim dsAll As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblThresholds, sParams)

            ' The second call reuses the first string with @LifeHistoryID appended, so it sends
            ' "@RunID^10|@PMID^4|@LifeHistoryID^3" for run 10 and PMID 4.
            sParams = sParams & "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryJuvenile).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblWUAData, sParams).Copy())

            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes rearing WUA output by run and species, executed and discarded like
    ''' WUASpawningDelete, with failures only reported.
    ''' </summary>
    Public Sub WUARearingDelete(ByVal nRunID As Integer, ByVal nSpeciesID As Integer)
        Dim sSPName As String = "spCSWUARearingDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' Saves rearing WUA rows in 280-row XML blocks through spCSWUARearingXMLSave and then runs
    ''' spCSWUARearingRollup on the same transaction. Every block call passes False as its last
    ''' argument and only the rollup call passes True, so the rows and the rollup are handed to
    ''' DoInsertCommand as one sequence ending with the rollup.
    ''' </summary>
    Public Function WUARearingSave(ByVal nRunID As Integer, ByVal nPMID As enumPMID, ByVal nSpeciesID As Integer, ByVal dtOutput As DataTable) As enumOutputWriteStatus
        'save rearing output; uses xml bulk save; format change: one XML save per spawning transaction
        'output is UniversalID + PMID + all other data (for this PM + UniversalID), one big XML save would blow the SQL string size;
        'chosen solution: loop in the function (rather then pass it off to an sp) and XMLBulk save each location at a time; this
        'may also open the door to report batches of SQL errors
        Dim dsXMLBulkSave As New DataSet()
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time
        Dim sSPName As String = "spCSWUARearingXMLSave"
        Dim sParams As String
        Dim xmlDoc As XmlDocument
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nRowCount As Integer
        Dim dtDate As Date
        Dim sqlTransaction As SqlTransaction
        Dim node As XmlNode
        Dim nodeList As XmlNodeList

        Try
            nRowCount = dtOutput.Rows.Count
            dsXMLBulkSave.DataSetName = "InsertRows"
            ' Same ownership rule as WUASpawningSave: dtOutput joins this local DataSet, is
            ' renamed R, and cannot be added to another DataSet afterwards.
            dsXMLBulkSave.Tables.Add(dtOutput)
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"

            sXmlDoc = dsXMLBulkSave.GetXml() 'start with XML of existing output

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("LocationID>", "a>")
            sXmlDoc = sXmlDoc.Replace("Date>", "b>")                       'Ca format Date
            ' LocationID and Date become a and b; LocationID travels in the rows here, while RunID
            ' and SpeciesID go as parameters with each block.
            sXmlDoc = sXmlDoc.Replace("IsLifeHistRollup>", "c>")
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "d>")
            sXmlDoc = sXmlDoc.Replace("Flow>", "e>")
            sXmlDoc = sXmlDoc.Replace("Weight>", "f>")
            sXmlDoc = sXmlDoc.Replace("WUA_SqFt>", "g>")
            sXmlDoc = sXmlDoc.Replace("CumulativePM>", "h>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "i>")

            xmlDoc = New XmlDocument()
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)
            nodeList = xmlDoc.SelectNodes(sRowPattern)

            'format dates so "yyyy-MM-ddTHH:mm:ss"
            dtDate = Nothing
            For Each node In nodeList   'Ensure month-oday-year date formatting
                dtDate = node.Item("b").InnerText
                ' Rewrites b, which now holds the Date column, in the fixed year-month-day form; a
                ' row without a Date fails the whole save.
                node.Item("b").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            'get max rows for save to SQL at one time 
            Dim nCountOutputBlockRows As Integer
            Dim nCountBlockRowsForOutputAtOnce As Integer
            Dim nCountOutputRowsWriteCounter As Integer
            Dim nRowCountSQLblocksForSave As Integer

            ' Example: 1,500 rows give 1500 / 280 + 1 = 6.36, so 6 blocks, five of 280 rows and
            ' one of 100.
            nRowCountSQLblocksForSave = CInt((nRowCount / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nCountOutputBlockRows = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr 'clear first before accepting rows

                'get all batch of xml output rows
                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nRowCount - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'send to save
                sParams = "@RunID^" & nRunID.ToString & _
                            "|@SpeciesID^" & nSpeciesID.ToString & _
                            "|@RowPattern^" & sRowPattern & _
                            "|@XMLdoc^" & sXmlDoc
                ' False on every block, including the last; the rollup call below is the only one
                ' in this method that carries True.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName, sParams, False, True, sqlTransaction, False)

            Next nCountOutputBlockRows

            'make and save rollup
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & System.Convert.ToInt32(nPMID).ToString
            ' PMID reaches only the rollup and is sent as the enum's integer value; the rollup
            ' runs on the same transaction, after all row blocks have been passed in.
            oSQL.DoInsertCommand(CommandType.StoredProcedure, "spCSWUARearingRollup", sParams, False, True, sqlTransaction, True)

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try

    End Function

#End Region

#End Region

#Region "Egg-to-Fry Survival by Water Year spawning input and output"

    'input

    ''' <summary>
    ''' Gets all input variables for EggToFrySurvival models - for both input and output
    ''' </summary>
    ''' <param name="iRunID">run id</param>
    ''' <param name="iPMID">performance metric </param>
    ''' <param name="iSpeciesID">species id</param>
    ''' <returns>returns the input settings for Eggtofry survival</returns>
    ''' <remarks></remarks>

    Public Function GetSurvivalSettings(ByVal iRunID As Integer, ByVal iPMID As Integer, ByVal iSpeciesID As Integer) As DataSet
        ' Returns three tables in order: FS_CSLocations from spFSLocations by PMID, FS_CSEggDef by
        ' species, and CSEggSurvivalThresholds by run and PMID; the table names are fixed here,
        ' unlike the caller-named readers above.
        Dim sSPNameLocations As String = "spFSLocations"
        Dim sSPNameDefs As String = "spCSEggDef"
        Dim sSPNameThresholds As String = "spCSEggSurvivalThresholds"

        Dim sParamsLoc As String
        Dim sParamsDefs As String
        Dim sParamsThresholds As String


        Dim dsReturn As DataSet

        Try
            ' Each of the three procedures gets its own parameter string, so the locations call
            ' sees only @PMID and the definitions call only @SpeciesID.
            sParamsLoc = "@PMID^" & Convert.ToString(iPMID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPNameLocations, "FS_CSLocations", sParamsLoc)

            sParamsDefs = "@SpeciesID^" & Convert.ToString(iSpeciesID)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameDefs, "FS_CSEggDef", sParamsDefs).Copy())

            sParamsThresholds = "@RunID^" & iRunID.ToString & "|@PMID^" & iPMID.ToString
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameThresholds, "CSEggSurvivalThresholds", sParamsThresholds).Copy())
            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return dsReturn
    End Function

    'output

    Public Function GetEggToFrySurvivalOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_CSEggSurvival") As DataSet
        'output table uses same column names and in same order as FSOut_? tables


        Dim sSPName1 As String = "spCSCopyFSOutEggSurvival"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ' Clearing keeps the schema the copy procedure returned and drops its rows, so by
            ' default the caller receives an empty FSOut_CSEggSurvival table; any failure returns
            ' Nothing.
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Sends egg-to-fry survival rows through spCSEggToFrySurvivalXMLSave in the shared-transaction
    ''' blocks of SaveRiparianModelOutput, with two date columns rewritten to mk_sISO8601DateFormat.
    ''' </summary>
    Public Function SaveEggToFrySurvivalModelOutput(ByRef dsEggFrySurvivalOutput As DataSet) As enumOutputWriteStatus

        'save egg to fry survival output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spCSEggToFrySurvivalXMLSave"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time


        If dsEggFrySurvivalOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsEggFrySurvivalOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsEggFrySurvivalOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("SpeciesID>", "c>")
            ' EmergenceDate must be replaced before Date: "EmergenceDate>" ends with "Date>", so
            ' replacing Date first would turn </EmergenceDate> into </Emergenced> and leave no k
            ' element for the date rewrite below.
            sXmlDoc = sXmlDoc.Replace("EmergenceDate>", "k>")
            sXmlDoc = sXmlDoc.Replace("Date>", "d>")
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "e>")
            sXmlDoc = sXmlDoc.Replace("IsLifeHistRollup>", "f>")
            sXmlDoc = sXmlDoc.Replace("Weight>", "g>")
            sXmlDoc = sXmlDoc.Replace("WaterTempC>", "h>")
            sXmlDoc = sXmlDoc.Replace("EggToFrySurvival>", "i>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "j>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("d").InnerText
                node.Item("d").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
                ' Date (d) is required in every row, but EmergenceDate (k) may be DBNull, which
                ' GetXml leaves out, so k is rewritten only when the element exists.
                If Not node.Item("k") Is Nothing Then
                    dtDate = node.Item("k").InnerText
                    node.Item("k").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
                End If
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Zero rows still give one block: CInt(0 / 280 + 1) = 1, so the procedure receives an
            ' empty InsertRows element with the final flag set.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

    ''' <summary>
    ''' Deletes egg-to-fry survival output for one run, PMID and species through
    ''' spCSEggToFrySurvivalDelete; the result is discarded and failures are only reported.
    ''' </summary>
    Public Sub EggSurvivalDelete(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal nSpeciesID As Integer)
        'deletes all spawning output for a given RunID/SpeciesID combination
        Dim sSPName As String = "spCSEggToFrySurvivalDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs spCSEggSurvivalRollup through DoGeneralCommand with Nothing for the transaction
    ''' argument, so it is a separate command, not part of the block sequence and transaction of
    ''' SaveEggToFrySurvivalModelOutput. Failures are only reported to ProcessException.
    ''' </summary>
    Public Sub EggSurvivalRollup(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'kick off rollup, no commit transaction
        Dim sSPName As String = "spCSEggSurvivalRollup"
        Dim sParams As String
        Try
            'Set up the paramaters for the call
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            'make the call
            oSQL.DoGeneralCommand(CommandType.StoredProcedure, sSPName, sParams, True, False, Nothing, False)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub


#End Region


#Region "Redd Dewatering initiation Chinook Salmon"

    ''' <summary>
    ''' Returns four tables, thresholds, dewatering data, distinct spawning flows and distinct
    ''' minimum incubation flows, in that order; table names come from the caller and must differ,
    ''' or Tables.Add throws and Nothing is returned.
    ''' </summary>
    Public Function ReddDewaterData(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal sTblThresholds As String, ByVal sTblData As String, ByVal sTblDistinctSpawningQ As String, ByVal sTblDistinctMinIncubationQ As String) As DataSet
        'returns the incubation delta flow and redd dewatering data

        Dim sSPName1 As String = "spCSReddDewaterThresholds"
        Dim sSPName2 As String = "spCSReddDewaterData"
        Dim sSPName3 As String = "spCSReddDewaterDistinctSpawningQ"
        Dim sSPName4 As String = "spCSReddDewaterDistinctMinIncubationQ"

        Dim sParams As String = ""
        Dim dsAll As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            ' All four procedures receive the same run and PMID string, built once before the
            ' first call.
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblThresholds, sParams)
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblData, sParams).Copy())
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName3, sTblDistinctSpawningQ, sParams).Copy())
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName4, sTblDistinctMinIncubationQ, sParams).Copy())

            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing

    End Function

#Region "Redd Dewatering operations"

    ''' <summary>
    ''' Deletes redd dewatering output by run and species through spCSReddDewaterDelete; the result
    ''' is discarded and failures are only reported.
    ''' </summary>
    Public Sub ReddDewaterDelete(ByVal nRunID As Integer, ByVal nSpeciesID As Integer)
        Dim sSPName As String = "spCSReddDewaterDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub


    ''' <summary>
    ''' Writes redd dewatering rows in 280-row XML blocks through spCSReddDewaterXMLSave, then calls
    ''' spCSReddDewaterRollup on the same transaction; as in WUARearingSave, the rollup is the only
    ''' call with True as the last argument. The XML is built in a local DataSet that takes
    ''' ownership of dtOutput.
    ''' </summary>
    Public Function ReddDewaterSave(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal nSpeciesID As Integer, ByVal dtOutput As DataTable) As enumOutputWriteStatus
        'save redd dewater spawning output; uses xml bulk save; format change: one XML save per spawning transaction
        'output is UniversalID + PMID + all other data (for this PM + UniversalID), one big XML save would blow the SQL string size;
        'chosen solution: loop in the function (rather then pass it off to an sp) and XMLBulk save each location at a time; this
        'may also open the door to report batches of SQL errors
        'need to rollup inside the ReddDewaterXMLSave sp, not pass off to a new rollup table population sp
        'are rollup calc to CS_SpawnDewaterRollup within the batches that go into the CS_SpawnDewaterXMLSave table
        'call spCSReddDewaterXMLSave to deposit output; ReddDewaterPMOut to rollup..
        Dim sSPName1 As String = "spCSReddDewaterXMLSave"
        Dim sSPName2 As String = "spCSReddDewaterRollup"

        Dim dsReturn As DataSet
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList

        Dim sRowPattern As String
        Dim sSQLinsertData As String

        Dim nRowCount As Integer
        Dim dtDate As Date
        Dim nCountOutputBlockRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer
        Dim sqlTransaction As SqlTransaction
        Dim sParams As String     'SQL parameters
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        dsReturn = New DataSet()

        Try
            nRowCount = dtOutput.Rows.Count
            dsReturn.DataSetName = "InsertRows"
            ' dtOutput joins dsReturn and becomes R; a table already owned by another DataSet
            ' throws here and the save returns eSaveNotOk.
            dsReturn.Tables.Add(dtOutput)
            dsReturn.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"

            sSQLinsertData = dsReturn.GetXml()

            'tag replacements (short tags make file shorter)
            sSQLinsertData = sSQLinsertData.Replace("LocationID>", "a>")
            sSQLinsertData = sSQLinsertData.Replace("Date>", "b>")
            sSQLinsertData = sSQLinsertData.Replace("IsLifeHistRollup>", "c>")
            sSQLinsertData = sSQLinsertData.Replace("WaterYear>", "d>")
            sSQLinsertData = sSQLinsertData.Replace("Flow>", "e>")
            sSQLinsertData = sSQLinsertData.Replace("Weight>", "f>")
            ' ProportionLost maps to g; every other letter matches the rearing WUA save, where g
            ' is WUA_SqFt.
            sSQLinsertData = sSQLinsertData.Replace("ProportionLost>", "g>")
            sSQLinsertData = sSQLinsertData.Replace("CumulativePM>", "h>")
            sSQLinsertData = sSQLinsertData.Replace("ColorID>", "i>")

            xmlDoc = New XmlDocument()
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sSQLinsertData)
            nodeList = xmlDoc.SelectNodes(sRowPattern)

            dtDate = Nothing
            For Each node In nodeList   'Ensure month-oday-year date formatting
                dtDate = node.Item("b").InnerText
                node.Item("b").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
            Next node

            sSQLinsertData = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sSQLinsertData)

            ' Example: 281 rows give 281 / 280 + 1 = 2.004, so 2 blocks of 280 and 1.
            nRowCountSQLblocksForSave = CInt((nRowCount / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nCountOutputBlockRows = 1 To nRowCountSQLblocksForSave
                sSQLinsertData = "<InsertRows>" & vbCr 'clear first before accepting rows

                'get all batch of xml output rows
                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nRowCount - 1) Then
                        sSQLinsertData = sSQLinsertData & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sSQLinsertData = sSQLinsertData & "</InsertRows>"

                sParams = "@RunID^" & nRunID.ToString & _
                            "|@SpeciesID^" & nSpeciesID.ToString & _
                            "|@RowPattern^" & sRowPattern & _
                            "|@XMLdoc^" & sSQLinsertData
                ' Each block carries RunID and SpeciesID as parameters and False as the last
                ' argument, so no block is the flagged call.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName1, sParams, False, True, sqlTransaction, False)
            Next nCountOutputBlockRows

            'rollup data
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            ' The rollup takes run and PMID, not species, and carries True, ending the sequence
            ' that began at BeginTransaction.
            oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName2, sParams, False, True, sqlTransaction, True)   '6 change

            sqlTransaction = Nothing
            dsReturn = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region

#End Region


#Region "Redd Scour hazard Chinook Salmon"

    ''' <summary>
    ''' Returns three tables with fixed names: FS_CSLocations by PMID, FS_CSTimeDef by run, PMID and
    ''' life history 1, then FS_CSThresholds by run and PMID; Nothing on any failure.
    ''' </summary>
    Public Function GetReddScourSettings(ByVal iRunID As Integer, ByVal iPMID As Integer) As DataSet
        'Sets the scour settings in the Application.LeftTree call right now it assumes that the sp's passed in are correct.

        Dim sSPNameDefs As String = "spCSTimeDefs"
        Dim sSPNameLoc As String = "spFSLocations"
        Dim sSPNameThresholds As String = "spCSReddScourThresholds"

        Dim sParamsDefs As String
        Dim sParamsLoc As String
        Dim sParamsThresholds As String

        Dim dsReturn As DataSet

        Try
            sParamsDefs = "@RunID^" & Convert.ToString(iRunID) & "|@PMID^" & Convert.ToString(iPMID) & "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistoryEggs).ToString

            sParamsLoc = "@PMID^" & Convert.ToString(iPMID)

            sParamsThresholds = "@RunID^" & Convert.ToString(iRunID) & "|@PMID^" & Convert.ToString(iPMID)

            ' The location table is fetched first even though its string is built second, so the
            ' DataSet order is locations, time definitions, thresholds.
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPNameLoc, "FS_CSLocations", sParamsLoc)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameDefs, "FS_CSTimeDef", sParamsDefs).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameThresholds, "FS_CSThresholds", sParamsThresholds).Copy())

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function


    ''' <summary>
    ''' Row-less table for redd scour output from spCSCopyFSOutReddScour, cleared before return; any
    ''' failure returns Nothing.
    ''' </summary>
    Public Function GetReddScourOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_ReddScour") As DataSet
        'output table uses same column names and in same order as FSOut_? tables


        Dim sSPName1 As String = "spCSCopyFSOutReddScour"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Sends redd scour rows through spCSReddScourXMLSave using the DataSet-based block scheme of
    ''' SaveRiparianModelOutput, with d (Date) rewritten to mk_sISO8601DateFormat.
    ''' </summary>
    Public Function SaveReddScourModelOutput(ByRef dsReddScourHazardOutput As DataSet) As enumOutputWriteStatus
        'save redd scour output; uses sp that does an XML bulk save

        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spCSReddScourXMLSave"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsReddScourHazardOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsReddScourHazardOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsReddScourHazardOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("SpeciesID>", "c>")
            ' WaterYear is replaced after Date, and "WaterYear>" does not end in "Date>", so the
            ' two patterns cannot touch each other's tags.
            sXmlDoc = sXmlDoc.Replace("Date>", "d>")
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "e>")
            sXmlDoc = sXmlDoc.Replace("Flow>", "f>")
            sXmlDoc = sXmlDoc.Replace("IsLifeHistRollup>", "g>")
            sXmlDoc = sXmlDoc.Replace("Weight>", "h>")
            sXmlDoc = sXmlDoc.Replace("CumulativePM>", "i>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "j>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("d").InnerText
                node.Item("d").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Example: 50 rows give 50 / 280 + 1 = 1.18, so one block holds every row and carries
            ' the final flag.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function


    ''' <summary>
    ''' Deletes redd scour output for one run, PMID and species through spCSReddScourDelete; the
    ''' result is discarded and failures are only reported.
    ''' </summary>
    Public Sub ReddScourDelete(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal nSpeciesID As Integer)
        'deletes redd scour output for a given RunID/PMID/SpeciesID combination

        Dim sSPName As String = "spCSReddScourDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs spCSReddScourRollup with two flow limits and no transaction, through DoGeneralCommand
    ''' like EggSurvivalRollup; the Single values are written in their default string form, so
    ''' 1500.5 is sent as 1500.5 under a culture with a period separator.
    ''' </summary>
    Public Sub ReddScourRollup(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal fGoodOKFlow As Single, ByVal fOKBadFlow As Single)
        Dim sSPName As String = "spCSReddScourRollup"
        Dim sParams As String

        Try
            'Set up the paramaters for the call
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@GoodOKFlow^" & fGoodOKFlow.ToString & _
                        "|@OKBadFlow^" & fOKBadFlow.ToString

            'make the call
            oSQL.DoGeneralCommand(CommandType.StoredProcedure, sSPName, sParams, True, False, Nothing, False)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub

#End Region


#Region "Juvenile Stranding Chinook Salmon"

    ''' <summary>
    ''' Single-table read of rearing thresholds from spCSJuvStrandingThresholds by run and PMID into
    ''' the caller-named table; Nothing on error.
    ''' </summary>
    Public Function JuvStrandingData(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal sTblThresholds As String) As DataSet
        'returns the rearing thresholds and stranding loss

        Dim sSPName As String = "spCSJuvStrandingThresholds"
        Dim sParams As String = ""
        Dim ds As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTblThresholds, sParams)
            Return ds
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

#Region "Juvenile Stranding operations"


    ''' <summary>
    ''' Deletes juvenile stranding output by run and species through spCSJuvStrandingDelete; the
    ''' result is discarded and failures are only reported.
    ''' </summary>
    Public Sub JuvStrandingDelete(ByVal nRunID As Integer, ByVal nSpeciesID As Integer)
        Dim sSPName As String = "spCSJuvStrandingDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@SpeciesID^" & nSpeciesID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the two-step sequence of ReddDewaterSave: rows in 280-row blocks to
    ''' spCSJuvStrandingXMLSave, each flagged False, then spCSJuvStrandingRollup flagged True on the
    ''' same transaction. The XML text is held in sSQL throughout.
    ''' </summary>
    Public Function JuvStrandingSave(ByVal nRunID As Integer, ByVal nPMID As Integer, ByVal nSpeciesID As Integer, ByVal dtOutput As DataTable) As enumOutputWriteStatus
        'save rearing output; uses xml bulk save; format change: one XML save per rearing transaction
        'output is UniversalID + PMID + all other data (for this PM + UniversalID), one big XML save would blow the SQL string size;
        'chosen solution: loop in the function (rather then pass it off to an sp) and XMLBulk save each location at a time; this
        'may also open the door to report batches of SQL errors

        'need to rollup inside the JuvXMLSave sp, not pass off to a new rollup table population sp
        'the rollup calc is now passed into the batches that go into the CS_Juv table


        Dim dsXMLBulkSave As New DataSet()
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        Dim sSPName1 As String = "spCSJuvStrandingXMLSave"
        Dim sSPName2 As String = "spCSJuvStrandingRollup"
        Dim sParams As String     'SQL parameters
        Dim sSQL As String        'SQL statement
        Dim sRowPattern As String
        Dim nRowCount As Integer

        Dim dtDate As Date
        Dim nCountOutputBlockRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer
        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList

        Try
            nRowCount = dtOutput.Rows.Count
            dsXMLBulkSave.DataSetName = "InsertRows"
            ' dtOutput is taken over by this local DataSet and renamed R, so it cannot be passed
            ' to a DataTable-based save again.
            dsXMLBulkSave.Tables.Add(dtOutput)
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"

            sSQL = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sSQL = sSQL.Replace("LocationID>", "a>")
            sSQL = sSQL.Replace("Date>", "b>")
            sSQL = sSQL.Replace("IsLifeHistRollup>", "c>")
            sSQL = sSQL.Replace("WaterYear>", "d>")
            sSQL = sSQL.Replace("Flow>", "e>")
            sSQL = sSQL.Replace("Weight>", "f>")
            ' PotentialLost becomes g; the other letters match the rearing WUA and redd dewatering
            ' saves.
            sSQL = sSQL.Replace("PotentialLost>", "g>")
            sSQL = sSQL.Replace("CumulativePM>", "h>")
            sSQL = sSQL.Replace("ColorID>", "i>")

            xmlDoc = New XmlDocument()
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sSQL)
            nodeList = xmlDoc.SelectNodes(sRowPattern)

            dtDate = Nothing
            For Each node In nodeList   'Ensure month-oday-year date formatting
                dtDate = node.Item("b").InnerText
                node.Item("b").InnerText = dtDate.ToString(mk_sISO8601DateFormat)
            Next node

            sSQL = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sSQL)

            ' Example: 840 rows give 840 / 280 + 1 = 4 exactly, so 4 blocks: three full ones and
            ' an empty fourth that still reaches the procedure.
            nRowCountSQLblocksForSave = CInt((nRowCount / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nCountOutputBlockRows = 1 To nRowCountSQLblocksForSave
                sSQL = "<InsertRows>" & vbCr 'clear first before accepting rows

                'get all batch of xml output rows
                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nRowCount - 1) Then
                        sSQL = sSQL & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sSQL = sSQL & "</InsertRows>"

                sParams = "@RunID^" & nRunID.ToString & _
                            "|@SpeciesID^" & nSpeciesID.ToString & _
                            "|@RowPattern^" & sRowPattern & _
                            "|@XMLdoc^" & sSQL
                ' Each block carries run and species and False, leaving True for the rollup call
                ' below.
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName1, sParams, False, True, sqlTransaction, False) '6 change
            Next nCountOutputBlockRows

            'rollup data
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            ' The rollup needs run and PMID only, and runs on the same transaction after every row
            ' block has been passed in.
            oSQL.DoInsertCommand(CommandType.StoredProcedure, sSPName2, sParams, False, True, sqlTransaction, True)   '6 change

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try

    End Function

#End Region

#End Region


#Region "Smolt Delta Chinook Salmon"

    ''' <summary>
    ''' Returns eight tables in fixed order: rearing, predation and thermal thresholds, smolt timing
    ''' (life history 4), rearing data, routes, then velocity and temperature. Table order follows
    ''' the calls, so sTblData comes before sTblRoutes even though the parameters list them the
    ''' other way round.
    ''' </summary>
    Public Function SmoltDeltaData(ByVal nRunID As Integer, ByVal nPMID As Integer, _
                                   ByVal sTblThresholds_7 As String, ByVal sTblThresholds_9 As String, ByVal sTblThresholds_10 As String, _
                                   ByVal sTblTiming As String, ByVal sTblRoutes As String, ByVal sTblData As String, _
                                   ByVal sTblVelocity As String, ByVal sTblTemperature As String) As DataSet
        'returns thresholds, smolt timing, routes, rearing data and rearing area (velocity, temperature) for the smolt delta model
        Dim sSPName1 As String = "spCSSmoltDeltaRearingThresholds"
        Dim sSPName2 As String = "spCSSmoltDeltaPredationThresholds"
        Dim sSPName3 As String = "spCSSmoltDeltaThermalThresholds"
        Dim sSPName4 As String = "spCSTimeDefs"
        Dim sSPName5 As String = "spCSSmoltDeltaRearingData"
        Dim sSPName6 As String = "spCSSmoltDeltaRoutes"
        Dim sSPName7 As String = "spPhysical_LoadRearingArea"
        Dim sParams As String = ""
        Dim dsAll As DataSet

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            dsAll = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblThresholds_7, sParams)

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblThresholds_9, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName3, sTblThresholds_10, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString & _
                        "|@LifeHistoryID^" & System.Convert.ToInt32(enumLifeHistory.eLifeHistorySmolt).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName4, sTblTiming, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            ' The rearing data call repeats the same run and PMID string as the threshold calls
            ' above.
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName5, sTblData, sParams).Copy())

            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName6, sTblRoutes, sParams).Copy())

            ' The last two tables come from one procedure with no run or PMID; only
            ' @DataInstanceID differs, 152 for velocity and 252 for temperature.
            sParams = "@DataInstanceID^" & System.Convert.ToInt32(enumSmoltRearingArea.eVelocityInstanceID).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName7, sTblVelocity, sParams).Copy())

            sParams = "@DataInstanceID^" & System.Convert.ToInt32(enumSmoltRearingArea.eTemperatureInstanceID).ToString
            dsAll.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName7, sTblTemperature, sParams).Copy())

            Return dsAll

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Row-less table for the smolt delta outputs from spFS_CopyFSOut_CSSmoltDeltaPMs; any failure
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCSSmoltDeltaOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_CSSmoltDeltaPMs") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_CSSmoltDeltaPMs"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Deletes smolt delta output for one run and PMID through spCSSmoltDeltaPMsDelete; the result
    ''' is discarded and failures are only reported.
    ''' </summary>
    Public Sub SmoltDeltaPMsDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes smolt delta output for a given RunID/PMID combination
        Dim sSPName As String = "spCSSmoltDeltaPMsDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)

        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' Writes all rows of dtOutput straight into the server table named by tblName with
    ''' SqlBulkCopy, which uses its own connection built from oSQL.ConnectionString, so this write
    ''' is not part of any transaction begun on oSQL.DBServer. Returns eOk after a completed copy
    ''' and eSaveNotOk on any exception.
    ''' </summary>
    Public Function SmoltDeltaPMsSave(ByVal tblName As String, ByRef dtOutput As DataTable) As enumOutputWriteStatus

        Dim bulkData As SqlBulkCopy = Nothing
        Try
            ' TableLock asks for a table-level lock for the length of the copy instead of row
            ' locks.
            bulkData = New SqlBulkCopy(oSQL.ConnectionString, SqlBulkCopyOptions.TableLock)
            bulkData.DestinationTableName = tblName
            ' With no column mappings set, SqlBulkCopy matches columns by position, so dtOutput
            ' must list its columns in the destination table's order.
            bulkData.WriteToServer(dtOutput)
            bulkData.Close()
            bulkData = Nothing
            ' Clearing after a successful copy lets the caller refill the same table for the next
            ' batch; on failure the rows stay in dtOutput.
            dtOutput.Clear()
            Return enumOutputWriteStatus.eOk
        Catch ex As Exception
            If bulkData IsNot Nothing Then bulkData.Close()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region


#Region "Delta Smelt Spawning DS1 "

    ''' <summary>
    ''' Returns five tables in fixed order with fixed names: spawning settings, habitat settings,
    ''' entrainment settings, PTM and temporal weights; Nothing on any failure.
    ''' </summary>
    Public Function GetDSSettings(ByVal iDS1SpawningID As Integer) As DataSet

        Dim sSPName1 As String = "spFS_GetDS1_SpawningSettings"
        Dim sSPName2 As String = "spFS_GetDS2_HabitatSettings"
        Dim sSPName3 As String = "spFS_GetDS4_EntrainmentSettings"
        Dim sSPName4 As String = "spFS_GetDS4_PTM"
        Dim sSPName5 As String = "spFS_GetDS4_Temporal_Weights"

        ' One ID feeds all five procedures under two parameter names: an ID of 3 sends
        ' "@DS1_SpawningID^3" to the first and "@DS_ID^3" to the other four.
        Dim sParams1 As String = "@DS1_SpawningID^" & Convert.ToString(iDS1SpawningID)
        Dim sParams2 As String = "@DS_ID^" & Convert.ToString(iDS1SpawningID)
        Dim sParams3 As String = "@DS_ID^" & Convert.ToString(iDS1SpawningID)
        Dim sParams4 As String = "@DS_ID^" & Convert.ToString(iDS1SpawningID)
        Dim sParams5 As String = "@DS_ID^" & Convert.ToString(iDS1SpawningID)

        Dim sTblName1 As String = "FS_DSSpawningSettings"
        Dim sTblName2 As String = "FS_DS2HabitatSettings"
        Dim sTblName3 As String = "FS_DS4EntrainmentSettings"
        Dim sTblName4 As String = "FS_DS4_PTM"
        Dim sTblName5 As String = "FS_DS4_Temporal_Weights"

        Dim dsReturn As DataSet

        Try
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblName2, sParams2).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName3, sTblName3, sParams3).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName4, sTblName4, sParams4).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName5, sTblName5, sParams5).Copy())
            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn

    End Function

#Region "Delta Smelt Spawning DS1 FSOut (temp and salinity spatial)  "

    ''' <summary>
    ''' Row-less table for delta smelt spawning output from spFS_CopyFSOut_DS1Spawning; any failure
    ''' returns Nothing.
    ''' </summary>
    Public Function GetDeltaSmeltSpawningOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_DS1Spawning") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_DS1Spawning"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

#End Region

#Region "Delta smelt OMR spatial FSOut (location has weight and PTM OMR)  "

    ''' <summary>
    ''' Row-less table for OMR flow output from spFS_CopyFSOut_OMRFlow; any failure returns Nothing.
    ''' </summary>
    Public Function GetOMRFlowOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_OMRFlow") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_OMRFlow"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

#End Region

    ''' <summary>
    ''' Sends delta smelt spawning rows through spFS_XMLBulkSaveDS1SpawningOutput with the
    ''' dd/MMM/yyyy date rewrite and the shared-transaction blocks of SaveRiparianModelOutput.
    ''' </summary>
    Public Function SaveDeltaSmeltSpawningModelOutput(ByRef dsDeltaSmeltSpawningOutput As DataSet) As enumOutputWriteStatus
        'save Delta Smelt output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveDS1SpawningOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsDeltaSmeltSpawningOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsDeltaSmeltSpawningOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsDeltaSmeltSpawningOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            ' Temperature and Salinity each end only their own column, and DailyDS1 and
            ' CumulativeDS1 differ before the shared "DS1>" ending, so each full suffix matches
            ' one column.
            sXmlDoc = sXmlDoc.Replace("Temperature>", "d>")
            sXmlDoc = sXmlDoc.Replace("Salinity>", "e>")
            sXmlDoc = sXmlDoc.Replace("DailyDS1>", "f>")
            sXmlDoc = sXmlDoc.Replace("CumulativeDS1>", "g>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("c").InnerText
                ' Same culture-dependent parse and dd/MMM/yyyy rewrite as the riparian save,
                ' applied to c; the time of day is dropped.
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Example: 4,380 rows give 4380 / 280 + 1 = 16.64, rounded to 17 blocks: fifteen full
            ' ones, a sixteenth of 180 rows and an empty seventeenth.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

    ''' <summary>
    ''' Sends OMR flow rows (run, date, flow) through spFS_XMLBulkSaveOMRFlowOutput in the same
    ''' block scheme; here Date becomes b, so the date rewrite targets b.
    ''' </summary>
    Public Function SaveOMRFlowOutput(ByRef dsOMRFlowOutput As DataSet) As enumOutputWriteStatus
        'save OMR output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveOMRFlowOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsOMRFlowOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsOMRFlowOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsOMRFlowOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("Date>", "b>")
            ' "OMRFlow>" is the whole flow column name; a column such as WeightedOMRFlow would
            ' also match this pattern, as the entrainment save has to allow for.
            sXmlDoc = sXmlDoc.Replace("OMRFlow>", "c>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("b").InnerText
                ' Same dd/MMM/yyyy rewrite as the riparian save, applied to b.
                node.Item("b").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function


#Region "Delta Smelt Spawning DS1 delete ops"
    ''' <summary>
    ''' Deletes delta smelt spawning output for one run and PMID through spFSDS1SpawningDelete; the
    ''' result is discarded and failures are only reported.
    ''' </summary>
    Public Sub DS1SpawningDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes DS1Spawning output for a given RunID/PMID combination

        Dim sSPName As String = "spFSDS1SpawningDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#End Region

#Region "Delta smelt Habitat X2 and Cover Index inputs and outputs"

    ''' <summary>
    ''' Single-table read of the X2 habitat index relationship into a table with the fixed name
    ''' X2HabitatIndexRelationship; Nothing on error.
    ''' </summary>
    Public Function GetX2HabitatIndexRelationship(ByVal iGetX2HabitatIndexRelationshipDI As Integer) As DataSet
        'Gets the net outmigration relationship from SQL Server for the DS4 route multiply by X2 habitat index and cover index
        Dim sSPName As String = "spFS_GetDS2_X2HabitatIndexRelationship"
        Dim sParams As String = "@X2HabitatIndexRelationshipDI^" & Convert.ToString(iGetX2HabitatIndexRelationshipDI)
        Dim sTableOutName As String = "X2HabitatIndexRelationship"
        Dim dsReturn As DataSet

        Try
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTableOutName, sParams)
            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return dsReturn
    End Function

    ''' <summary>
    ''' Row-less table for DS2 habitat output from spFS_CopyFSOut_DS2Habitat; any failure returns
    ''' Nothing.
    ''' </summary>
    Public Function GetDS2HabitatOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_DS2Habitat") As DataSet
        'output table uses same column names and in same order as FSOut_? tables
        Dim sSPName1 As String = "spFS_CopyFSOut_DS2Habitat"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Sends yearly habitat-index rows through spFS_XMLBulkSaveDS2HabitatOutput; the rows carry a
    ''' water year but no Date column, so nothing is rewritten before the blocks are sent.
    ''' </summary>
    Public Function SaveDS2HabitatOutput(ByRef dsDS2HabitatOutput As DataSet) As enumOutputWriteStatus
        'save DS2Habitat output; uses sp that does an XML bulk save

        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveDS2HabitatOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsDS2HabitatOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsDS2HabitatOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsDS2HabitatOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "b>")
            sXmlDoc = sXmlDoc.Replace("AverageX2>", "c>")
            ' Same a to d layout as the longfin smelt save (run, water year, average X2, index),
            ' with d holding the habitat index here.
            sXmlDoc = sXmlDoc.Replace("HabitatIndex>", "d>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            ' The document is reserialised without any edits here, so the rows sent are the
            ' tag-shortened rows just as GetXml produced them.
            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function


#Region "Delta Smelt DS2 Habitat index delete ops"

    ''' <summary>
    ''' Deletes DS2 habitat output for one run and PMID through spFSDS2HabitatDelete; the result is
    ''' discarded and failures are only reported.
    ''' </summary>
    Public Sub DS2HabitatDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes DS2Habitat output for a given RunID/PMID combination

        Dim sSPName As String = "spFSDS2HabitatDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#End Region

#Region "Delta Smelt DS 4 entrainment inputs and outputs"

    ''' <summary>
    ''' Deletes DS4 entrainment output for one run and PMID through spFSDS4EntrainmentDelete; the
    ''' result is discarded and failures are only reported.
    ''' </summary>
    Public Sub DS4EntrainmentDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes DS 4 entrainment output for a given RunID/PMID combination

        Dim sSPName As String = "spFSDS4EntrainmentDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub


    ''' <summary>
    ''' Row-less table for DS4 entrainment output from spFS_CopyFSOut_DS4Entrainment; any failure
    ''' returns Nothing.
    ''' </summary>
    Public Function GetDeltaSmeltEntrainmentOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_DS4Entrainment") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_DS4Entrainment"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Sends delta smelt entrainment rows through spFS_XMLBulkSaveDS4EntrainmentOutput with the c
    ''' (Date) column rewritten to dd/MMM/yyyy, in the shared-transaction blocks of
    ''' SaveRiparianModelOutput.
    ''' </summary>
    Public Function SaveDeltaSmeltEntrainmentModelOutput(ByRef dsDeltaSmeltEntrainmentOutput As DataSet) As enumOutputWriteStatus
        'save Delta Smelt output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveDS4EntrainmentOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsDeltaSmeltEntrainmentOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsDeltaSmeltEntrainmentOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsDeltaSmeltEntrainmentOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            sXmlDoc = sXmlDoc.Replace("WeightedOMRFlow>", "d>")
            sXmlDoc = sXmlDoc.Replace("EIRatio>", "e>")
            sXmlDoc = sXmlDoc.Replace("Entrainment>", "f>")
            ' If a column ending in one of these suffixes is added, e.g. DailyEntrainment, the
            ' Entrainment pattern would rename its tags too; longer names must then be replaced
            ' first, as the egg-to-fry save does for EmergenceDate.
            sXmlDoc = sXmlDoc.Replace("SpatialWeight>", "g>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("c").InnerText
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Blocks are sent strictly in row order, so an exception on block 3 reaches the Catch
            ' after blocks 1 and 2 have already been passed on the same transaction.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region

#Region "Invasive Deterrence"


    Public Function GetInvasiveDeterrenceSettings(ByVal PmId As enumPMID, ByVal RunId As Integer) As DataSet

        Dim sSPNamePmRegions As String = "spFS_GetPmRegions"
        Dim sSPNameLocByRegion As String = "spFS_GetLocationsByRegion"
        Dim sSPNameRuleSet As String = "spFS_GetInvasiveIdRuleSet"
        Dim sSPNamePOI As String = "spSynPmPeriodOfInterest"
        Dim sSPNameLocWeights As String = "spFS_GetInvasiveLocationWeights"

        Dim sParams As String = ""

        Dim sTblNamePmRegions As String = "Regions"
        Dim sTblNameLocByRegion As String = "LocationsByRegion"
        Dim sTblNameRuleSet As String = "RuleSet"
        Dim sTblNamePOI As String = "PeriodOfInterest"
        Dim sTblNameLocWeights As String = "LocationWeights"

        Dim dsReturn As DataSet

        Try
            sParams = "@PMID^" & Convert.ToString(CInt(PmId))
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPNamePmRegions, sTblNamePmRegions, sParams)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameLocByRegion, sTblNameLocByRegion, sParams).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNamePOI, sTblNamePOI, sParams).Copy())

            ' Appending instead of rebuilding keeps @PMID first, so run 5 with PMID 12 sends
            ' "@PMID^12|@RunID^5" to the last two procedures.
            sParams = sParams & "|@RunID^" & Convert.ToString(RunId)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameRuleSet, sTblNameRuleSet, sParams).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameLocWeights, sTblNameLocWeights, sParams).Copy())
            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return dsReturn
    End Function


    ''' <summary>
    ''' Row-less FSOut_InvasiveDeterrence table; unlike most structure methods the table name is
    ''' fixed, and Clear looks the table up by that same name.
    ''' </summary>
    Public Function GetInvasiveDeterrenceOutputDSstructure() As DataSet

        Const PROCEDURE_NAME As String = "spFS_CopyFSOut_InvasiveDeterrence"
        Const DATASET_NAME As String = "FSOut_InvasiveDeterrence"

        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, PROCEDURE_NAME, DATASET_NAME, sParams)
            dsReturn.Tables(DATASET_NAME).Clear()

            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sends invasive deterrence rows through spFS_XMLBulkSaveInvasiveDeterrenceOutput in the
    ''' shared-transaction blocks of SaveRiparianModelOutput, with d (Date) rewritten to
    ''' dd/MMM/yyyy.
    ''' </summary>
    Public Function SaveInvasiveDeterrenceModelOutput(ByRef dsInvasiveDeterrenceOutput As DataSet) As enumOutputWriteStatus
        'save Invasive Deterrence output; uses sp that does an XML bulk save


        Const BULK_SAVE_SP As String = "spFS_XMLBulkSaveInvasiveDeterrenceOutput"

        Dim dsXMLBulkSave As New DataSet()
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time


        If dsInvasiveDeterrenceOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList

        Try
            nCountOutputRows = dsInvasiveDeterrenceOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsInvasiveDeterrenceOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' Replace is case-sensitive: this matches a column spelled PmID, and a column spelled
            ' PMID would keep its full tag.
            sXmlDoc = sXmlDoc.Replace("PmID>", "b>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "c>")
            sXmlDoc = sXmlDoc.Replace("Date>", "d>")
            sXmlDoc = sXmlDoc.Replace("SalinityDay>", "e>")
            sXmlDoc = sXmlDoc.Replace("SalinityRunningAvgOk>", "f>")
            sXmlDoc = sXmlDoc.Replace("SalinityRunningAvgGood>", "g>")
            sXmlDoc = sXmlDoc.Replace("SuddennessPoorToOk>", "h>")
            sXmlDoc = sXmlDoc.Replace("SuddennessOkToGood>", "i>")
            sXmlDoc = sXmlDoc.Replace("ColorID>", "j>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("d").InnerText
                node.Item("d").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Example: 10 rows give 10 / 280 + 1 = 1.04, so one block of 10 rows carries the final
            ' flag.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, BULK_SAVE_SP, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#Region "Invasive Deterrence delete ops"
    ''' <summary>
    ''' Deletes invasive deterrence output for one run and PMID through spInvasiveDeterrenceDelete;
    ''' the result is discarded and failures are only reported.
    ''' </summary>
    Public Sub InvasiveDeterrenceDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes Invasive Deterrence output for a given RunID/PMID combination


        Const PROCEDURE_NAME As String = "spInvasiveDeterrenceDelete"

        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, PROCEDURE_NAME, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#End Region


#Region "Splittail rearing"

    Public Function GetSplittailSettings(ByVal PmId As enumPMID, ByVal RunId As Integer) As DataSet


        Dim sSPNameRuleSet As String = "spFS_GetSplittailRuleSet"
        Dim sSPNamePOI As String = "spSynPmPeriodOfInterest"
        Dim sSPNameRearingArea As String = "SpFS_GetSplittailRearingArea"

        Dim sParams As String = ""

        Dim sTblNameRuleSet As String = "RuleSet"
        Dim sTblNamePOI As String = "PeriodOfInterest"
        Dim sTblNameRearingArea As String = "RearingArea"

        Dim dsReturn As DataSet

        Try
            sParams = "@PMID^" & Convert.ToString(CInt(PmId))
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPNamePOI, sTblNamePOI, sParams)

            ' After this append both remaining procedures receive "@PMID^n|@RunID^m", with PMID
            ' first.
            sParams = sParams & "|@RunID^" & Convert.ToString(RunId)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameRuleSet, sTblNameRuleSet, sParams).Copy())
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPNameRearingArea, sTblNameRearingArea, sParams).Copy())
            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return dsReturn
    End Function


    ''' <summary>
    ''' Row-less FSOut_Splittail table under a fixed name; any failure returns Nothing.
    ''' </summary>
    Public Function GetSplittailOutputDSstructure() As DataSet

        Const PROCEDURE_NAME As String = "spFS_CopyFSOut_Splittail"
        Const DATASET_NAME As String = "FSOut_Splittail"

        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, PROCEDURE_NAME, DATASET_NAME, sParams)
            dsReturn.Tables(DATASET_NAME).Clear()

            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Bulk copy as in SmoltDeltaPMsSave: its own connection from the connection string, a table
    ''' lock, columns matched by position to tblName, and rows cleared only after a completed copy.
    ''' </summary>
    Public Function SplittailSave(ByVal tblName As String, ByRef dtOutput As DataTable) As enumOutputWriteStatus

        Dim bulkData As SqlBulkCopy = Nothing
        Try
            bulkData = New SqlBulkCopy(oSQL.ConnectionString, SqlBulkCopyOptions.TableLock)
            bulkData.DestinationTableName = tblName
            bulkData.WriteToServer(dtOutput)
            bulkData.Close()
            bulkData = Nothing
            ' dtOutput is emptied only on this success path, so rows from a failed copy remain for
            ' the caller.
            dtOutput.Clear()
            Return enumOutputWriteStatus.eOk
        Catch ex As Exception
            If bulkData IsNot Nothing Then bulkData.Close()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#Region "Splittail delete ops"

    ''' <summary>
    ''' Deletes splittail output for one run and PMID through spSplittailDelete; the result is
    ''' discarded and failures are only reported.
    ''' </summary>
    Public Sub SplittailDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes Splittail output for a given RunID/PMID combination

        Const PROCEDURE_NAME As String = "spSplittailDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, PROCEDURE_NAME, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#End Region

#Region "Tidal Wetland HEP"

#Region "Tidal Wetland HEP input ops"

    ''' <summary>
    ''' Deletes tidal wetland output for one run and PMID through spFSTWDelete; the result is
    ''' discarded and failures are only reported.
    ''' </summary>
    Public Sub TWDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes Tidal Wetland output for a given RunID/PMID combination

        Dim sSPName As String = "spFSTWDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    Public Function GetTWSettings(ByVal iTidalWetlandID As Integer, ByVal iRunID As Integer, _
                                            Optional ByVal sTblName1 As String = "FS_TWSettings", _
                                            Optional ByVal sTblName2 As String = "FS_TWScenarioType") As DataSet
        'get Tidal Wetland scenario settings for modeType; read scenario data from database

        Dim sSPName1 As String = "spFS_GetTWSettings"
        Dim sSPName2 As String = "spFS_GetTWScenarioType"
        Dim sParams As String = ""
        Dim dsReturn As DataSet


        Try
            sParams = "@TWID^" & Convert.ToString(iTidalWetlandID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            ' The parameter string is replaced, not appended, so the scenario-type procedure
            ' receives @RunID alone.
            sParams = "@RunID^" & Convert.ToString(iRunID)
            dsReturn.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSPName2, sTblName2, sParams).Copy())

            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    Public Function GetTWThresholds(ByVal iThresholdID As Integer, _
                                        Optional ByVal sTblName1 As String = "FS_TWThresholds") As DataSet
        'get all Thresholds for determining suitability

        Dim sSPName1 As String = "spFS_GetTWThresholds"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@ThresholdID^" & Convert.ToString(iThresholdID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    ''' <summary>
    ''' Reads inundation data for one location, stage and date range into a single table, or returns
    ''' Nothing on error.
    ''' </summary>
    Public Function GetTWDaysInundated(ByVal iLocationID As Integer, ByVal nStageFeet As Single, ByVal dtStart As Date, ByVal dtEnd As Date, _
                                            Optional ByVal sTblName1 As String = "FS_TWDaysInundated") As DataSet
        'Fetch TW inundation 

        Dim sSPName1 As String = "spFS_GetTWDaysInundated"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            ' Dates use the invariant culture, so 5 March 2001 at midnight is sent as 03/05/2001
            ' 00:00:00 whatever the machine culture; stage is written to six decimals, e.g. 2.5
            ' becomes 2.500000.
            sParams = "@LocationID^" & iLocationID.ToString & _
                        "|@StageFeet^" & nStageFeet.ToString("0.000000") & _
                        "|@StartDate^" & dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & _
                        "|@EndDate^" & dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)

            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)
            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return dsReturn
    End Function

    Public Function StrataDataSet(ByVal nRunID As Integer, ByVal nLocationID As Integer, ByVal nWetlandStrataAreaID As Integer, ByVal sTable As String) As DataSet
        'Fetches the strata

        Dim sSPName As String = "spFS_GetTWStrata"
        Dim sParams As String = ""

        Try
            sParams = "@LocationID^" & nLocationID.ToString
            Dim ds As DataSet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTable, sParams)
            Return ds
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

    Public Function NearestStation(ByVal nLocationID As Integer, ByVal sTable As String) As DataSet
        'Fetches the nearest Elevation station

        Dim sSPName As String = "spFS_GetTWNearestStation"
        Dim sParams As String = ""

        Try
            sParams = "@LocationID^" & nLocationID.ToString
            Dim ds As DataSet = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, sTable, sParams)
            Return ds
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return Nothing
    End Function

#End Region

#Region "Tidal Wetland HEP output ops"

    ''' <summary>
    ''' Row-less table for tidal wetland area output from spFS_CopyFSOut_TWArea; any failure returns
    ''' Nothing.
    ''' </summary>
    Public Function GetTWAreaOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_TWArea") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_TWArea"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Row-less table for tidal wetland inundation output from spFS_CopyFSOut_TWInundation; any
    ''' failure returns Nothing.
    ''' </summary>
    Public Function GetTWInundationOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_TWInundation") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_TWInundation"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Sends wetland area rows through spFS_XMLBulkSaveTWAreaOutput using the riparian block
    ''' scheme, with c (Date) rewritten to dd/MMM/yyyy.
    ''' </summary>
    Public Function SaveTWAreaModelOutput(ByRef dsTidalWetlandOutput As DataSet) As enumOutputWriteStatus
        'save Tidal Wetland output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveTWAreaOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsTidalWetlandOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsTidalWetlandOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsTidalWetlandOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            ' Unit suffixes such as _m2 and _ppt are part of the column names, so the patterns
            ' must include them to match.
            sXmlDoc = sXmlDoc.Replace("WetlandArea_m2>", "d>")
            sXmlDoc = sXmlDoc.Replace("AvgSalinity_ppt>", "e>")
            sXmlDoc = sXmlDoc.Replace("MTL_m>", "f>")
            sXmlDoc = sXmlDoc.Replace("EHW_m>", "g>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("c").InnerText
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' Example: 560 rows give 560 / 280 + 1 = 3, so 3 blocks, two full and an empty third.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

    ''' <summary>
    ''' Sends per-stratum inundation rows through spFS_XMLBulkSaveTWInundationOutput in the same
    ''' block scheme, with c (Date) rewritten to dd/MMM/yyyy.
    ''' </summary>
    Public Function SaveTWInundationModelOutput(ByRef dsTidalWetlandOutput As DataSet) As enumOutputWriteStatus
        'save Tidal Wetland output; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveTWInundationOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsTidalWetlandOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsTidalWetlandOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsTidalWetlandOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "b>")
            sXmlDoc = sXmlDoc.Replace("Date>", "c>")
            sXmlDoc = sXmlDoc.Replace("StratumNum>", "d>")
            ' HoursInundated, DaysInundated and PercentInundated differ before the shared
            ' "Inundated>" ending, so each full suffix matches one column only.
            sXmlDoc = sXmlDoc.Replace("HoursInundated>", "e>")
            sXmlDoc = sXmlDoc.Replace("DaysInundated>", "f>")
            sXmlDoc = sXmlDoc.Replace("PercentInundated>", "g>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            For Each node In nodeList 'Ensure month-oday-year date formatting
                dtDate = node.Item("c").InnerText
                node.Item("c").InnerText = Format(CDate(dtDate.ToShortDateString), "dd/MMM/yyyy")
            Next node

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

#End Region

#End Region


#Region "Longfin Smelt Spawning LS1 Abundance Index "

    Public Function GetLongfinSmeltSettings(ByVal iLongfinSmeltID As Integer) As DataSet

        Dim sSPName1 As String = "spFS_GetLS1_AbundanceIndexSettings"
        Dim sParams1 As String = "@LS_ID^" & Convert.ToString(iLongfinSmeltID)
        Dim sTblName1 As String = "FS_LS1_AbundanceIndex"
        Dim dsReturn As DataSet

        Try
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            Return dsReturn

        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn

    End Function

#Region "Longfin Smelt LS1 delete ops"
    ''' <summary>
    ''' Deletes LS1 abundance index output for one run and PMID through spFSLS1AbundanceIndexDelete;
    ''' the result is discarded and failures are only reported.
    ''' </summary>
    Public Sub LS1AbundanceIndexDelete(ByVal nRunID As Integer, ByVal nPMID As Integer)
        'deletes LS1 abundance index output for a given RunID/PMID combination

        Dim sSPName As String = "spFSLS1AbundanceIndexDelete"
        Dim sParams As String = ""

        Try
            sParams = "@RunID^" & nRunID.ToString & _
                        "|@PMID^" & nPMID.ToString

            oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName, "Junk", sParams)
        Catch ex As Exception
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Longfin Smelt Spawning LS1 FSOut  "

    ''' <summary>
    ''' Row-less table for LS1 abundance index output from spFS_CopyFSOut_LS1AbundanceIndex; any
    ''' failure returns Nothing.
    ''' </summary>
    Public Function GetLS1AbundanceIndexOutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_LS1AbundanceIndex") As DataSet
        'output table uses same column names and in same order as FSOut_? tables

        Dim sSPName1 As String = "spFS_CopyFSOut_LS1AbundanceIndex"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function


    ''' <summary>
    ''' Sends yearly abundance-index rows through spFS_XMLBulkSaveLS1AbundanceIndexOutput; the rows
    ''' have no Date column, so no rewrite happens before the blocks are sent.
    ''' </summary>
    Public Function SaveLS1AbundanceIndexOutput(ByRef dsLS1AbundanceIndexOutput As DataSet) As enumOutputWriteStatus
        'save LS1AbundanceIndex output; uses sp that does an XML bulk save

        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveLS1AbundanceIndexOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsLS1AbundanceIndexOutput.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim dtDate As Date

        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer

        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsLS1AbundanceIndexOutput.Tables(0).Rows.Count
            dsXMLBulkSave = dsLS1AbundanceIndexOutput
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' WaterYear and AverageX2 take b and c, the same letters the DS2 habitat save uses for
            ' them.
            sXmlDoc = sXmlDoc.Replace("WaterYear>", "b>")
            sXmlDoc = sXmlDoc.Replace("AverageX2>", "c>")
            sXmlDoc = sXmlDoc.Replace("AbundanceIndex>", "d>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            dtDate = Nothing
            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function


#End Region


#End Region

#Region "SummaryOut"

    Public Function GetPMThresholds(ByVal iThresholdID As Integer, _
                                       Optional ByVal sTblName1 As String = "SummaryOut_PMThresholds") As DataSet
        'gets summaryout thresholds for colors  
        Dim sSPName1 As String = "spFS_GetPMThresholds"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@ID^" & Convert.ToString(iThresholdID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    ''' <summary>
    ''' Row-less annual color table from spFS_CopyFSOut_ARollColor; any failure returns Nothing.
    ''' </summary>
    Public Function GetFSOut_ARollColorDSstructure(Optional ByVal sTblName1 As String = "FSOut_ARollColor") As DataSet
        'get empty ARoll Color table
        Dim sSPName1 As String = "spFS_CopyFSOut_ARollColor"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds

        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Row-less spatial annual color table, used by the single-row SaveFSOut_ARollColorSpatial
    ''' overload, which fills its RunID, Year, PMID, LocationID, AnnualSpatialColorID and
    ''' LocationWeight columns by name.
    ''' </summary>
    Public Function GetFSOut_ARollColorSpatialDSstructure(Optional ByVal sTblName1 As String = "FSOut_ARollColorSpatial") As DataSet
        'output table uses same column names and in same order as FSOut_? tables
        Dim sSPName1 As String = "spFS_CopyFSOut_ARollColorSpatial"
        Dim sParams1 As String = ""
        Dim ds As DataSet

        Try
            ds = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams1)
            ds.Tables(sTblName1).Clear()
            Return ds
        Catch ex As Exception
            ds = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Reads the count of green initiations for a run into FSOut_RiparianGreenCount by default;
    ''' Nothing on error.
    ''' </summary>
    Public Function GetRiparianGreenCount(ByVal iRunID As Integer, _
                                       Optional ByVal sTblName1 As String = "FSOut_RiparianGreenCount") As DataSet
        'gets count of number of green initiations 
        Dim sSPName1 As String = "spFSOut_GetRiparianGreenCount"
        Dim sParams As String = ""
        Dim dsReturn As DataSet

        Try
            sParams = "@RunID^" & Convert.ToString(iRunID)
            dsReturn = oSQL.CreateDataSet(CommandType.StoredProcedure, sSPName1, sTblName1, sParams)

            Return dsReturn
        Catch ex As Exception
            dsReturn = Nothing
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return dsReturn
    End Function

    ''' <summary>
    ''' Sends annual color rows through spFS_XMLBulkSaveFSOut_ARollColorOutput in the
    ''' shared-transaction blocks of SaveRiparianModelOutput; rows carry a Year but no Date, so
    ''' there is no rewrite step.
    ''' </summary>
    Public Function SaveFSOut_ARollColors(ByRef dsFSOut_ARollColor As DataSet) As enumOutputWriteStatus
        'save annual colors to table; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveFSOut_ARollColorOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsFSOut_ARollColor.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer
        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsFSOut_ARollColor.Tables(0).Rows.Count
            dsXMLBulkSave = dsFSOut_ARollColor
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' No other column in this table may end in "Year>": a column such as WaterYear would
            ' also be turned into b.
            sXmlDoc = sXmlDoc.Replace("Year>", "b>")
            sXmlDoc = sXmlDoc.Replace("PMID>", "c>")
            sXmlDoc = sXmlDoc.Replace("AnnualColorID>", "d>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function

    ''' <summary>
    ''' Saves one spatial color row: gets the empty table from
    ''' GetFSOut_ARollColorSpatialDSstructure, adds the row, and hands the DataSet to the DataSet
    ''' overload below, returning eOk only when that save does.
    ''' </summary>
    Public Function SaveFSOut_ARollColorSpatial(ByVal iRunID As Integer, ByVal Year As Integer, ByVal iPMID As Integer, ByVal iLocationID As Integer, ByVal AnnualSpatialColorID As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, Optional ByVal LocationWeight As Single = -1) As enumOutputWriteStatus
        'save annual colors to table; uses XML bulk save
        Try
            ' Assigning to the function name sets the value returned if execution leaves without a
            ' Return, which is what happens after the Catch runs.
            SaveFSOut_ARollColorSpatial = enumOutputWriteStatus.eSaveNotOk
            Dim ds As New DataSet()

            ' If the structure call fails it returns Nothing, ds.Tables then throws, and the
            ' method returns the eSaveNotOk set above.
            ds = GetFSOut_ARollColorSpatialDSstructure()  'get empty table

            Dim dr As DataRow
            dr = ds.Tables(0).NewRow()
            dr("RunID") = iRunID
            dr("Year") = Year
            dr("PMID") = iPMID
            dr("LocationID") = iLocationID
            dr("AnnualSpatialColorID") = AnnualSpatialColorID

            ' Any negative weight, including the default -1, is stored as DBNull; 0 is kept as a
            ' real weight.
            If LocationWeight >= 0 Then
                dr("LocationWeight") = LocationWeight
            Else        'for when location has no weight (Ex: Event Outputs)
                ' GetXml leaves DBNull columns out, so this row reaches the procedure with no f
                ' element.
                dr("LocationWeight") = DBNull.Value
            End If

            ds.Tables(0).Rows.Add(dr)

            ' ds is a DataSet, so overload resolution picks the ByRef DataSet version; that call
            ' renames ds to InsertRows and its table to R, which touches only this local DataSet.
            If SaveFSOut_ARollColorSpatial(ds) = enumOutputWriteStatus.eOk Then
                Return enumOutputWriteStatus.eOk
            Else
                Return enumOutputWriteStatus.eSaveNotOk
            End If

        Catch ex As Exception
            SaveFSOut_ARollColorSpatial = enumOutputWriteStatus.eSaveNotOk
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Function

    ''' <summary>
    ''' Sends spatial annual color rows through spFS_XMLBulkSaveFSOut_ARollColorSpatialOutput using
    ''' the riparian block scheme without a date step; a row whose LocationWeight was DBNull arrives
    ''' without its f element.
    ''' </summary>
    Public Function SaveFSOut_ARollColorSpatial(ByRef dsFSOut_ARollColorSpatial As DataSet) As enumOutputWriteStatus
        'save annual colors to table; uses sp that does an XML bulk save
        Dim dsXMLBulkSave As New DataSet()
        Dim sSpName As String = "spFS_XMLBulkSaveFSOut_ARollColorSpatialOutput"
        Dim dtBeforeProcessing As Date = Date.Now      'Debug - clock processing time

        If dsFSOut_ARollColorSpatial.Tables.Count > 1 Then   'Debug - for now only 1 table
            Return enumOutputWriteStatus.eSaveNotOk
        End If

        Dim sSQL As String
        Dim sRowPattern As String
        Dim sXmlDoc As String
        Dim nLoop As Integer
        Dim nCountOutputRows As Integer
        Dim nCountBlockRowsForOutputAtOnce As Integer
        Dim nCountOutputRowsWriteCounter As Integer
        Dim nRowCountSQLblocksForSave As Integer
        Dim sqlTransaction As SqlTransaction
        Dim xmlDoc As XmlDocument
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        Try
            nCountOutputRows = dsFSOut_ARollColorSpatial.Tables(0).Rows.Count
            dsXMLBulkSave = dsFSOut_ARollColorSpatial
            dsXMLBulkSave.DataSetName = "InsertRows"
            dsXMLBulkSave.Tables(0).TableName = "R"
            sRowPattern = "/InsertRows/R"
            sXmlDoc = dsXMLBulkSave.GetXml()

            'tag replacements (short tags make file shorter)
            sXmlDoc = sXmlDoc.Replace("RunID>", "a>")
            ' Year is replaced before the longer names, and neither AnnualSpatialColorID nor
            ' LocationWeight ends in "Year>", so each of the letters a to f stands for exactly one
            ' column.
            sXmlDoc = sXmlDoc.Replace("Year>", "b>")
            sXmlDoc = sXmlDoc.Replace("PMID>", "c>")
            sXmlDoc = sXmlDoc.Replace("LocationID>", "d>")
            sXmlDoc = sXmlDoc.Replace("AnnualSpatialColorID>", "e>")
            sXmlDoc = sXmlDoc.Replace("LocationWeight>", "f>")

            xmlDoc = New XmlDocument()      'create an XML document object
            xmlDoc.PreserveWhitespace = True 'PreserveWhitespace of the node
            xmlDoc.LoadXml(sXmlDoc)          'load the xml
            nodeList = xmlDoc.SelectNodes(sRowPattern) 'Load Rows from XML

            sXmlDoc = xmlDoc.OuterXml   'reload new tag replacements
            xmlDoc.LoadXml(sXmlDoc)

            ' The single-row overload above gives 1 / 280 + 1 = 1.004, so one block of one row
            ' that also carries the final flag.
            nRowCountSQLblocksForSave = CInt((nCountOutputRows / 280) + 1)
            nCountOutputRowsWriteCounter = 0
            If nRowCountSQLblocksForSave < 1 Then
                nRowCountSQLblocksForSave = 1
            End If

            If oSQL.DBServer.State <> ConnectionState.Open Then
                oSQL.DBServer.Open()
            End If
            sqlTransaction = oSQL.DBServer.BeginTransaction()

            'process save in batches
            For nLoop = 1 To nRowCountSQLblocksForSave
                sXmlDoc = "<InsertRows>" & vbCr

                nCountBlockRowsForOutputAtOnce = 1
                Do Until nCountBlockRowsForOutputAtOnce > 280
                    If nCountOutputRowsWriteCounter <= (nCountOutputRows - 1) Then
                        sXmlDoc = sXmlDoc & nodeList.Item(nCountOutputRowsWriteCounter).OuterXml & vbCr 'write row
                        nCountOutputRowsWriteCounter = nCountOutputRowsWriteCounter + 1
                    End If
                    nCountBlockRowsForOutputAtOnce = nCountBlockRowsForOutputAtOnce + 1
                Loop
                sXmlDoc = sXmlDoc & "</InsertRows>"

                'last loop commit transaction
                sSQL = "@RowPattern^" & sRowPattern & "|@XMLdoc^" & sXmlDoc
                oSQL.DoInsertCommand(CommandType.StoredProcedure, sSpName, sSQL, False, True, sqlTransaction, IIf(nLoop = nRowCountSQLblocksForSave, True, False))
            Next

            sqlTransaction = Nothing
            dsXMLBulkSave = Nothing
            nodeList = Nothing
            node = Nothing
            xmlDoc = Nothing
            Return enumOutputWriteStatus.eOk

        Catch ex As Exception
            If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
            DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodInfo.GetCurrentMethod().DeclaringType.FullName, MethodInfo.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumOutputWriteStatus.eSaveNotOk
        End Try
    End Function


#End Region


End Class

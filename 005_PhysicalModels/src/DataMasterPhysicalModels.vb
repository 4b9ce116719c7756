' Wraps calls to physical-model stored procedures through the oSQL helper and returns their
' results as DataSets. Each Load method fills a main table for one data instance and then appends
' lookup tables to the same DataSet. SaveX2Output turns an X2 output table into compact XML and
' sends it in chunks of 280 rows, all within one transaction on oSQL's connection. Every method
' hands errors to ProcessException and then returns Nothing, FailedWrite or no result, so callers
' must check what comes back.
Option Explicit On
Imports DataMaster.DataMaster
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.enumCommonProcedures
Imports System.Xml

''' <summary>
''' Data master class for physical models processing.  Must be instantiated with the database and server names.
''' </summary>
''' <remarks>
''' Inherits DataMaster.DataMaster
''' </remarks>
Public Class DataMasterPhysicalModels : Inherits DataMaster.DataMaster
	Private Const cX2DataKind As Short = 102
	'''<exclude/>
	Public Shadows Function LoadFlows(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = #12:00:00 AM#, Optional ByVal dtEnd As Date = #12:00:00 AM#, Optional ByVal sTblName1 As String = "DataImport_Flow", Optional ByVal sTblName2 As String = "UniqueFlowLocationIDs") As DataSet
		Dim sSProc As String = "spPhysical_LoadFlows"
		Dim sSProcUniqueLocations As String = "spPhysical_LoadUniqueFlowLocations"
		Dim sSQL As String = ""
		Try
			' The optional dates default to #12:00:00 AM#, which is the same value as Nothing for
			' a Date. If dtStart is omitted, only the instance ID is sent and the date range is
			' left to the procedure.
			If dtStart = Nothing Then
				' Parameters travel as "@Name^value" pairs joined by "|". For example, instance 5
				' gives "@DataInstanceID^5".
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			Else
				' If a start date is given without an end date, the range is left open by using
				' Date.MaxValue.
				If dtEnd = Nothing Then dtEnd = Date.MaxValue
				' Convert.ToString formats the dates in the current culture, so the procedure
				' receives them as culture-dependent text.
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID) & _
				 "|@dtStart^" & Convert.ToString(dtStart) & _
				 "|@dtEnd^" & Convert.ToString(dtEnd)
			End If
			LoadFlows = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			' The unique-locations query gets only the instance ID, whatever date range was used
			' above. Copy gives a detached table, so Tables.Add cannot reject it for already
			' belonging to another DataSet.
			LoadFlows.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcUniqueLocations, sTblName2, sSQL).Copy)

			Return LoadFlows
		Catch err As Exception
			' Callers get Nothing on any failure, after the error has been logged.
			LoadFlows = Nothing
			' The type and method names are read through reflection, so this same call can be used
			' unchanged in every method.
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	'''<exclude/>
	Public Function ResolveFlowUnits(ByVal DataInstanceID As Integer, Optional ByVal sTblName1 As String = "DataInstance_UnitsEtc") As DataSet
		Dim sSProc As String = "spGeneral_DataInstance_UnitsEtc"
		Dim sSQL As String = ""
		Try
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			' Returns the same procedure and table name as ResolveTempUnits; the two differ only
			' in their name.
			ResolveFlowUnits = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			Return ResolveFlowUnits
		Catch err As Exception
			ResolveFlowUnits = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	'''<exclude/>
	Public Shadows Function LoadTemperatures(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = #12:00:00 AM#, Optional ByVal dtEnd As Date = #12:00:00 AM#, Optional ByVal sTblName1 As String = "DataImport_Temperature", Optional ByVal sTblName2 As String = "UniqueTempLocationIDs") As DataSet
		Dim sSProc As String = "spPhysical_LoadTemperatures"
		Dim sSProcUniqueLocations As String = "spPhysical_LoadUniqueTempLocations"
		Dim sSQL As String = ""
		Try
			If dtStart = Nothing Then
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			Else
				If dtEnd = Nothing Then dtEnd = Date.MaxValue
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID) & _
				 "|@dtStart^" & Convert.ToString(dtStart) & _
				 "|@dtEnd^" & Convert.ToString(dtEnd)
			End If
			' Follows the same two-step pattern as LoadFlows: a date-filtered main table, then
			' unique locations filtered by instance only.
			LoadTemperatures = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			LoadTemperatures.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcUniqueLocations, sTblName2, sSQL).Copy)

			Return LoadTemperatures
		Catch err As Exception
			LoadTemperatures = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	'''<exclude/>
	Public Function ResolveTempUnits(ByVal DataInstanceID As Integer, Optional ByVal sTblName1 As String = "DataInstance_UnitsEtc") As DataSet
		Dim sSProc As String = "spGeneral_DataInstance_UnitsEtc"
		Dim sSQL As String = ""
		Try
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			ResolveTempUnits = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			Return ResolveTempUnits
		Catch err As Exception
			ResolveTempUnits = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	'''<exclude/>
	Public Shadows Function LoadEC(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = #12:00:00 AM#, Optional ByVal dtEnd As Date = #12:00:00 AM#, Optional ByVal sTblName1 As String = "DataImport_EC", Optional ByVal sTblName2 As String = "UniqueECLocationIDs") As DataSet
		Dim sSProc As String = "spPhysical_LoadEC"
		Dim sSProcUniqueLocations As String = "spPhysical_LoadUniqueECLocations"
		Dim sSProcECToTDS As String = "spPhysical_LoadECToTDS"
		Dim sSProcECTDSWaterYear As String = "spPhysical_LoadWaterYear"
		Dim sSProcECRegression As String = "spPhysical_LoadECRegression"
		Dim sSQL As String = ""
		Dim sTblName3 As String = "DataImport_EcToTds"
		Dim sTblName4 As String = "Data_WaterYearLookup"
		Dim sTblName5 As String = "DataImport_EcLocationRegressions"

		Try
			If dtStart = Nothing Then
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			Else
				If dtEnd = Nothing Then dtEnd = Date.MaxValue
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID) & _
				 "|@dtStart^" & Convert.ToString(dtStart) & _
				 "|@dtEnd^" & Convert.ToString(dtEnd)
			End If
			LoadEC = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			LoadEC.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcUniqueLocations, sTblName2, sSQL).Copy)
			' These three lookup tables are loaded with an empty parameter string, so they do not
			' depend on the instance or dates. On success the result holds five tables.
			LoadEC.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcECToTDS, sTblName3, "").Copy)
			LoadEC.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcECTDSWaterYear, sTblName4, "").Copy)
			LoadEC.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcECRegression, sTblName5, "").Copy)

			Return LoadEC
		Catch err As Exception
			LoadEC = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function

	'''<exclude/>
	Public Function GetX2OutputDSstructure(Optional ByVal sTblName1 As String = "FSOut_X2") As DataSet
		Dim sSProc As String = "spFS_CopyFSOut_X2"
		Dim sSQL As String = ""
		Try
			' The copy procedure's result is used only for its column layout; clearing its rows
			' leaves an empty table that callers can fill for SaveX2Output.
			GetX2OutputDSstructure = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			GetX2OutputDSstructure.Tables(sTblName1).Clear()
			Return GetX2OutputDSstructure
		Catch err As Exception
			GetX2OutputDSstructure = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	''' <summary>
	''' Because ds points to the same object as dsXsOutput, the caller's DataSet is renamed to
	''' InsertRows and its table to R.
	''' </summary>
	Public Shadows Function SaveX2Output(ByRef dsXsOutput As DataSet) As enumOutputWriteStatus
		Dim ds As New DataSet
		Dim sSProcSave As String = "spFS_XMLBulkSaveX2Output"
		Dim sSQL As String
		Dim sXMLConstruct As String
		Dim dTime As Date = Now
		Dim sRowPattern As String
		Dim sNodeListStartString As String
		Dim i As Integer
		Dim iCtr As Integer
		Dim iNumChunks As Integer
		Dim iChunkNum As Integer
		Dim ROWCOUNT As Integer
		Dim iTestInt As Integer
		Dim dTestDate As Date
		Dim xACTransactionSave As SqlClient.SqlTransaction
		Dim xmlDoc As XmlDocument
		Dim xntEachNode As XmlNode
		Dim xnlCurrentRowList As XmlNodeList

		' Only a single-table DataSet is accepted. With zero tables, Tables(0) below throws and
		' the catch also returns FailedWrite.
		If dsXsOutput.Tables.Count > 1 Then
			Return enumOutputWriteStatus.FailedWrite
		End If

		Try
			ROWCOUNT = dsXsOutput.Tables(0).Rows.Count

			ds = dsXsOutput

			' Get rid of the reserved name 'Table'
			ds.DataSetName = "InsertRows"
			' These names set the XML shape to <InsertRows><R>…</R></InsertRows>, matching
			' sNodeListStartString, which is also sent as @RowPattern.
			ds.Tables(0).TableName = "R"
			sNodeListStartString = "/InsertRows/R"


			sXMLConstruct = ds.GetXml


			'Change the field names to one letter only, which means a
			'huge size decrease in the XML
			sXMLConstruct = sXMLConstruct.Replace("RunID>", "a>")
			sXMLConstruct = sXMLConstruct.Replace("Date>", "b>")
			sXMLConstruct = sXMLConstruct.Replace("X2>", "c>")
			sXMLConstruct = sXMLConstruct.Replace("FromRKI>", "d>")
			sXMLConstruct = sXMLConstruct.Replace("FromSalinity>", "e>")
			sXMLConstruct = sXMLConstruct.Replace("ToRKI>", "f>")
			sXMLConstruct = sXMLConstruct.Replace("ToSalinity>", "g>")

			xmlDoc = New XmlDocument
			xmlDoc.PreserveWhitespace = True
			xmlDoc.LoadXml(sXMLConstruct)
			xnlCurrentRowList = xmlDoc.SelectNodes(sNodeListStartString)
			For Each xntEachNode In xnlCurrentRowList
				' GetXml leaves out null columns, so a row with no Date has no "b" element. The
				' indexer then returns Nothing, and the resulting exception ends in FailedWrite.
				dTestDate = CDate(xntEachNode("b").InnerText)
				' Going through ToShortDateString drops the time part. The output is
				' day/abbreviated month/four-digit year, with the month name taken from the
				' current culture.
				xntEachNode("b").InnerText = Format(CDate(dTestDate.ToShortDateString), "dd/MMM/yyyy")
			Next

			sXMLConstruct = xmlDoc.OuterXml
			xmlDoc.LoadXml(sXMLConstruct)


			'Transmitting the whole XS dataset as XML data can be too big, so we break
			'it up into smaller chunks.  Too far, though.  Too small slows the process down
			'too much.  Somewhere in the middle is good (for fastest - maybe ~400 records or fewer).
			iNumChunks = CInt(ROWCOUNT / 280 + 1)

			' iTestInt is the index of the next row to send and keeps running across chunks. The
			' chunk count above uses CInt, which rounds to even: 600 rows give CInt(3.14)=3 chunks
			' (280, 280, 40), and 560 rows give 3 chunks, the last one empty.
			iTestInt = 0
			If iNumChunks < 1 Then
				iNumChunks = 1
			End If

			' The transaction is started on oSQL's shared connection, which is opened first if
			' needed.
			If (oSQL.DBServer.State <> ConnectionState.Open) Then oSQL.DBServer.Open()
			xACTransactionSave = oSQL.DBServer.BeginTransaction
			For iChunkNum = 1 To iNumChunks
				sXMLConstruct = "<InsertRows>" & vbCr
				For iCtr = 1 To 280
					' Stops adding rows once every row is used, so the last chunk may hold fewer
					' than 280 rows or none.
					If iTestInt <= ROWCOUNT - 1 Then
						sXMLConstruct = sXMLConstruct & xnlCurrentRowList.Item(iTestInt).OuterXml & vbCr
						iTestInt += 1
					End If
				Next
				sXMLConstruct = sXMLConstruct & "</InsertRows>"
				sSQL = "@RowPattern^" & sNodeListStartString & _
					   "|@XMLdoc^" & sXMLConstruct

				' Every chunk uses the same transaction. The last argument is True only for the
				' final chunk.
				oSQL.DoInsertCommand(CommandType.StoredProcedure, sSProcSave, sSQL, False, True, xACTransactionSave, IIf(iChunkNum = iNumChunks, True, False))
			Next


			xACTransactionSave = Nothing

			ds = Nothing
			xnlCurrentRowList = Nothing
			xntEachNode = Nothing
			xmlDoc = Nothing

			Return enumOutputWriteStatus.WroteOK
		Catch err As Exception
			' Disposing an uncommitted SqlTransaction rolls it back, so rows from earlier chunks
			' are not kept.
			If xACTransactionSave IsNot Nothing Then xACTransactionSave.Dispose()
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
			Return enumOutputWriteStatus.FailedWrite
		End Try
	End Function
	'''<exclude/>
	Public Function GetX2Route() As DataSet
		Dim sSProc As String = "spPhysical_GetX2_Route"
		' The X2 data kind is fixed by the class constant, so the method takes no arguments.
		Dim sSQL As String = "@DataKindID^" & cX2DataKind.ToString
		Dim sTblName As String = "X2_Route"

		Try
			GetX2Route = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName, sSQL)
			Return GetX2Route
		Catch err As Exception
			GetX2Route = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function
	'''<exclude/>
	Public Sub X2Delete(ByVal nRunID As Integer)
		Dim sSProc As String = "spFSX2Delete"
		Dim sSQL As String = ""
		Try
			sSQL = "@RunID^" & nRunID.ToString
			' The returned DataSet is discarded. Failures are only logged, so the caller gets no
			' sign of them.
			oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, "Junk", sSQL)
		Catch err As Exception
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Sub
	'''<exclude/>
	Public Shadows Function LoadStage(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = #12:00:00 AM#, Optional ByVal dtEnd As Date = #12:00:00 AM#, Optional ByVal sTblName1 As String = "DataImport_Stage", Optional ByVal sTblName2 As String = "UniqueSTLocationIDs") As DataSet
		Dim sSProc As String = "spPhysical_LoadStage"
		Dim sSProcUniqueLocations As String = "spPhysical_LoadUniqueStageLocations"
		Dim sSQL As String = ""
		Try
			If dtStart = Nothing Then
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			Else
				If dtEnd = Nothing Then dtEnd = Date.MaxValue
				sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID) & _
				 "|@dtStart^" & Convert.ToString(dtStart) & _
				 "|@dtEnd^" & Convert.ToString(dtEnd)
			End If
			' Same flow as LoadFlows; only the date-filtered main query uses dtStart and dtEnd.
			LoadStage = oSQL.CreateDataSet(CommandType.StoredProcedure, sSProc, sTblName1, sSQL)
			sSQL = "@DataInstanceID^" & Convert.ToString(DataInstanceID)
			LoadStage.Tables.Add(oSQL.MakeDataTable(CommandType.StoredProcedure, sSProcUniqueLocations, sTblName2, sSQL).Copy)

			Return LoadStage
		Catch err As Exception
			LoadStage = Nothing
			ProcessException(err, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
		End Try
	End Function


End Class

' Turns one stored threshold record into annual colour rows for a run and saves them, with a
' separate rule for each model type. The constructor loads the record by ID through the supplied
' DataMasterFSModels and copies its columns into fields, which are exposed as read/write
' properties. AnnualRollup dispatches on the model type. The Riparian branch works out a colour
' for each water year by comparing green counts with two count thresholds. The BankSwallows branch
' hands the whole run to a data-layer rollup. The other handled branches save one colour and year
' that the caller supplies. Rows built in this class carry the run ID and PMID_Or_DataKindID, so
' the constructor must load the record before any rollup is useful.
Imports DataMaster.MUtilitiesGeneral
''' <summary>
''' The constructor fills the fields once, and the setters can change them later. Rollups read the
''' current property values when they are called, so changing PMID_Or_DataKindID or a count
''' threshold affects every later save.
''' </summary>
Public Class Threshold_RollupMgr
#Region "Class Variables"
    ''' <summary>
    ''' Data-access object passed in by the caller; every load and save in the class goes through it
    ''' by way of the private DataMaster property.
    ''' </summary>
    Private m_DataMaster As DataMasterFSModels
    Private m_iThresholdID As Integer
    Private m_iPMID As Integer
    Private m_strName As String
    Private m_strAltName As String
    Private m_bIsFocalSpeciesPM As Boolean
    Private m_bIsPositiveDirection As Boolean
    ''' <summary>
    ''' Exposed as the InvalidationFlow property, although it is loaded from the InvalidationQ
    ''' column.
    ''' </summary>
    Private m_sngInvalidationQ As Single
    Private m_strFSOutTableName As String
    Private m_dblGoodOkTransValue As Double
    Private m_dblOkBadTransValue As Double
    Private m_sngARollGoodOkTransValue As Single
    Private m_sngARollOkBadTransValue As Single
    Private m_sngTransNumStDev As Single
    Private m_iARollGoodCountAssignGood As Integer
    Private m_iARollGoodCountAssignOk As Integer
    Private m_iARollGoodCountAssignBad As Integer
    Private m_iARollOkCountAssignGood As Integer
    Private m_iARollOkCountAssignOk As Integer
    Private m_iARollOkCountAssignBad As Integer
    Private m_iARollBadCountAssignGood As Integer
    Private m_iARollBadCountAssignOk As Integer
    Private m_iARollBadCountAssignBad As Integer
    Private m_sngARollNumStDev As Single
    Private m_strPrecedenceDescr As String
    Private m_strNote As String

#End Region
#Region "Constructors"
    ''' <summary>
    ''' Only Tables(0).Rows(0) of the lookup result is read. An empty result raises inside the Try,
    ''' and any field not yet assigned keeps its default of 0, False or Nothing.
    ''' </summary>
    Sub New(ByVal iThresholdID As Integer, ByRef myDataMaster As DataMasterFSModels)

        Try
            'threshold has already been inserted into the generic table.
            'Now fetch it from that table and copy into local class vars.

            Dim DS As DataSet
            m_iThresholdID = iThresholdID
            ' Must be assigned before the next statement, because the DataMaster property used
            ' there returns m_DataMaster; with the two lines swapped, that call would run on
            ' Nothing.
            m_DataMaster = myDataMaster
            DS = DataMaster.GetPMThresholds(iThresholdID, "SummaryOut_PMThresholds")

            ' PMID, Name, AlternateName, IsFocalSpeciesPM, IsPositiveDirection and FSOutTableName
            ' are converted directly, without NullSafetyWrap. A DBNull in any of them raises a
            ' cast error, and every assignment after it is skipped, so these columns must hold
            ' values.
            m_iPMID = DS.Tables(0).Rows(0)("PMID")
            m_strName = DS.Tables(0).Rows(0)("Name")
            m_strAltName = DS.Tables(0).Rows(0)("AlternateName")
            m_bIsFocalSpeciesPM = DS.Tables(0).Rows(0)("IsFocalSpeciesPM")
            m_bIsPositiveDirection = DS.Tables(0).Rows(0)("IsPositiveDirection")
            ' The remaining columns pass through NullSafetyWrap with the enumTYPES code that
            ' matches the target field: eSingle, eDouble, eInteg or eString.
            m_sngInvalidationQ = NullSafetyWrap(DS.Tables(0).Rows(0)("InvalidationQ"), enumTYPES.eSingle)
            m_strFSOutTableName = DS.Tables(0).Rows(0)("FSOutTableName")
            m_dblGoodOkTransValue = NullSafetyWrap(DS.Tables(0).Rows(0)("GoodOkTransValue"), enumTYPES.eDouble)
            m_dblOkBadTransValue = NullSafetyWrap(DS.Tables(0).Rows(0)("OkBadTransValue"), enumTYPES.eDouble)
            m_sngTransNumStDev = NullSafetyWrap(DS.Tables(0).Rows(0)("TransNumStDev"), enumTYPES.eSingle)
            m_sngARollGoodOkTransValue = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollGoodOkTransValue"), enumTYPES.eSingle)
            m_sngARollOkBadTransValue = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollOkBadTransValue"), enumTYPES.eSingle)

            m_iARollGoodCountAssignGood = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollGoodCountAssignGood"), enumTYPES.eInteg)
            m_iARollGoodCountAssignOk = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollGoodCountAssignOk"), enumTYPES.eInteg)
            m_iARollGoodCountAssignBad = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollGoodCountAssignBad"), enumTYPES.eInteg)
            m_iARollOkCountAssignGood = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollOkCountAssignGood"), enumTYPES.eInteg)
            m_iARollOkCountAssignOk = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollOkCountAssignOk"), enumTYPES.eInteg)
            m_iARollOkCountAssignBad = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollOkCountAssignBad"), enumTYPES.eInteg)
            m_iARollBadCountAssignGood = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollBadCountAssignGood"), enumTYPES.eInteg)
            m_iARollBadCountAssignOk = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollBadCountAssignOk"), enumTYPES.eInteg)
            m_iARollBadCountAssignBad = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollBadCountAssignBad"), enumTYPES.eInteg)
            m_sngARollNumStDev = NullSafetyWrap(DS.Tables(0).Rows(0)("ARollNumStDev"), enumTYPES.eSingle)
            m_strPrecedenceDescr = NullSafetyWrap(DS.Tables(0).Rows(0)("PrecedenceDescr"), enumTYPES.eString)
            m_strNote = NullSafetyWrap(DS.Tables(0).Rows(0)("Note"), enumTYPES.eString)
            ' All values have been copied into fields by this point, so the DataSet is no longer
            ' needed and no member keeps a reference to it.
            DS.Dispose()
            DS = Nothing

        Catch ex As Exception

            ' Reflection supplies the class and method names for the report; inside a constructor
            ' GetCurrentMethod().Name is ".ctor".
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Private accessor for the data layer passed to the constructor. Code in this class calls
    ''' GetPMThresholds, GetRiparianGreenCount, GetFSOut_ARollColorDSstructure,
    ''' SaveFSOut_ARollColors and BASW1Rollup through it.
    ''' </summary>
    Private ReadOnly Property DataMaster() As DataMasterFSModels
        Get
            Return m_DataMaster
        End Get
    End Property

    Public Property ThresholdID() As Integer
        Get
            Return m_iThresholdID
        End Get
        Set(ByVal value As Integer)
            m_iThresholdID = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the value loaded from the PMID column. It is also the value written into the PMID
    ''' column of every row that the rollups here build.
    ''' </summary>
    Public Property PMID_Or_DataKindID() As Integer
        Get
            Return m_iPMID
        End Get
        Set(ByVal value As Integer)
            m_iPMID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property
    Public Property AlternateName() As String
        Get
            Return m_strAltName
        End Get
        Set(ByVal value As String)
            m_strAltName = value
        End Set
    End Property
    Public Property IsFocalSpeciesPM() As Boolean
        Get
            Return m_bIsFocalSpeciesPM
        End Get
        Set(ByVal value As Boolean)
            m_bIsFocalSpeciesPM = value
        End Set
    End Property
    Public Property IsPositiveDirection() As Boolean
        Get
            Return m_bIsPositiveDirection
        End Get
        Set(ByVal value As Boolean)
            m_bIsPositiveDirection = value
        End Set
    End Property
    Public Property InvalidationFlow() As Single
        Get
            Return m_sngInvalidationQ
        End Get
        Set(ByVal value As Single)
            m_sngInvalidationQ = value
        End Set
    End Property
    Public Property FSOutTableName() As String
        Get
            Return m_strFSOutTableName
        End Get
        Set(ByVal value As String)
            m_strFSOutTableName = value
        End Set
    End Property
    Public Property GoodOkTransValue() As Double
        Get
            Return m_dblGoodOkTransValue
        End Get
        Set(ByVal value As Double)
            m_dblGoodOkTransValue = value
        End Set
    End Property
    Public Property OkBadTransValue() As Double
        Get
            Return m_dblOkBadTransValue
        End Get
        Set(ByVal value As Double)
            m_dblOkBadTransValue = value
        End Set
    End Property
    Public Property TransNumStDev() As Single
        Get
            Return m_sngTransNumStDev
        End Get
        Set(ByVal value As Single)
            m_sngTransNumStDev = value
        End Set
    End Property
    Public Property ARollGoodOkTransValue() As Single
        Get
            Return m_sngARollGoodOkTransValue
        End Get
        Set(ByVal value As Single)
            m_sngARollGoodOkTransValue = value
        End Set
    End Property
    Public Property ARollOkBadTransValue() As Single
        Get
            Return m_sngARollOkBadTransValue
        End Get
        Set(ByVal value As Single)
            m_sngARollOkBadTransValue = value
        End Set
    End Property
    ''' <summary>
    ''' Upper green-count threshold in DoARoll_Riparian: a count greater than or equal to this value
    ''' gets Green.
    ''' </summary>
    Public Property ARollGoodCountAssignGood() As Integer
        Get
            Return m_iARollGoodCountAssignGood
        End Get
        Set(ByVal value As Integer)
            m_iARollGoodCountAssignGood = value
        End Set
    End Property
    Public Property ARollGoodCountAssignOk() As Integer
        Get
            Return m_iARollGoodCountAssignOk
        End Get
        Set(ByVal value As Integer)
            m_iARollGoodCountAssignOk = value
        End Set
    End Property
    ''' <summary>
    ''' Lower green-count threshold in DoARoll_Riparian: a count below this value gets Red, and a
    ''' count from this value up to, but not including, ARollGoodCountAssignGood gets Yellow.
    ''' </summary>
    Public Property ARollGoodCountAssignBad() As Integer
        Get
            Return m_iARollGoodCountAssignBad
        End Get
        Set(ByVal value As Integer)
            m_iARollGoodCountAssignBad = value
        End Set
    End Property
    Public Property ARollOkCountAssignGood() As Integer
        Get
            Return m_iARollOkCountAssignGood
        End Get
        Set(ByVal value As Integer)
            m_iARollOkCountAssignGood = value
        End Set
    End Property
    Public Property ARollOkCountAssignOk() As Integer
        Get
            Return m_iARollOkCountAssignOk
        End Get
        Set(ByVal value As Integer)
            m_iARollOkCountAssignOk = value
        End Set
    End Property
    Public Property ARollOkCountAssignBad() As Integer
        Get
            Return m_iARollOkCountAssignBad
        End Get
        Set(ByVal value As Integer)
            m_iARollOkCountAssignBad = value
        End Set
    End Property
    Public Property ARollBadCountAssignGood() As Integer
        Get
            Return m_iARollBadCountAssignGood
        End Get
        Set(ByVal value As Integer)
            m_iARollBadCountAssignGood = value
        End Set
    End Property
    Public Property ARollBadCountAssignOk() As Integer
        Get
            Return m_iARollBadCountAssignOk
        End Get
        Set(ByVal value As Integer)
            m_iARollBadCountAssignOk = value
        End Set
    End Property
    Public Property ARollBadCountAssignBad() As Integer
        Get
            Return m_iARollBadCountAssignBad
        End Get
        Set(ByVal value As Integer)
            m_iARollBadCountAssignBad = value
        End Set
    End Property
    Public Property ARollNumStDev() As Single
        Get
            Return m_sngARollNumStDev
        End Get
        Set(ByVal value As Single)
            m_sngARollNumStDev = value
        End Set
    End Property
    Public Property PrecedenceDescr() As String
        Get
            Return m_strPrecedenceDescr
        End Get
        Set(ByVal value As String)
            m_strPrecedenceDescr = value
        End Set
    End Property
    Public Property Note() As String
        Get
            Return m_strNote
        End Get
        Set(ByVal value As String)
            m_strNote = value
        End Set
    End Property
#End Region

#Region "Classwide Public Enumerations"

    ''' <summary>
    ''' The members are fixed integers and no member has the value 3. An integer 3 cast to this type
    ''' matches no Case, so AnnualRollup returns FAILURE for it.
    ''' </summary>
    Public Enum enumFSModelIs
        Riparian = 1
        ChinookSteelhead = 2
        GSturgeon = 4
        BankSwallows = 5
        PondTurtles = 6
        DeltaSmelt = 7
        InvasiveDeterrence = 8
        TidalWetlands = 9
        Splittail = 10
        LongfinSmelt = 11
    End Enum

    ''' <summary>
    ''' The values are 21 and 22. Compare results against these members, because both values are
    ''' non-zero and would read as True if converted to Boolean.
    ''' </summary>
    Public Enum enumOUTCOME
        SUCCESS = 21
        FAILURE = 22
    End Enum

#End Region
#Region "Classwide User-Defined Structures"
    ''' <summary>
    ''' One annual colour row, with the same four columns the rollups write to FSOut_ARollColor.
    ''' DoARoll_Riparian reuses a single instance for every row: it sets RunID and PMID once, and
    ''' sets Year and AnnualColorID for each row.
    ''' </summary>
    Structure FSOut_ARollColor
        Dim RunID As Integer
        Dim Year As Integer
        Dim PMID As Integer
        Dim AnnualColorID As enumSummaryOut_ThresholdColors
    End Structure

#End Region

#Region "Methods"

    ''' <summary>
    ''' Do assignment of hazard on raw output for selected FS Model type
    ''' </summary>
    ''' <param name="iType">enumFSModelIs value</param>
    ''' <returns>enumOutcome value</returns>
    Public Function AssignHazardOnRawOutput(ByVal iType As FSModels.Threshold_RollupMgr.enumFSModelIs) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            AssignHazardOnRawOutput = enumOUTCOME.FAILURE

            Select Case iType
                Case enumFSModelIs.BankSwallows
                Case enumFSModelIs.ChinookSteelhead
                Case enumFSModelIs.DeltaSmelt
                Case enumFSModelIs.GSturgeon
                Case enumFSModelIs.InvasiveDeterrence
                Case enumFSModelIs.LongfinSmelt
                Case enumFSModelIs.PondTurtles
                Case enumFSModelIs.Riparian
                Case enumFSModelIs.Splittail
                Case enumFSModelIs.TidalWetlands
            End Select

        Catch ex As Exception
            AssignHazardOnRawOutput = enumOUTCOME.FAILURE
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function
    ''' <summary>
    ''' Do annual rollup for selected FS Model type
    ''' </summary>
    Public Function AnnualRollup(ByVal iRunID As Integer, ByVal iType As FSModels.Threshold_RollupMgr.enumFSModelIs, Optional ByRef Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = enumSummaryOut_ThresholdColors.colorNone_NotApplicable, Optional ByVal Year As Integer = 0, Optional ByVal NotApplicableYrs() As Integer = Nothing) As FSModels.Threshold_RollupMgr.enumOUTCOME

        'code here goes through each possible FSModel type, processes rollup,
        ' and returns success/failure for each model separately.

        '11/16/09   added notApplicableYrs() param.
        AnnualRollup = enumOUTCOME.FAILURE
        ' Result is declared ByRef, but each DoARoll_ method takes it ByVal, so this call never
        ' changes the caller's variable.
        Try

            AnnualRollup = enumOUTCOME.FAILURE

            ' Each model saves its rows separately and returns its own outcome. Types without a
            ' branch keep the FAILURE set above. Every type except Riparian and BankSwallows writes
            ' Result and Year as given, so callers must supply both. Otherwise the defaults -1111
            ' and 0 are saved as the colour and year.
            Select Case iType
                ' BankSwallows ignores Result, Year and NotApplicableYrs; the data layer rolls up
                ' the whole run from iRunID alone.
                Case enumFSModelIs.BankSwallows
                    AnnualRollup = Me.DoARoll_BASW(iRunID)
                Case enumFSModelIs.ChinookSteelhead
                    AnnualRollup = Me.DoARoll_ReddScour(iRunID, Result, Year)

                Case enumFSModelIs.DeltaSmelt
                    AnnualRollup = Me.DoARoll_DeltaSmelt(iRunID, Result, Year)
                Case enumFSModelIs.GSturgeon
                    AnnualRollup = Me.DoARoll_GreenSturgeon(iRunID, Result, Year)
                Case enumFSModelIs.InvasiveDeterrence
                    AnnualRollup = Me.DoARoll_InvasiveDeterrence(iRunID, Result, Year)
                Case enumFSModelIs.LongfinSmelt
                    AnnualRollup = Me.DoARoll_LongfinSmelt(iRunID, Result, Year)
                Case enumFSModelIs.PondTurtles
                Case enumFSModelIs.Riparian
                    ' Riparian works out its colours from stored green counts, so Result and Year
                    ' are not used here and only NotApplicableYrs is passed on.
                    AnnualRollup = DoARoll_Riparian(iRunID, NotApplicableYrs)
                Case enumFSModelIs.Splittail
                    AnnualRollup = Me.DoARoll_Splittail(iRunID, Result, Year)
                Case enumFSModelIs.TidalWetlands
                    AnnualRollup = Me.DoARoll_TidalWetlands(iRunID, Result, Year)
            End Select

        Catch ex As Exception

            ' Each DoARoll_ method catches its own errors, so this handler only sees exceptions
            ' raised by the dispatch itself; the return value stays at the FAILURE set before the
            ' Select.
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try

    End Function

    ''' <summary>
    ''' Minimum Green Count event rollup for Riparian
    ''' </summary>
    ''' <param name="iRunID">Integer ID of Run to report on</param>
    ''' <returns>enumOutcome indicating success or failure</returns>
    Private Function DoARoll_Riparian(ByVal iRunID As Integer, Optional ByVal NotApplicableYrs() As Integer = Nothing) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Dim MyRow As DataRow
        Dim I As Integer
        Dim structARoll As FSOut_ARollColor
        Dim DS As DataSet

        Try

            DoARoll_Riparian = enumOUTCOME.FAILURE

            Dim DS_Raw As DataSet
            DS_Raw = New DataSet
            DS = New DataSet
            ' needed because the table is structured by flow routes and not years
            DS_Raw = Me.DataMaster.GetRiparianGreenCount(iRunID, "FSOut_RiparianGreenCount")
            ' Provides the FSOut_ARollColor table schema. Every row added below is created from
            ' Tables(0) of this DataSet, so the column names used must match it.
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")

            ' RunID and PMID are the same for every row, so they are set once here and not inside
            ' the loop.
            With structARoll
                .RunID = iRunID
                .PMID = Me.PMID_Or_DataKindID
            End With

            ' Example with ARollGoodCountAssignGood = 5 and ARollGoodCountAssignBad = 3: a
            ' GreenCount of 6 or 5 gives Green, 4 or 3 gives Yellow, 2 gives Red, and a null count
            ' gives Red. The tests run in that order. If the lower threshold is set above the
            ' upper one, say Good 3 and Bad 5, a count of 4 is already Green and Yellow never
            ' occurs.
            For Each MyRow In DS_Raw.Tables(0).Rows

                ' The DBNull test has to come first. Comparing DBNull with an integer in the later
                ' branches would raise, and the outer Catch would abandon the whole rollup.
                If MyRow("GreenCount") Is DBNull.Value Then
                    structARoll.AnnualColorID = enumSummaryOut_ThresholdColors.Red
                ElseIf MyRow("GreenCount") >= ARollGoodCountAssignGood Then
                    structARoll.AnnualColorID = enumSummaryOut_ThresholdColors.Green
                ElseIf MyRow("GreenCount") < ARollGoodCountAssignBad Then
                    structARoll.AnnualColorID = enumSummaryOut_ThresholdColors.Red
                ElseIf MyRow("GreenCount") < ARollGoodCountAssignGood And MyRow("GreenCount") >= ARollGoodCountAssignBad Then
                    structARoll.AnnualColorID = enumSummaryOut_ThresholdColors.Yellow
                End If
                ' Each raw row produces one output row, with its year taken from WaterYear. No
                ' duplicates are removed, so a water year that appears twice in the raw data is
                ' saved twice.
                structARoll.Year = MyRow("WaterYear")
                ' add them to ARoll dataset
                Dim MyNewRow As DataRow = DS.Tables(0).NewRow
                MyNewRow("RunID") = structARoll.RunID
                MyNewRow("Year") = structARoll.Year
                MyNewRow("PMID") = structARoll.PMID
                MyNewRow("AnnualColorID") = structARoll.AnnualColorID
                DS.Tables(0).Rows.Add(MyNewRow)
            Next
            ' now add NotApplicableRows.
            Try
                ' When NotApplicableYrs is Nothing, UBound raises and the empty Catch skips the NA
                ' rows, so only the computed rows are saved. If an error happens part-way through,
                ' the NA rows added before it stay in the DataSet.
                For I = 0 To UBound(NotApplicableYrs)
                    Dim MyNewRow As DataRow = DS.Tables(0).NewRow
                    MyNewRow("RunID") = structARoll.RunID
                    MyNewRow("Year") = NotApplicableYrs(I)
                    MyNewRow("PMID") = structARoll.PMID
                    ' Each listed year gets the NA colour even if the loop above already added a
                    ' computed row for that year; both rows go to the save.
                    MyNewRow("AnnualColorID") = enumSummaryOut_ThresholdColors.NA

                    DS.Tables(0).Rows.Add(MyNewRow)
                Next
            Catch ex As Exception

            End Try

            ' Global. makes name lookup start at the root namespace, so DataMaster here means the
            ' namespace and not this class's DataMaster property.
            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_Riparian = enumOUTCOME.SUCCESS
            Else
                DoARoll_Riparian = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_Riparian = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try

    End Function

    ''' <summary>
    ''' Computes nothing itself: it saves exactly one row holding the caller's Result as the colour
    ''' and Year as the year for this run and PMID. The ReddScour, DeltaSmelt, InvasiveDeterrence,
    ''' Splittail, TidalWetlands and LongfinSmelt methods below follow the same steps.
    ''' </summary>
    Private Function DoARoll_GreenSturgeon(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_GreenSturgeon = enumOUTCOME.FAILURE

            Dim DS As DataSet

            DS = New DataSet

            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            ' NewRow only creates a detached row with the table's columns. The Rows.Add below is
            ' what puts the row in the DataSet that SaveFSOut_ARollColors receives.
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            ' A status other than SUCCESS gives FAILURE, and so does an exception in any step
            ' above.
            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_GreenSturgeon = enumOUTCOME.SUCCESS
            Else
                DoARoll_GreenSturgeon = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_GreenSturgeon = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

    ''' <summary>
    ''' Hands the whole run to BASW1Rollup. Any value it returns is not checked, so only an
    ''' exception leads to FAILURE.
    ''' </summary>
    Private Function DoARoll_BASW(ByVal iRunID As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try
            Me.DataMaster.BASW1Rollup(iRunID)

            ' always return success unless there is an exception.
            Return enumOUTCOME.SUCCESS
        Catch ex As Exception

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
        ' Reached only after the Catch has reported an exception, because the Try block ends with
        ' a Return.
        Return enumOUTCOME.FAILURE
    End Function

    ''' <summary>
    ''' ChinookSteelhead branch: saves the single colour and year passed through AnnualRollup, in
    ''' the same way as DoARoll_GreenSturgeon.
    ''' </summary>
    Private Function DoARoll_ReddScour(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_ReddScour = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            ' The result depends only on the save status. Neither Result nor Year is checked, so
            ' whatever value the caller passes is written as given.
            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_ReddScour = enumOUTCOME.SUCCESS
            Else
                DoARoll_ReddScour = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_ReddScour = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

    ''' <summary>
    ''' DeltaSmelt branch: builds one row from the caller's colour and year and saves it. It returns
    ''' SUCCESS only when the save reports SUCCESS.
    ''' </summary>
    Private Function DoARoll_DeltaSmelt(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME
        Try

            DoARoll_DeltaSmelt = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            ' record values for table.  Then call SaveFSOut_ARollColors
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_DeltaSmelt = enumOUTCOME.SUCCESS
            Else
                DoARoll_DeltaSmelt = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_DeltaSmelt = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

    ''' <summary>
    ''' InvasiveDeterrence branch: same single-row save as the other caller-supplied branches. The
    ''' colour is decided elsewhere and passed in as Result.
    ''' </summary>
    Private Function DoARoll_InvasiveDeterrence(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_InvasiveDeterrence = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            ' record values for table.  Then call SaveFSOut_ARollColors
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_InvasiveDeterrence = enumOUTCOME.SUCCESS
            Else
                DoARoll_InvasiveDeterrence = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_InvasiveDeterrence = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

    ''' <summary>
    ''' Splittail branch: writes one row keyed by this run, the given Year and PMID_Or_DataKindID,
    ''' with Result as AnnualColorID.
    ''' </summary>
    Private Function DoARoll_Splittail(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_Splittail = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            ' record values for table.  Then call SaveFSOut_ARollColors
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_Splittail = enumOUTCOME.SUCCESS
            Else
                DoARoll_Splittail = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_Splittail = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function
    ''' <summary>
    ''' TidalWetlands branch: one row per call, so a caller covering several years calls
    ''' AnnualRollup once for each year.
    ''' </summary>
    Private Function DoARoll_TidalWetlands(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_TidalWetlands = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            ' record values for table.  Then call SaveFSOut_ARollColors
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_TidalWetlands = enumOUTCOME.SUCCESS
            Else
                DoARoll_TidalWetlands = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_TidalWetlands = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

    ''' <summary>
    ''' LongfinSmelt branch: one caller-supplied colour for one year, saved in its own
    ''' SaveFSOut_ARollColors call. Its outcome does not depend on the other models.
    ''' </summary>
    Private Function DoARoll_LongfinSmelt(ByVal iRunID As Integer, ByVal Result As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByVal Year As Integer) As FSModels.Threshold_RollupMgr.enumOUTCOME

        Try

            DoARoll_LongfinSmelt = enumOUTCOME.FAILURE

            Dim DS As DataSet
            DS = New DataSet
            DS = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            Dim MyNewRow As DataRow = DS.Tables(0).NewRow
            ' record values for table.  Then call SaveFSOut_ARollColors
            MyNewRow("RunID") = iRunID
            MyNewRow("Year") = Year
            MyNewRow("PMID") = Me.PMID_Or_DataKindID
            MyNewRow("AnnualColorID") = Result
            DS.Tables(0).Rows.Add(MyNewRow)

            If Me.DataMaster.SaveFSOut_ARollColors(DS) = Global.DataMaster.DataMaster.enumOutputWriteStatus.SUCCESS Then
                DoARoll_LongfinSmelt = enumOUTCOME.SUCCESS
            Else
                DoARoll_LongfinSmelt = enumOUTCOME.FAILURE
            End If

        Catch ex As Exception

            DoARoll_LongfinSmelt = enumOUTCOME.FAILURE

            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, _
                    EventLogEntryType.Error, True)

        End Try
    End Function

#End Region

End Class

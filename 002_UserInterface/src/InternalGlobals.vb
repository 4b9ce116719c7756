' Holds application-wide state and shared definitions for the user interface: the g_AppState
' reference, -1 sentinel ids, enums, user-facing message text, DataTable column names, grid colors
' and Win32 message constants. The module is Public, so every member is reachable without
' qualification from any form or control in the project. The column name constants must match the
' column names of the DataTables that grids and queries exchange, or lookups by name will fail.
' The tree view constants are meant to be passed through the SendMessage import at the end.
Imports System.Runtime.InteropServices

Public Module InternalGlobals

#Region "Constants"
#Region "Application State"

    ''' <summary>
    ''' Starts as Nothing and is shared by the whole process, so any code that reads it before it is
    ''' assigned gets Nothing.
    ''' </summary>
    Public g_AppState As AppState = Nothing

    ''' <summary>
    ''' All five of these sentinels equal -1, so a test against any one of them also matches the
    ''' others; a real id must therefore never be -1.
    ''' </summary>
    Public Const DEFAULT_OBJECT_ID As Integer = -1 'used when object is new and not yet stored in DB
    Public Const RUNID_NOT_APPLICABLE As Integer = -1
    Public Const SCENARIOID_NOT_APPLICABLE As Integer = -1
    Public Const INDICATOR_NOT_APPLICABLE As Integer = -1
    Public Const REPORTID_NOT_APPLICABLE As Integer = -1
    ''' <summary>
    ''' This value is set apart from the -1 sentinels, so a threshold compared with it is never
    ''' taken for a not-applicable id.
    ''' </summary>
    Public Const THRESHOLD_NODATA As Integer = -2222

    ''' <summary>
    ''' Each member has an explicit value, so the integer each name converts to stays the same if
    ''' members are reordered.
    ''' </summary>
    Public Enum EcoRegionType As Integer
        SacEFTOnly = 1
        DeltaEFTOnly = 2
        SacDeltaEFT = 3
    End Enum

    Public Enum IndicatorGroupClass As Integer
        Species = 1
        Indicator = 2
        Diagnostic = 3
    End Enum

    ''' <summary>
    ''' Criteria is 0, so an uninitialized EFTViewerMode means Criteria. In the other enums, which
    ''' start at 1, a default of 0 matches no named member.
    ''' </summary>
    Public Enum EFTViewerMode As Integer
        Criteria = 0
        Annual = 1
        Rollup = 2
    End Enum

#End Region 'Application State

    ''' <summary>
    ''' Thread names are plain strings, so any comparison against them must match the exact text,
    ''' including case.
    ''' </summary>
    Public Const MAIN_THREAD_NAME As String = "MainThread"
    Public Const REPORT_THREAD_NAME As String = "ReportThread"
    Public Const MAX_POSSIBLE_REPORTS As Integer = 20
    Public Const MAX_SUBJECT_LENGTH As Integer = 30
    Public Const MAX_DOWNLOAD_FILE_LENGTH As Integer = 30
    ''' <summary>
    ''' Zoom steps run from 0 to 4, with 2 as the unzoomed midpoint. From 2, two steps down reaches
    ''' fully zoomed out (0) and two steps up reaches fully zoomed in (4).
    ''' </summary>
    Public Const ZOOM_STEP_FULLY_ZOOMED_OUT As Integer = 0
    Public Const ZOOM_STEP_NOT_ZOOMED As Integer = 2
    Public Const ZOOM_STEP_FULLY_ZOOMED_IN As Integer = 4
    Public Const SEPARATOR_ROW_HEIGHT As Integer = 38
    Public Const HEADER_ROW_HEIGHT As Integer = 34
    Public Const LOCALIZED_BLANK_COL_HEADER_TEXT As String = ""

    ''' <summary>
    ''' User-facing prompt and error text; changing a string alters only the wording shown, not the
    ''' logic that shows it.
    ''' </summary>
    Public Const ASK_SAVE_SD_CHANGES As String = "Do you want to save your changes to scenario details and reviews?"
    Public Const MUST_WAIT_FOR_TRANSFER_ERROR As String = "You must cancel the current file transfer or wait for it to complete."
    Public Const DELETE_DATA_FILE_WARNING As String = "Are you sure you want to delete the selected file?  Note that a data file can be shared between two or more indicators."
    Public Const DELETE_DATA_REVIEW_WARNING As String = "Are you sure you want to delete the selected review?  Note that a review can be shared between two or more indicators."



#End Region
#Region "Enumerations"

    ''' <summary>
    ''' PhysicalDataSet has a negative value well away from the positive 1 to 3 run, so it cannot
    ''' collide with those members if more are added.
    ''' </summary>
    Public Enum MetaDataType As Integer
        PhysicalDataSet = -1000
        EFTIndicator = 1
        InputAssumption = 2
        HazardThresholds = 3
    End Enum

    ''' <summary>
    ''' Report types are numbered 1 through 7 with no gaps; each integer maps to one annual/rollup
    ''' and indicator/diagnostic/spatial combination.
    ''' </summary>
    Public Enum XLReportType As Integer
        RollupIndicator = 1
        AnnualIndicator = 2
        RollupDiagnostic = 3
        AnnualDiagnostic = 4
        AnnualSpatialReport = 5
        RollupSpatialReport = 6
        AnnualDiagnosticSpatial = 7
    End Enum

#End Region
#Region "Column Names"
    ''' <summary>
    ''' These are message strings, although they sit inside the Column Names region.
    ''' </summary>
    Public Const OVERWRITE_DB_FILE_WARNING As String = "If you continue, the existing data for this file will be overwritten.  Are you sure you want to continue?"
    Public Const CANNOT_UPLOAD_EMPTY_FILE As String = "The file cannot be uploaded because it has no data."

    Public Const REVIEW_FAILURE_NO_USERS As String = "Cannot create a review because there are no users."
    Public Const REVIEW_FAILURE_NO_APPLICABILITY As String = "Cannot create a review because there are no review applicablility choices."
    Public Const REVIEW_FAILURE_NO_RELEVANCE As String = "Cannot create a review because there are no relevance choices."
    Public Const REVIEW_FAILURE_NO_RIGOR As String = "Cannot create a review because there are no rigor choices."
    Public Const DATA_REVIEW_SUBJECT_REQUIRED As String = "You must enter a subject."



    ''' <summary>
    ''' Several constants below share one string, such as "EcoRegionDisplayID" at three places and
    ''' "RunDate" twice, so they name the same column. "EcoRegionDescription" and
    ''' "EcoRegionDisplayDescription" are distinct columns.
    ''' </summary>
    Public Const SCENARIO_DETAILS_DI_OR_THRESH_ID_COLUMN_NAME As String = "DataInst_ThreshID"
    Public Const SCENARIO_DETAILS_META_DATA_TYPE_ID_COLUMN_NAME As String = "MetaDataTypeID"
    Public Const ECO_REGION_DISPLAY_ID_COLUMN_NAME As String = "EcoRegionDisplayID"
    Public Const ECO_REGION_DISPLAY_NAME_COLUMN_NAME As String = "EcoRegionDisplayName"
    Public Const ECO_REGION_DESCRIPTION_COLUMN_NAME As String = "EcoRegionDescription"


    Public Const RUN_ID_COLUMN_NAME As String = "RunID"
    Public Const RUN_DATE_COLUMN_NAME As String = "RunDate"
    Public Const SCENARIO_ID_COLUMN_NAME As String = "ScenarioID"
    Public Const SCENARIO_NAME_COLUMN_NAME As String = "ScenarioName"
    Public Const SCENARIO_DESCRIPTION_COLUMN_NAME As String = "ScenarioDescription"
    Public Const SCENARIO_USER_ID_COLUMN_NAME As String = "UserID"
    Public Const SCENARIO_USER_FIRST_NAME_COLUMN_NAME As String = "UserFirstName"
    Public Const SCENARIO_USER_LAST_NAME_COLUMN_NAME As String = "UserLastName"
    Public Const SCENARIO_CREATED_DATE_COLUMN_NAME As String = "CreatedDate"
    Public Const RUN_DATE_COMPLETED_COLUMN_NAME As String = "RunDateCompleted"
    Public Const RUN_SIM_START_COLUMN_NAME As String = "SimStart"
    Public Const RUN_SIM_END_COLUMN_NAME As String = "SimEnd"
    Public Const RUN_DATE As String = "RunDate"
    Public Const RUN_IS_COMPLETED_COLUMN_NAME As String = "RunIsCompleted"
    Public Const RUN_IS_ARCHIVE_COLUMN_NAME As String = "RunIsArchive"
    Public Const SCENARIO_ECO_REGION_DISPLAY_ID_COLUMN_NAME As String = "EcoRegionDisplayID"
    Public Const SCENARIO_ECO_REGION_DISPLAY_NAME_COLUMN_NAME As String = "EcoRegionDisplayName"
    Public Const SCENARIO_ECO_REGION_DISPLAY_DESCRIPTION_COLUMN_NAME As String = "EcoRegionDisplayDescription"
    Public Const SCENARIO_ECO_REGION_DISPLAY_IMAGE_COLUMN_NAME As String = "EcoRegionDisplayImage"
    Public Const RUN_SELECTED_COLUMN_NAME As String = "RunSelected"
    Public Const SCENARIO_SEPARATOR_COLUMN_NAME As String = "ScenarioSeparator"
    Public Const HAS_SCENARIO_DETAILS_DATA As String = "HasScenarioDetailsData"


    Public Const INDICATOR_ID_COLUMN_NAME As String = "IndicatorID"
    Public Const INDICATOR_NAME_COLUMN_NAME As String = "IndicatorName"
    Public Const INDICATOR_DESCRIPTION_COLUMN_NAME As String = "IndicatorDescription"
    Public Const INDICATOR_SELECTED_COLUMN_NAME As String = "IndicatorSelected"
    Public Const INDICATOR_ECO_REGION_DISPLAY_ID_COLUMN_NAME As String = "EcoRegionDisplayID"
    Public Const INDICATOR_ECO_REGION_DISPLAY_IMAGE_COLUMN_NAME As String = "EcoRegionDisplayImage"
    Public Const INDICATOR_ECO_REGION_DISPLAY_NAME_COLUMN_NAME As String = "EcoRegionDisplayName"
    Public Const INDICATOR_ECO_REGION_DESCRIPTION_COLUMN_NAME As String = "EcoRegionDescription"

    Public Const INDICATOR_SORT_ORDER_COLUMN_NAME As String = "IndicatorSortOrder"
    Public Const INDICATOR_GROUP_ID_COLUMN_NAME As String = "IndicatorGroupID"
    Public Const INDICATOR_GROUP_NAME_COLUMN_NAME As String = "IndicatorGroupName"
    Public Const INDICATOR_GROUP_CATEGORY_ID_COLUMN_NAME As String = "IndicatorGroupCategoryID"

    ''' <summary>
    ''' The blob column holds the file contents, and the size column is kept alongside it, so
    ''' listings can show the size without reading the blob.
    ''' </summary>
    Public Const DATA_FILE_NAME_COLUMN_NAME As String = "Filename"
    Public Const DATA_FILE_COMMENT_COLUMN_NAME As String = "Comment"
    Public Const DATA_FILE_SIZE_COLUMN_NAME As String = "FileSize"
    Public Const DATA_FILE_BLOB_COLUMN_NAME As String = "FileObject"

    Public Const YEAR_SELECTED_COLUMN_NAME As String = "YearSelected"
    Public Const YEAR_VALUE_COLUMN_NAME As String = "YearValue"
    Public Const YEAR_MIN_COLUMN_NAME As String = "YearMin"
    Public Const YEAR_MAX_COLUMN_NAME As String = "YearMax"
    Public Const YEAR_START_COLUMN_NAME As String = "YearStart"
    Public Const YEAR_END_COLUMN_NAME As String = "YearEnd"
    Public Const WATER_YEAR_START_COLUMN_NAME As String = "WaterYearStart"
    Public Const WATER_YEAR_END_COLUMN_NAME As String = "WaterYearEnd"
    Public Const ROLLUP_REPORT_SELECTED_COLUMN_NAME As String = "RollupReportSelected"
    Public Const ROLLUP_COLORBAR_COLUMN_NAME As String = "RollupColorBar"
    Public Const ROLLUP_ALL_DATA_SHOWN_COLUMN_NAME As String = "AllDataShown"
    Public Const ROLLUP_ALL_DATA_SHOWN_IMAGE_COLUMN_NAME As String = "AllDataShownImage"

    ''' <summary>
    ''' The three threshold columns carry the bad, worrisome and good limits per row.
    ''' </summary>
    Public Const THRESHOLD_BAD_COLUMN_NAME As String = "ThresholdBad"
    Public Const THRESHOLD_GOOD_COLUMN_NAME As String = "ThresholdGood"
    Public Const THRESHOLD_WORRISOME_COLUMN_NAME As String = "ThresholdWorrisome"
    Public Const XLREPORT_ID_COLUMN_NAME As String = "XLReportID"
    Public Const XLREPORT_TYPE_ID_COLUMN_NAME As String = "XLReportTypeID"
    Public Const XLREPORT_TYPE_NAME_COLUMN_NAME As String = "XLReportTypeName"
    Public Const XLREPORT_NAME_COLUMN_NAME As String = "XLReportName"
    Public Const XLREPORT_DESCRIPTION_COLUMN_NAME As String = "XLReportDescription"
    Public Const XLREPORT_SELECTED_COLUMN_NAME As String = "XLReportSelected"
    Public Const DATA_INSTANCE_ID_COLUMN_NAME As String = "DataInstanceID"
    Public Const DATA_META_DATA_ID_COLUMN_NAME As String = "MetaDataID"


    '***** To color the grid cells *****
    Public DISABLED_TREENODE_HIGHLIGHT_COLOR As Color = Color.FromArgb(232, 232, 232)
    ''' <summary>
    ''' Color values cannot be Const in Visual Basic, so these are ordinary public fields; any code
    ''' can reassign them, and the change is then seen application-wide.
    ''' </summary>
    Public COLOR_DISABLED_GRID_CELL As Color = Color.LightGray
    Public COLOR_ENABLED_GRID_CELL As Color = Color.Black

    ''' <summary>
    ''' Standard Win32 values: 0x203 is the left-button double-click message, and 0x114 is the
    ''' horizontal scroll message.
    ''' </summary>
    Public Const WM_LBUTTONDBLCLK As Integer = &H203 'double click
    Public Const WM_HSCROLL As Integer = &H114
    ''' <summary>
    ''' Extended window style that makes Windows paint a window and its descendants together with
    ''' double buffering, which reduces flicker.
    ''' </summary>
    Public Const WS_EX_COMPOSITED As Integer = &H2000000

    ''' <summary>
    ''' The S suffix makes this a Short literal, widened to Integer; 0xA4 is the Win32 message for a
    ''' right-button press in a window's non-client area.
    ''' </summary>
    Public Const WM_NCRBUTTONDOWN As Integer = &HA4S 'Right click
    ''' <summary>
    ''' TVIF_STATE marks the item's state fields as valid for TVM_SETITEM. TVIS_STATEIMAGEMASK
    ''' selects bits 12 to 15 of the state, which hold the state image index.
    ''' </summary>
    Public Const TVIF_STATE As Integer = &H8
    Public Const TVIS_STATEIMAGEMASK As Integer = &HF000
    Public Const TV_FIRST As Integer = &H1100
    ''' <summary>
    ''' 0x1100 + 63 = 0x113F, the Unicode TVM_SETITEM message for tree view controls.
    ''' </summary>
    Public Const TVM_SETITEM As Integer = TV_FIRST + 63
    ''' <summary>
    ''' Sends a window message synchronously and returns the receiver's result. wParam and lParam
    ''' are declared as Integer, so callers pass 32-bit values.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessage")> Public Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function


#End Region

End Module

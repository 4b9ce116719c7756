''' <summary>
''' Holds the state of one viewer over an EFT document: the run, indicator and year choice tables
''' and the color data given at construction, the saved window placement, the mode and zoom, and the
''' form made by CreateViewerForm. Selections live in Boolean flag columns of the choice tables, and
''' the choice methods scan these on each call rather than caching them. GetRunChoices and
''' GetIndicatorChoices collect the IDs of flagged rows, while the AtLeastOne checks and
''' CriteriaComplete report whether every table has a flagged row. ViewerForm stays Nothing until
''' CreateViewerForm has run.
''' </summary>
Public Class EFTViewer
    Private m_sName As String
    Private m_Document As EFTDocument
    Private m_ViewerForm As EFTViewerForm

    'the data table from eft_colors_<doc guid> containing data for the appropriate years, indicators(species).run choices.
    Private m_dtColorData As DataTable

    'the view detailing the color, magnitude, runid, yearid, speciesid info for the annual isopleth 
    Private m_AnnualDataView As DataView
    'the view detailing the color, magnitude info for the rollup pane
    Private m_RollupDataView As DataView

    ''' <summary>
    ''' These tables are kept by reference, so flag changes made elsewhere show up in the next scan;
    ''' each needs its own selection column (RunSelected, IndicatorSelected or YearSelected), plus
    ''' RunID or IndicatorID where choices are collected.
    ''' </summary>
    Private m_dtYears, m_dtRuns, m_dtIndicators As DataTable
    Private m_bRestoreBounds As Boolean = False
    Private m_bMinimized As Boolean = False
    ''' <summary>
    ''' The bounds start at -1 and only change through their properties; nothing in this class reads
    ''' them, so their meaning is up to the caller.
    ''' </summary>
    Private m_nBoundsX As Integer = -1
    Private m_nBoundsY As Integer = -1
    Private m_nBoundsWidth As Integer = -1
    Private m_nBoundsHeight As Integer = -1
    ''' <summary>
    ''' A new viewer starts in Criteria mode and at the not-zoomed step.
    ''' </summary>
    Private m_ViewerMode As InternalGlobals.EFTViewerMode = InternalGlobals.EFTViewerMode.Criteria
    Private m_nZoom As Integer = ZOOM_STEP_NOT_ZOOMED

    ''' <summary>
    ''' Only stores the references it is given, with no checks; dtAnnualData is exposed as
    ''' ColorDataTable, and no form exists until CreateViewerForm is called.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal dtRuns As DataTable, ByVal dtIndicators As DataTable, ByVal dtYears As DataTable, ByVal dtAnnualData As DataTable, ByVal Document As EFTDocument)
        m_sName = sName
        m_dtRuns = dtRuns
        m_dtIndicators = dtIndicators
        m_dtYears = dtYears
        m_dtColorData = dtAnnualData
        m_Document = Document

    End Sub

    ''' <summary>
    ''' Each call builds a fresh form and replaces the one held before; Initialize(Me) runs before
    ''' MdiParent is set, and setting MdiParent throws an ArgumentException if ParentForm is not an
    ''' MDI container.
    ''' </summary>
    Public Function CreateViewerForm(ByVal ParentForm As Form) As EFTViewerForm
        m_ViewerForm = New EFTViewerForm()
        m_ViewerForm.Initialize(Me)
        m_ViewerForm.MdiParent = ParentForm
        Return m_ViewerForm
    End Function

    Public Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return m_Document
        End Get
    End Property

    Public ReadOnly Property ViewerForm() As EFTViewerForm
        Get
            Return m_ViewerForm
        End Get
    End Property


    Public Property RestoreBounds() As Boolean
        Get
            Return m_bRestoreBounds
        End Get
        Set(ByVal value As Boolean)
            m_bRestoreBounds = value
        End Set
    End Property


    Public Property Minimized() As Boolean
        Get
            Return m_bMinimized
        End Get
        Set(ByVal value As Boolean)
            m_bMinimized = value
        End Set
    End Property


    Public Property BoundsX() As Integer
        Get
            Return m_nBoundsX
        End Get
        Set(ByVal value As Integer)
            m_nBoundsX = value
        End Set
    End Property

    Public Property BoundsY() As Integer
        Get
            Return m_nBoundsY
        End Get
        Set(ByVal value As Integer)
            m_nBoundsY = value
        End Set
    End Property

    Public Property BoundsHeight() As Integer
        Get
            Return m_nBoundsHeight
        End Get
        Set(ByVal value As Integer)
            m_nBoundsHeight = value
        End Set
    End Property

    Public Property BoundsWidth() As Integer
        Get
            Return m_nBoundsWidth
        End Get
        Set(ByVal value As Integer)
            m_nBoundsWidth = value
        End Set
    End Property

    Public Property ViewerMode() As InternalGlobals.EFTViewerMode
        Get
            Return m_ViewerMode
        End Get
        Set(ByVal value As InternalGlobals.EFTViewerMode)
            m_ViewerMode = value
        End Set
    End Property

    Public Property Zoom() As Integer
        Get
            Return m_nZoom
        End Get
        Set(ByVal value As Integer)
            m_nZoom = value
        End Set
    End Property

    Public ReadOnly Property RunsTable() As DataTable
        Get
            Return m_dtRuns
        End Get
    End Property

    Public ReadOnly Property IndicatorsTable() As DataTable
        Get
            Return m_dtIndicators
        End Get
    End Property

    Public ReadOnly Property YearsTable() As DataTable
        Get
            Return m_dtYears
        End Get
    End Property

    Public ReadOnly Property ColorDataTable() As DataTable
        Get
            Return m_dtColorData
        End Get
    End Property

    Public ReadOnly Property AnnualDataView() As DataView
        Get
            Return m_AnnualDataView
        End Get
    End Property

    Public ReadOnly Property RollupDataView() As DataView
        Get
            Return m_RollupDataView
        End Get
    End Property

    ''' <summary>
    ''' Keys are the RunID of each row whose RunSelected is true, and every value is True; for rows
    ''' (RunID 3, selected) and (RunID 5, not selected) the result is {3: True}. An empty table
    ''' gives an empty dictionary, a repeated selected RunID makes Add throw, and a DBNull flag
    ''' makes CBool throw.
    ''' </summary>
    Public Function GetRunChoices() As Dictionary(Of Integer, Boolean)

        Dim dictRunChoices As New Dictionary(Of Integer, Boolean)
        For Each row As DataRow In RunsTable.Rows
            If CBool(row.Item("RunSelected")) = True Then
                dictRunChoices.Add(CInt(row.Item("RunID")), True)
            End If
        Next

        Return dictRunChoices

    End Function


    ''' <summary>
    ''' Builds its result the same way as GetRunChoices, but keyed by IndicatorID for rows whose
    ''' IndicatorSelected is true.
    ''' </summary>
    Public Function GetIndicatorChoices() As Dictionary(Of Integer, Boolean)

        Dim dictIndicatorChoices As New Dictionary(Of Integer, Boolean)
        For Each row As DataRow In IndicatorsTable.Rows
            If CBool(row.Item("IndicatorSelected")) = True Then
                dictIndicatorChoices.Add(CInt(row.Item("IndicatorID")), True)
            End If
        Next

        Return dictIndicatorChoices

    End Function

    ''' <summary>
    ''' Returns at the first flagged row, so an empty table or one with no flags gives False.
    ''' </summary>
    Public Function AtLeastOneRun() As Boolean
        'returns true if at least one run has been selected
        For Each drRunChoices As DataRow In m_dtRuns.Rows
            If CBool(drRunChoices.Item("RunSelected")) = True Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function AtLeastOneIndicator() As Boolean
        'returns true if at least one indicator has been selected
        For Each drIndicatorChoices As DataRow In m_dtIndicators.Rows
            If CBool(drIndicatorChoices.Item("IndicatorSelected")) = True Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function AtLeastOneYear() As Boolean
        'returns true if at least one year has been selected
        For Each drYearChoices As DataRow In m_dtYears.Rows
            If CBool(drYearChoices.Item("YearSelected")) = True Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Checks runs, then indicators, then years, and stops at the first table with no selection;
    ''' for example, two runs and one indicator flagged but no year gives False once the year check
    ''' runs.
    ''' </summary>
    Public Function CriteriaComplete() As Boolean
        'Checks to see if at least one run, one indicator and one year have been selected
        If AtLeastOneRun() = False Then
            Return False
        End If
        If AtLeastOneIndicator() = False Then
            Return False
        End If
        If AtLeastOneYear() = False Then
            Return False
        End If
        Return True

    End Function

End Class

''' <summary>
''' Holds one run's name, run and scenario IDs, description, full year range and a selected year
''' range, all as public fields. ToString returns only the name, so a list that displays these
''' objects shows each run by its name.
''' </summary>
Public Class RunInfo
    Public m_sName As String
    Public m_nRunID As Integer
    Public m_nScenarioID As Integer
    Public m_sDescription As String
    Public m_nStartYear As Integer
    Public m_nEndYear As Integer
    Public m_nSelectedStartYear As Integer
    Public m_nSelectedEndYear As Integer

    ''' <summary>
    ''' The selected years are stored as given, with no check that they lie between nYearMin and
    ''' nYearMax.
    ''' </summary>
    Public Sub New(sName As String, nRunID As Integer, nScenarioID As Integer, sDescription As String, nYearMin As Integer, nYearMax As Integer, nSelectedStartYear As Integer, nSelectedEndYear As Integer)
        m_sName = sName
        m_nRunID = nRunID
        m_nScenarioID = nScenarioID
        m_sDescription = sDescription
        m_nStartYear = nYearMin
        m_nEndYear = nYearMax
        m_nSelectedStartYear = nSelectedStartYear
        m_nSelectedEndYear = nSelectedEndYear
    End Sub

    Public Overrides Function ToString() As String
        Return m_sName
    End Function
End Class

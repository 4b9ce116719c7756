''' <summary>
''' Matches an RM position or an RM range against a DataTable pick list whose rows hold a LocationID
''' and either a PointRM or an RMStart..RMEnd segment. Matching uses DataTable.Select filter strings
''' built with invariant-culture numbers. Results come back in a Location structure: one BestLocID,
''' an array of IDs for a range or for several candidates, or the nearest upstream and downstream
''' neighbours with their RM values. enumExists.NO marks fields that were not filled.
''' BestLocationForFS and BestLocationForFS2 are the entry points. BestLocationForFS2 hands point
''' lookups to FindLocationsForPoint, which in BOTH mode calls FindPointsNearPoint and
''' FindSegmentsContainingPoint; those sort multiple hits with CLocationComparer.
''' </summary>
Public Module MLocation


    ''' <summary>
    ''' Selects which side of the point the tolerance and the fixed 0.5 window apply to in the
    ''' single-point searches.
    ''' </summary>
    Public Enum enumLookDirection
        UPSTREAM = 0
        DOWNSTREAM
        BOTH
    End Enum

    ''' <summary>
    ''' Holds one lookup result. Each search routine resets every field to enumExists.NO before
    ''' filling only the fields that its case supports.
    ''' </summary>
    Public Structure Location
        ''' <summary>
        ''' The RM that the lookup centred on; for a range this is the midpoint of its two ends.
        ''' </summary>
        Public FS_RM_Interest As Single
        Public BestLocID As Integer
        ''' <summary>
        ''' The neighbours hold the nearest location with a larger RM (upstream) and the nearest
        ''' with a smaller RM (downstream). A segment contributes the midpoint of RMStart and RMEnd
        ''' as its RM.
        ''' </summary>
        Public UpstrLocID As Integer
        Public UpstrRM As Single
        Public DownstrLocID As Integer
        Public DownstrRM As Single
        ''' <summary>
        ''' Holds the IDs found in a range or the sorted candidates. When nothing was stored it
        ''' holds a single enumExists.NO entry.
        ''' </summary>
        Public arrBestLocIDs() As Integer
    End Structure

    '--------------------------------------------------------------------------------
    ' This function assumes that the datatable has a column called "LocationID" and
    '  others called "PointRM", "RMStart" and "RMEnd".
    ' This function will:
    ' 1) Return a single best location (BestLocID) for a point
    ' 2) Return a range of rows--locFound.arrBestLocIDs will contain the arr of LocationIDs
    '--------------------------------------------------------------------------------
    Public Function BestLocationForFS(ByVal iLook As enumLookDirection, ByVal FS_RMdown As Single, ByVal FS_RMupstr As Single, ByVal dtPickList As DataTable, Optional ByVal RMtolerance As Single = 0.0F) As Location
        Dim locFound As Location
        Try
            Dim rowsFound() As DataRow
            Dim FS_RM_Interest As Single
            Dim rowBest As DataRow
            Dim sQuery As String = ""
            Dim bFoundLocations As Boolean = False

            locFound = New Location
            locFound.BestLocID = enumExists.NO
            locFound.DownstrLocID = enumExists.NO
            locFound.DownstrRM = enumExists.NO
            locFound.UpstrLocID = enumExists.NO
            locFound.UpstrRM = enumExists.NO
            ReDim locFound.arrBestLocIDs(0)
            locFound.arrBestLocIDs(0) = enumExists.NO

            ' For example, ends 10.2 and 10.6 differ by 0.4, so they become the point 10.4; ends
            ' 10 and 11 are handled as a range.
            If EMath.IsEqual(FS_RMdown, FS_RMupstr, 0.5F) Then
                FS_RM_Interest = (FS_RMdown + FS_RMupstr) / 2.0F
                locFound.FS_RM_Interest = FS_RM_Interest
            Else
                GoTo FindPointRMRange
            End If
ReLook:

            '----------------------------------------------------
            ' 1) See if there is a FixedStn at FS_RM_INTEREST
            '----------------------------------------------------
            '         If there is, then make this the best location
            '     --> this is the best case
            If iLook = enumLookDirection.UPSTREAM Then
                ' UPSTREAM takes PointRM rows in [P-0.5, P+tolerance]. Invariant culture keeps the
                ' decimal point that the Select expression parser expects. With P=10 and tolerance
                ' 0 the window is 9.5..10, and the ascending sort makes the lowest PointRM win.
                sQuery = "((PointRM >= " & (FS_RM_Interest - 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (PointRM <= " & (FS_RM_Interest + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                rowsFound = dtPickList.Select(sQuery, "PointRM ASC")
                ' The loop returns on its first row, so it takes only the first sorted match; an
                ' empty result skips it.
                For Each rowBest In rowsFound
                    locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return locFound
                Next rowBest

                'For locations given as a segment, this section helps match
                sQuery = "((RMStart <= " & (FS_RM_Interest + 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (RMEnd >= " & (FS_RM_Interest - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") " & _
                         "AND (RMStart <= RMEnd))"

                rowsFound = dtPickList.Select(sQuery, "RMEnd ASC")
                For Each rowBest In rowsFound
                    locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return locFound
                Next rowBest
            ElseIf iLook = enumLookDirection.DOWNSTREAM Then
                ' DOWNSTREAM mirrors the window to [P-tolerance, P+0.5], and the descending sort
                ' makes the highest PointRM win.
                sQuery = "((PointRM >= " & (FS_RM_Interest - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (PointRM <= " & (FS_RM_Interest + 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                rowsFound = dtPickList.Select(sQuery, "PointRM DESC")
                For Each rowBest In rowsFound
                    locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return locFound
                Next rowBest

                'For locations given as a segment, this section helps match
                If RMtolerance > 5.0F Then
                    sQuery = "(RMEnd >= " & (FS_RM_Interest - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                    rowsFound = dtPickList.Select(sQuery, "RMStart ASC")
                    For Each rowBest In rowsFound
                        locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                        Return locFound
                    Next rowBest
                End If
            ElseIf iLook = enumLookDirection.BOTH Then
                ' BOTH uses a symmetric window of plus or minus the tolerance, so with the default
                ' tolerance of 0 only a PointRM exactly equal to P matches.
                sQuery = "((PointRM >= " & (FS_RM_Interest - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (PointRM <= " & (FS_RM_Interest + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                rowsFound = dtPickList.Select(sQuery, "PointRM ASC")
                Dim iDifBest As Single = Single.MaxValue
                Dim bLocFoundByPointRM As Boolean = False

                ' Keeps the row closest to P. The strict < keeps the earlier (lower PointRM) row
                ' on an exact tie in distance.
                For Each rowBest In rowsFound
                    Dim iDif As Single = Math.Abs(CSng(rowBest.Item("PointRM")) - FS_RM_Interest)
                    If iDif < iDifBest Then
                        iDifBest = iDif
                        locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                        bLocFoundByPointRM = True
                    End If
                Next rowBest

                If bLocFoundByPointRM Then
                    Return locFound
                End If

                'For locations given as a segment, this section helps match
                sQuery = "((RMStart >= " & (FS_RM_Interest - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (RMEnd <= " & (FS_RM_Interest + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                rowsFound = dtPickList.Select(sQuery, "RMEnd ASC")
                For Each rowBest In rowsFound
                    locFound.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return locFound
                Next rowBest
            End If
            '----------------------------------------------------
            ' Find closest locations up/down, if applicable
            '----------------------------------------------------
            sQuery = "(PointRM > " & FS_RM_Interest.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            rowsFound = dtPickList.Select(sQuery, "PointRM ASC")
            If rowsFound.GetLength(0) > 0 Then
                'It found loc with PointRM
                locFound.UpstrLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                locFound.UpstrRM = Convert.ToSingle(rowsFound(0).Item("PointRM"))
                '----------------------------------------------------
                ' Get the fixedstnRM down if applicable
                '----------------------------------------------------
                sQuery = "(PointRM < " & FS_RM_Interest.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                rowsFound = dtPickList.Select(sQuery, "PointRM DESC")
                If rowsFound.GetLength(0) > 0 Then
                    'It found loc with PointRM
                    locFound.DownstrLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                    locFound.DownstrRM = Convert.ToSingle(rowsFound(0).Item("PointRM"))

                    ' The method returns only when both neighbours exist; otherwise it continues
                    ' to the segment search, which may overwrite UpstrLocID and UpstrRM.
                    Return locFound
                End If
            End If

            '----------------------------------------------------
            ' Find closest locations up (as a location's range)
            '----------------------------------------------------
            sQuery = "(RMStart >= " & FS_RM_Interest.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            rowsFound = dtPickList.Select(sQuery, "RMStart ASC")
            If rowsFound.GetLength(0) > 0 Then
                'It found loc with up RMstart
                rowBest = rowsFound(0)
                locFound.UpstrLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                locFound.UpstrRM = (Convert.ToSingle(rowBest.Item("RMStart")) + Convert.ToSingle(rowBest.Item("RMEnd"))) / 2.0F
                '----------------------------------------------------
                ' Get the fixedstnRM down if applicable
                '----------------------------------------------------
                sQuery = "(RMStart <= " & FS_RM_Interest.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                rowsFound = dtPickList.Select(sQuery, "RMStart DESC")
                If rowsFound.GetLength(0) > 0 Then
                    'It found loc with down RMstart
                    locFound.DownstrLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                    locFound.DownstrRM = (Convert.ToSingle(rowsFound(0).Item("RMStart")) + Convert.ToSingle(rowsFound(0).Item("RMEnd"))) / 2.0F

                    Return locFound
                End If
            End If
            ' If only one side was found, nothing is returned from here: bFoundLocations is still
            ' False, so the function ends without Return.
            GoTo AfterFoundLocations

FindPointRMRange:
            '----------------------------------------------------
            ' 2) Find all PointRM locations within the requested range
            '----------------------------------------------------
            FS_RM_Interest = FS_RMdown + (FS_RMupstr - FS_RMdown) / 2.0F
            locFound.FS_RM_Interest = FS_RM_Interest
            ' The range is widened by the tolerance at both ends. The descending sort puts the
            ' highest PointRM first in arrBestLocIDs.
            sQuery = "((PointRM >= " & (FS_RMdown - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                     ") AND (PointRM <= " & (FS_RMupstr + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

            rowsFound = dtPickList.Select(sQuery, "PointRM DESC")
            If rowsFound.Length <> 0 Then
                ReDim locFound.arrBestLocIDs(rowsFound.Length - 1)
                Dim i As Integer = 0
                For Each rowBest In rowsFound
                    locFound.arrBestLocIDs(i) = Convert.ToInt32(rowBest.Item("LocationID"))
                    i += 1
                Next rowBest
                ' The range counts as found only when the first collected LocationID is non-zero,
                ' so a leading ID of 0 sends the search to the point fallback.
                bFoundLocations = locFound.arrBestLocIDs(0) <> 0
            End If

            If Not bFoundLocations Then
                GoTo ReLook
            End If

AfterFoundLocations:
            If bFoundLocations Then
                Return locFound
            End If

        Catch ex As Exception
            ' Clears the result to its default. The error is then reported, and the function ends
            ' without Return, so the caller receives that default.
            locFound = Nothing

            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Function

    '--------------------------------------------------------------------------------
    ' Same as BestLocationForFS: a range returns all PointRM locations within it,
    '  a point (or a range without locations) is looked up as a single point.
    '--------------------------------------------------------------------------------
    Public Function BestLocationForFS2(ByVal iLook As enumLookDirection, ByVal FS_RMdown As Single, ByVal FS_RMupstr As Single, ByVal dtPickList As DataTable, Optional ByVal RMtolerance As Single = 0.0F) As Location
        Dim locFound As Location
        Try
            ' The midpoint is computed once and serves both the near-point case and the fallback
            ' when a wide range finds nothing.
            Dim FS_RM_Interest As Single = (FS_RMdown + FS_RMupstr) / 2.0F
            Dim bFoundLocations As Boolean = False

            locFound = New Location

            locFound.BestLocID = enumExists.NO
            locFound.DownstrLocID = enumExists.NO
            locFound.DownstrRM = enumExists.NO
            locFound.UpstrLocID = enumExists.NO
            locFound.UpstrRM = enumExists.NO
            ReDim locFound.arrBestLocIDs(0)
            locFound.arrBestLocIDs(0) = enumExists.NO

            If EMath.IsEqual(FS_RMdown, FS_RMupstr, 0.5F) Then
                bFoundLocations = FindLocationsForPoint(iLook, FS_RM_Interest, dtPickList, RMtolerance, locFound)
            Else
                locFound.FS_RM_Interest = FS_RM_Interest

                Dim sQuery As String = "((PointRM >= " & (FS_RMdown - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                           ") AND (PointRM <= " & (FS_RMupstr + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "PointRM DESC")

                If rowsFound.Length > 0 Then
                    ReDim locFound.arrBestLocIDs(rowsFound.Length - 1)
                    Dim iArrPosition As Integer = 0
                    For Each rowBest As DataRow In rowsFound
                        locFound.arrBestLocIDs(iArrPosition) = Convert.ToInt32(rowBest.Item("LocationID"))
                        iArrPosition += 1
                    Next rowBest
                    ' As in BestLocationForFS, a first ID of 0 does not count as found.
                    bFoundLocations = locFound.arrBestLocIDs(0) <> 0
                End If

                If Not bFoundLocations Then
                    bFoundLocations = FindLocationsForPoint(iLook, FS_RM_Interest, dtPickList, RMtolerance, locFound)
                End If
            End If

            If bFoundLocations Then
                ' When nothing is found, or after an exception, the function ends without Return
                ' and yields a default Location with zero fields and a Nothing array.
                Return locFound
            End If

        Catch ex As Exception
            locFound = Nothing

            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills oLocMatch, which is passed ByRef because Location is a structure, so the caller sees
    ''' the changes. Returns True for a direct match or when both neighbours were found, and False
    ''' for no match or an exception. The search order per direction matches BestLocationForFS,
    ''' except that BOTH delegates to the two helpers.
    ''' </summary>
    Private Function FindLocationsForPoint(iLook As enumLookDirection, _
                                           ByVal fPoint As Single, _
                                           ByVal dtPickList As DataTable, _
                                           ByVal RMtolerance As Single, _
                                           ByRef oLocMatch As Location) As Boolean
        Try
            Dim sQuery As String = ""
            oLocMatch.FS_RM_Interest = fPoint

            oLocMatch.BestLocID = enumExists.NO
            oLocMatch.DownstrLocID = enumExists.NO
            oLocMatch.DownstrRM = enumExists.NO
            oLocMatch.UpstrLocID = enumExists.NO
            oLocMatch.UpstrRM = enumExists.NO
            ReDim oLocMatch.arrBestLocIDs(0)
            oLocMatch.arrBestLocIDs(0) = enumExists.NO

            If iLook = enumLookDirection.UPSTREAM Then
                sQuery = "((PointRM >= " & (fPoint - 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (PointRM <= " & (fPoint + RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "PointRM ASC")
                For Each rowBest As DataRow In rowsFound
                    oLocMatch.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return True
                Next rowBest

                'For locations given as a segment, this section helps match
                sQuery = "((RMStart <= " & (fPoint + 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (RMEnd >= " & (fPoint - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") " & _
                         "AND (RMStart <= RMEnd))"

                rowsFound = dtPickList.Select(sQuery, "RMEnd ASC")
                For Each rowBest As DataRow In rowsFound
                    oLocMatch.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return True
                Next rowBest
            ElseIf iLook = enumLookDirection.DOWNSTREAM Then
                sQuery = "((PointRM >= " & (fPoint - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                         ") AND (PointRM <= " & (fPoint + 0.5F).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

                Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "PointRM DESC")
                For Each rowBest As DataRow In rowsFound
                    oLocMatch.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                    Return True
                Next rowBest

                'For locations given as a segment, this section helps match
                If RMtolerance > 5.0F Then
                    sQuery = "(RMEnd >= " & (fPoint - RMtolerance).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"

                    rowsFound = dtPickList.Select(sQuery, "RMStart ASC")
                    For Each rowBest As DataRow In rowsFound
                        oLocMatch.BestLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                        Return True
                    Next rowBest
                End If
            ElseIf iLook = enumLookDirection.BOTH Then
                ' The helper returns a count and -1 on error, so the > 0 test rejects both empty
                ' and failed searches. Each helper resets oLocMatch itself.
                If FindPointsNearPoint(iLook, fPoint, RMtolerance, RMtolerance, dtPickList, oLocMatch) > 0 Then
                    Return True
                End If

                ' When this returns False, oLocMatch has just been reset, so the neighbour search
                ' below starts from NO markers.
                If FindSegmentsContainingPoint(iLook, fPoint, RMtolerance, RMtolerance, dtPickList, oLocMatch) Then
                    Return True
                End If
            End If
            '----------------------------------------------------
            ' Find closest locations up/down, if applicable
            '----------------------------------------------------
            sQuery = "PointRM > " & fPoint.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim rows() As DataRow = dtPickList.Select(sQuery, "PointRM ASC")
            If rows.GetLength(0) > 0 Then
                'It found loc with PointRM
                oLocMatch.UpstrLocID = Convert.ToInt32(rows(0).Item("LocationID"))
                oLocMatch.UpstrRM = Convert.ToSingle(rows(0).Item("PointRM"))
                '----------------------------------------------------
                ' Get the fixedstnRM down if applicable
                '----------------------------------------------------
                sQuery = "PointRM < " & fPoint.ToString(System.Globalization.CultureInfo.InvariantCulture)
                rows = dtPickList.Select(sQuery, "PointRM DESC")
                If rows.GetLength(0) > 0 Then
                    'It found loc with PointRM
                    oLocMatch.DownstrLocID = Convert.ToInt32(rows(0).Item("LocationID"))
                    oLocMatch.DownstrRM = Convert.ToSingle(rows(0).Item("PointRM"))

                    Return True
                End If
            End If

            '----------------------------------------------------
            ' Find closest locations up (as a location's range)
            '----------------------------------------------------
            sQuery = "(RMStart >= " & fPoint.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            rows = dtPickList.Select(sQuery, "RMStart ASC")
            If rows.GetLength(0) > 0 Then
                'It found loc with up RMstart
                Dim rowBest As DataRow = rows(0)
                oLocMatch.UpstrLocID = Convert.ToInt32(rowBest.Item("LocationID"))
                oLocMatch.UpstrRM = (Convert.ToSingle(rowBest.Item("RMStart")) + Convert.ToSingle(rowBest.Item("RMEnd"))) / 2.0F
                '----------------------------------------------------
                ' Get the fixedstnRM down if applicable
                '----------------------------------------------------
                sQuery = "(RMStart <= " & fPoint.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                rows = dtPickList.Select(sQuery, "RMStart DESC")
                If rows.GetLength(0) > 0 Then
                    'It found loc with down RMstart
                    oLocMatch.DownstrLocID = Convert.ToInt32(rows(0).Item("LocationID"))
                    oLocMatch.DownstrRM = (Convert.ToSingle(rows(0).Item("RMStart")) + Convert.ToSingle(rows(0).Item("RMEnd"))) / 2.0F

                    Return True
                End If
            End If

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds PointRM rows in [P-fTolDown, P+fTolUp] and returns how many there were: 0 for none and
    ''' -1 on an exception. A single hit sets only BestLocID. Several hits are sorted by
    ''' CLocationComparer around fPoint and iLook into arrBestLocIDs, and BestLocID is left at NO.
    ''' </summary>
    Public Function FindPointsNearPoint(iLook As enumLookDirection, _
                                        ByVal fPoint As Single, _
                                        ByVal fTolDown As Single, _
                                        ByVal fTolUp As Single, _
                                        ByVal dtPickList As DataTable, _
                                        ByRef oLocMatch As Location) As Integer

        Try
            oLocMatch.FS_RM_Interest = fPoint

            oLocMatch.BestLocID = enumExists.NO
            oLocMatch.DownstrLocID = enumExists.NO
            oLocMatch.DownstrRM = enumExists.NO
            oLocMatch.UpstrLocID = enumExists.NO
            oLocMatch.UpstrRM = enumExists.NO
            ReDim oLocMatch.arrBestLocIDs(0)
            oLocMatch.arrBestLocIDs(0) = enumExists.NO

            Dim sQuery As String = "((PointRM >= " & (fPoint - fTolDown).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                   ") AND (PointRM <= " & (fPoint + fTolUp).ToString(System.Globalization.CultureInfo.InvariantCulture) & "))"

            Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "PointRM ASC")
            If rowsFound.Length <= 0 Then
                Return 0
            ElseIf rowsFound.Length = 1 Then
                oLocMatch.BestLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                Return 1
            Else
                ' VB array bounds are inclusive, so this declares exactly rowsFound.Length
                ' elements.
                Dim locs(rowsFound.Length - 1) As CLocation
                Dim iArrPosition As Integer = 0
                For Each rowBest As DataRow In rowsFound
                    Dim loc As New CLocation(Convert.ToInt32(rowBest.Item("LocationID")), Convert.ToSingle(rowBest.Item("PointRM")))
                    locs(iArrPosition) = loc
                    iArrPosition += 1
                Next rowBest

                Dim comparer As New CLocationComparer(fPoint, iLook)
                Array.Sort(locs, comparer)

                ReDim oLocMatch.arrBestLocIDs(locs.Length - 1)
                For iArrPosition = 0 To locs.Length - 1
                    oLocMatch.arrBestLocIDs(iArrPosition) = locs(iArrPosition).ID
                Next

                Return locs.Length
            End If
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Finds segments that reach P within the tolerances. RMStart may lie up to fTolDown above P
    ''' and RMEnd up to fTolUp below it, and reversed rows are excluded. One hit sets BestLocID;
    ''' several are sorted by CLocationComparer into arrBestLocIDs with BestLocID left at NO.
    ''' Returns False for none or on an exception.
    ''' </summary>
    Private Function FindSegmentsContainingPoint(iLook As enumLookDirection, _
                                                 ByVal fPoint As Single, _
                                                 ByVal fTolDown As Single, _
                                                 ByVal fTolUp As Single, _
                                                 ByVal dtPickList As DataTable, _
                                                 ByRef oLocMatch As Location) As Boolean
        Try
            oLocMatch.FS_RM_Interest = fPoint

            oLocMatch.BestLocID = enumExists.NO
            oLocMatch.DownstrLocID = enumExists.NO
            oLocMatch.DownstrRM = enumExists.NO
            oLocMatch.UpstrLocID = enumExists.NO
            oLocMatch.UpstrRM = enumExists.NO
            ReDim oLocMatch.arrBestLocIDs(0)
            oLocMatch.arrBestLocIDs(0) = enumExists.NO

            Dim sQuery As String = "((RMStart <= " & (fPoint + fTolDown).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                   ") AND (RMEnd >= " & (fPoint - fTolUp).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                   ") AND (RMStart <= RMEnd))"

            Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "RMEnd ASC")
            If rowsFound.Length <= 0 Then
                Return False
            ElseIf rowsFound.Length = 1 Then
                oLocMatch.BestLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                Return True
            Else
                Dim locs(rowsFound.Length - 1) As CLocation
                Dim iArrPosition As Integer = 0
                For Each rowBest As DataRow In rowsFound
                    Dim loc As New CLocation(Convert.ToInt32(rowBest.Item("LocationID")), Convert.ToSingle(rowBest.Item("RMStart")), Convert.ToSingle(rowBest.Item("RMEnd")))
                    locs(iArrPosition) = loc
                    iArrPosition += 1
                Next rowBest

                Dim comparer As New CLocationComparer(fPoint, iLook)
                Array.Sort(locs, comparer)

                ReDim oLocMatch.arrBestLocIDs(locs.Length - 1)
                For iArrPosition = 0 To locs.Length - 1
                    oLocMatch.arrBestLocIDs(iArrPosition) = locs(iArrPosition).ID
                Next
            End If

            Return True
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds segments lying wholly inside [fRMDown, fRMUp] with no tolerance. Returns their count:
    ''' 0 for none and -1 on an exception.
    ''' </summary>
    Public Function FindSegmentsWithinSegment(ByVal fRMDown As Single, _
                                                   ByVal fRMUp As Single, _
                                                   ByVal dtPickList As DataTable, _
                                                   ByRef oLocMatch As Location) As Integer
        Try
            oLocMatch.FS_RM_Interest = (fRMDown + fRMUp) / 2.0F

            oLocMatch.BestLocID = enumExists.NO
            oLocMatch.DownstrLocID = enumExists.NO
            oLocMatch.DownstrRM = enumExists.NO
            oLocMatch.UpstrLocID = enumExists.NO
            oLocMatch.UpstrRM = enumExists.NO
            ReDim oLocMatch.arrBestLocIDs(0)
            oLocMatch.arrBestLocIDs(0) = enumExists.NO

            Dim sQuery As String = "((RMStart >= " & fRMDown.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                   ") AND (RMEnd <= " & fRMUp.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                   ") AND (RMStart <= RMEnd))"

            Dim rowsFound() As DataRow = dtPickList.Select(sQuery, "RMEnd DESC")
            If rowsFound.Length <= 0 Then
                Return 0
            ElseIf rowsFound.Length = 1 Then
                oLocMatch.BestLocID = Convert.ToInt32(rowsFound(0).Item("LocationID"))
                oLocMatch.DownstrLocID = oLocMatch.BestLocID
                oLocMatch.UpstrLocID = oLocMatch.BestLocID
                oLocMatch.DownstrRM = Convert.ToSingle(rowsFound(0).Item("RMStart"))
                oLocMatch.UpstrRM = Convert.ToSingle(rowsFound(0).Item("RMEnd"))
                Return 1
            Else
                ' For several segments, the descending RMEnd sort puts the one ending highest
                ' first; BestLocID and the neighbour fields stay at NO.
                ReDim oLocMatch.arrBestLocIDs(rowsFound.Length - 1)
                Dim iArrPosition As Integer = 0
                For Each rowBest As DataRow In rowsFound
                    oLocMatch.arrBestLocIDs(iArrPosition) = Convert.ToInt32(rowBest.Item("LocationID"))
                    iArrPosition += 1
                Next rowBest

                Return iArrPosition
            End If
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

        Return -1
    End Function

End Module

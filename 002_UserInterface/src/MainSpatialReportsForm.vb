' MDI parent window for spatial reports. It arranges its child windows from the Window menu and
' holds one cursor mode, which the toolbar buttons set and push to the map control of each open
' SpatialReportForm child. Closing the form clears its entry in the global application state.
Imports OBSARIA.map.MapControl

Public Class MainSpatialReportsForm

    ''' <summary>
    ''' Starts in the info-all-layers mode, the same mode the Select button sets.
    ''' </summary>
    Private _CursorMode As enumCursorMode = enumCursorMode.CursorModeInfoAllLayers

    ''' <summary>
    ''' Read-only outside the form, so the mode only changes through UpdateCursorMode, which keeps
    ''' the field and the children's map controls in step.
    ''' </summary>
    Public ReadOnly Property CursorMode As enumCursorMode
        Get
            Return _CursorMode
        End Get
    End Property

    Private Sub OnCascadeWindows()
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub OnTileVertically()
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub OnTileHorizontally()
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    ''' <summary>
    ''' Each Window menu handler calls a helper that passes one MdiLayout value to LayoutMdi, which
    ''' arranges the current MDI children.
    ''' </summary>
    Private Sub MenuWindowCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowCascade.Click
        OnCascadeWindows()
    End Sub

    Private Sub MenuWindowTileVertically_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowTileVertically.Click
        OnTileVertically()
    End Sub

    Private Sub MenuWindowTileHorizontally_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowTileHorizontally.Click
        OnTileHorizontally()
    End Sub

    Private Sub MainSpatialReportsForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the application-wide reference so other code reading
        ' g_AppState.MainSpatialReportsWindow gets Nothing instead of a form that has closed.
        g_AppState.MainSpatialReportsWindow = Nothing
    End Sub

    ''' <summary>
    ''' Stores the mode first, then sets it on the MapControl of every SpatialReportForm child.
    ''' Other child types are skipped, and with no children open only the field changes.
    ''' </summary>
    Private Sub UpdateCursorMode(ByVal CursorMode As enumCursorMode)
        _CursorMode = CursorMode

        For Each childForm As Form In Me.MdiChildren
            If TypeOf childForm Is SpatialReportForm Then
                Dim reportForm As SpatialReportForm = CType(childForm, SpatialReportForm)

                reportForm.MapControl.CursorMode = CursorMode
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each tool button checks itself and unchecks the other three, so only one shows as active,
    ''' then applies its mode.
    ''' </summary>
    Private Sub TBBtnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnSelect.Click
        TBBtnSelect.Checked = True
        TBBtnPan.Checked = False
        TBBtnZoomIn.Checked = False
        TBBtnZoomOut.Checked = False
        UpdateCursorMode(enumCursorMode.CursorModeInfoAllLayers)
    End Sub

    Private Sub TBBtnPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnPan.Click
        TBBtnSelect.Checked = False
        TBBtnPan.Checked = True
        TBBtnZoomIn.Checked = False
        TBBtnZoomOut.Checked = False
        UpdateCursorMode(enumCursorMode.CursorModePan)
    End Sub

    Private Sub TBBtnZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnZoomIn.Click
        TBBtnSelect.Checked = False
        TBBtnPan.Checked = False
        TBBtnZoomIn.Checked = True
        TBBtnZoomOut.Checked = False
        UpdateCursorMode(enumCursorMode.CursorModeZoomIn)
    End Sub

    Private Sub TBBtnZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnZoomOut.Click
        TBBtnSelect.Checked = False
        TBBtnPan.Checked = False
        TBBtnZoomIn.Checked = False
        TBBtnZoomOut.Checked = True
        UpdateCursorMode(enumCursorMode.CursorModeZoomOut)
    End Sub

    ''' <summary>
    ''' Clears the four tool buttons, since none of them matches this mode.
    ''' </summary>
    Private Sub TBBtnZoomExtent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnZoomExtent.Click
        TBBtnSelect.Checked = False
        TBBtnPan.Checked = False
        TBBtnZoomIn.Checked = False
        TBBtnZoomOut.Checked = False
        ' Zoom-to-extent is stored and pushed to the children like the other modes, so CursorMode
        ' reports it until another tool button is clicked.
        UpdateCursorMode(enumCursorMode.CursorModeZoomToExtent)
    End Sub
End Class

' Moves a current date through the range StartDate to EndDate, shown on a label and on a slider
' whose positions are day offsets from StartDate. The user can drag the slider, or press Play to
' start a System.Timers.Timer that adds one day per tick until EndDate. Every change goes through
' the CurrentDate setter, which updates label and slider and then raises DateChanged. Timer ticks
' are marshalled onto the UI thread before touching controls. StartDate must be set before
' CurrentDate or InitialDate, because the slider position is computed from it.
Imports System.Timers.Timer
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class TimeControl
    Inherits System.Windows.Forms.UserControl
#Region "Members"

    ''' <summary>
    ''' Nullable, so SetTicks can tell whether both range bounds have been assigned yet.
    ''' </summary>
    Private _StartDate As Date? = Nothing
    Private _EndDate As Date? = Nothing
    Private _InitialDate As Date? = Nothing
    Private _CurrentDate As Date? = Nothing
    Private _Playing As Boolean = False
    Private _timer As Timers.Timer
    ''' <summary>
    ''' Milliseconds per one-day step; read only when Play starts a new timer, so a change made
    ''' during playback applies from the next Play.
    ''' </summary>
    Private _AnimationInterval As Integer = 100

#End Region

#Region "Properties"

    Public Property AnimationInterval() As Integer
        Get
            Return _AnimationInterval
        End Get
        Set(ByVal value As Integer)
            _AnimationInterval = value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal value As Date)
            _StartDate = value
            ' The slider range is resized whenever either bound changes, once both bounds are
            ' present.
            SetTicks()
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal value As Date)
            _EndDate = value
            SetTicks()
        End Set
    End Property

    Public Property InitialDate() As Date
        Get
            Return _InitialDate
        End Get
        Set(ByVal value As Date)
            _InitialDate = value
            ' Goes through the CurrentDate property, so the slider moves and DateChanged is raised
            ' as for any other change.
            CurrentDate = _InitialDate
            lblDate.Text = _InitialDate
        End Set
    End Property

    Public Property CurrentDate() As Date
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As Date)
            _CurrentDate = value
            UpdateDateUI()
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' The slider runs from 0 to the whole-day difference; bounds ten days apart give Maximum 10,
    ''' so eleven positions cover every day inclusive.
    ''' </summary>
    Private Sub SetTicks()
        If Not _StartDate.HasValue Then Exit Sub
        If Not _EndDate.HasValue Then Exit Sub

        Dim days As Long = DateDiff(DateInterval.Day, _StartDate.Value, _EndDate.Value)
        sliderTime.Maximum = days
    End Sub

    Private Sub UpdateDateUI()
        lblDate.Text = _CurrentDate
        ' The Scroll handler is detached while Value is assigned, so the assignment cannot loop
        ' back into CurrentDate.
        RemoveHandler sliderTime.Scroll, AddressOf sliderTime_Scroll
        sliderTime.Value = DateDiff(DateInterval.Day, _StartDate.Value, _CurrentDate.Value)
        AddHandler sliderTime.Scroll, AddressOf sliderTime_Scroll

        ' Raised only after the label and slider show the new date.
        RaiseEvent DateChanged(Me, New EventArgs)
    End Sub

#Region "Events"
    Public Event SpatialVisualizationExceptionThrown( _
        ByVal exception As SpatialVisualizationException)
    Public Event DateChanged As EventHandler

    Private Sub sliderTime_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles sliderTime.Scroll
        Try
            ' The slider position is taken as a day offset: position 3 gives StartDate plus three
            ' days, and the CurrentDate setter then re-syncs the UI and raises DateChanged.
            CurrentDate = DateAdd(DateInterval.Day, Me.sliderTime.Value, _StartDate.Value)
        Catch ex As Exception
            Dim exc As New SpatialVisualizationException(ex, _
                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                System.Reflection.MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(exc)
        End Try

    End Sub

    Private Sub btnPlay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        Try
            If _Playing = False Then
                _Playing = True
                btnPlay.Image = My.Resources.mmimg6
                ' Each Play disposes any earlier timer and builds a fresh one, whereas pausing
                ' only disables it.
                If _timer IsNot Nothing Then _timer.Dispose()
                _timer = New Timers.Timer(Me._AnimationInterval)
                _timer.Enabled = True
                AddHandler _timer.Elapsed, AddressOf OnElapsedThreadsafe
            Else
                _Playing = False
                btnPlay.Image = My.Resources.mmimg5
                _timer.Enabled = False
            End If
        Catch ex As Exception
            Dim exc As New SpatialVisualizationException(ex, _
               System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
               System.Reflection.MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(exc)
        End Try
    End Sub

    ''' <summary>
    ''' Elapsed fires off the UI thread, so Invoke runs the step on the control's thread and waits
    ''' for it. Failures here, such as the control being disposed after the check, are ignored.
    ''' </summary>
    Private Sub OnElapsedThreadsafe(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.IsDisposed Then
                Me.Invoke(New OnElapsedThreadsafeDelegate(AddressOf OnElapsedAsync), Nothing)
            End If
        Catch ex As Exception
            '' should not be a problem
        End Try
    End Sub

    Private Sub OnElapsedAsync()
        Try
            ' With bounds ten days apart and playback from StartDate, ten ticks reach EndDate and
            ' the next tick stops playback and restores the Play image.
            If CurrentDate < EndDate Then
                CurrentDate = DateAdd(DateInterval.Day, 1, Me.CurrentDate)
            Else
                _timer.Enabled = False
                _Playing = False
                btnPlay.Image = My.Resources.mmimg5
            End If
        Catch ex As Exception
            ' Playback is stopped before reporting, so a failing step is not retried on every
            ' tick.
            _timer.Enabled = False
            _Playing = False
            btnPlay.Image = My.Resources.mmimg5

            Dim exc As New SpatialVisualizationException(ex, _
              System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
              System.Reflection.MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(exc)
        End Try
    End Sub
#End Region

    Private Sub TimeControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _timer IsNot Nothing Then _timer.Dispose()
    End Sub

    'For thread-safe fun
    Private Delegate Sub OnElapsedThreadsafeDelegate()

#End Region

End Class

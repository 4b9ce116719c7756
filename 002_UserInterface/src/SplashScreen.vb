Public NotInheritable Class SplashScreen
    ''' <summary>
    ''' Initializes all the splash screen's properties with 
    ''' the given number of steps in the progress bar.
    ''' </summary>
    Public Sub Initialize(ByVal nMaxSteps As Integer)
        ProgressBarSplash.Maximum = nMaxSteps
        ProgressBarSplash.Minimum = 1
        ' The bar starts at 1, not 0, so it fills after nMaxSteps - 1 steps; for 20 that is 19
        ' PerformStep calls.
        ProgressBarSplash.Value = 1
        ProgressBarSplash.Step = 1

        ' Set the window title.
        Me.Text = My.Application.Info.Title

        ' Make always visible.
        Me.TopMost = True

    End Sub

    ''' <summary>
    ''' Increments the progress bar.
    ''' </summary>
    Public Sub IncrementProgressBar()
        ProgressBarSplash.PerformStep()

    End Sub

End Class

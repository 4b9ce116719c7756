' Constructor only runs InitializeComponent; no other behaviour is defined here.
Imports System.Windows.Forms.DataVisualization.Charting

Public Class GraphControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class

Imports System.Windows.Forms

Class DoubleBufferedPanel
    Inherits Panel

    Protected Overrides ReadOnly Property CreateParams() As CreateParams

        Get
            Dim paramemeters As CreateParams = MyBase.CreateParams
            ' WS_EX_COMPOSITED
            paramemeters.ExStyle = paramemeters.ExStyle Or &H2000000
            Return paramemeters
        End Get
    End Property
End Class

Imports System.Windows.Forms

Class DoubleBufferedPanel
    Inherits Panel

    Protected Overrides ReadOnly Property CreateParams() As CreateParams

        Get
            Dim paramemeters As CreateParams = MyBase.CreateParams
            paramemeters.ExStyle = paramemeters.ExStyle Or WS_EX_COMPOSITED
            Return paramemeters
        End Get
    End Property
End Class

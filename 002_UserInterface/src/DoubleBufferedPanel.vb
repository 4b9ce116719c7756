Imports System.Windows.Forms

Class DoubleBufferedPanel
    Inherits Panel

    Protected Overrides ReadOnly Property CreateParams() As CreateParams

        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' ORing in the composited extended style keeps Panel's own styles and has Windows
            ' double-buffer painting of this panel and its children.
            cp.ExStyle = cp.ExStyle Or WS_EX_COMPOSITED
            Return cp
        End Get
    End Property
End Class
